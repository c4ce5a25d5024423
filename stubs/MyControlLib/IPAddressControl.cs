// Stand-in for the MyControlLib IP address control, written from its caller in
// CommunicationsLib (DialogConnections): four number fields 0-255 read and written as one
// dotted quad through Text, with BorderStyle and ReadOnly.
namespace MyControlLib
{
    using System;
    using System.ComponentModel;
    using System.Drawing;
    using System.Windows.Forms;

    public class IPAddressControl : UserControl
    {
        private readonly TextBox[] mFields = new TextBox[4];

        public IPAddressControl()
        {
            int x = 0;
            for (int i = 0; i < mFields.Length; i++)
            {
                if (i > 0)
                {
                    Label dot = new Label { Text = ".", AutoSize = true, Location = new Point(x, 3) };
                    Controls.Add(dot);
                    x += 8;
                }
                TextBox box = new TextBox
                {
                    BorderStyle = BorderStyle.None,
                    MaxLength = 3,
                    TextAlign = HorizontalAlignment.Center,
                    Text = "0",
                    Location = new Point(x, 3),
                    Width = 24
                };
                box.KeyPress += Field_KeyPress;
                box.Leave += Field_Leave;
                Controls.Add(box);
                mFields[i] = box;
                x += 26;
            }
            Size = new Size(x + 4, 21);
        }

        /// <summary>
        /// The address as "a.b.c.d". Text that is not four numbers 0-255 sets "0.0.0.0".
        /// </summary>
        [Browsable(true)]
        public override string Text
        {
            get { return string.Join(".", Array.ConvertAll(mFields, f => f.Text.Length == 0 ? "0" : f.Text)); }
            set
            {
                string[] parts = (value ?? string.Empty).Split('.');
                bool valid = parts.Length == 4 && Array.TrueForAll(parts, p => byte.TryParse(p, out _));
                for (int i = 0; i < mFields.Length; i++)
                    mFields[i].Text = valid ? byte.Parse(parts[i]).ToString() : "0";
                base.Text = Text;
            }
        }

        public bool ReadOnly
        {
            get { return mFields[0].ReadOnly; }
            set
            {
                foreach (TextBox box in mFields)
                    box.ReadOnly = value;
            }
        }

        /// <summary>
        /// Digits only; a dot moves to the next field.
        /// </summary>
        private void Field_KeyPress(object sender, KeyPressEventArgs e)
        {
            if (e.KeyChar == '.')
            {
                int i = Array.IndexOf(mFields, sender);
                if (i < mFields.Length - 1)
                    mFields[i + 1].Focus();
            }
            e.Handled = !char.IsDigit(e.KeyChar) && !char.IsControl(e.KeyChar);
        }

        /// <summary>
        /// A field above 255 is capped at 255 when the focus leaves it.
        /// </summary>
        private void Field_Leave(object sender, EventArgs e)
        {
            TextBox box = (TextBox)sender;
            if (int.TryParse(box.Text, out int value) && value > 255)
                box.Text = "255";
        }
    }
}

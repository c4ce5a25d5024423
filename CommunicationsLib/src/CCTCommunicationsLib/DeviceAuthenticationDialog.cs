/*
 * Builds the modal WinForms prompt for the device password, with an optional user-name combo box.
 * Each constructor first builds the controls, then sets up the user name or the letter filter.
 * SetupTexts then fills the device lines and the warning, and ChangeLanguage replaces the captions
 * from the resource manager. The properties read the controls' current text and selection, and OK
 * and Cancel close the form with the matching DialogResult.
 */
using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;
using UserCurveTool.Languages;

namespace CCTCommunicationsLib
{
    /// <summary>
    /// Password prompt of the device access. It shows the device data and the warning left by the
    /// previous try, and asks for a password, or for a user name and a password on cyber security
    /// devices (edition 2 picks the user from the list, edition 3 may also type one unless it runs
    /// without SAT).
    /// </summary>
    public class DeviceAuthenticationDialog : Form, Studio.Tools.CCT.Interface.IView
    {
        private TableLayoutPanel tableLayoutPanel;
        private Label labelDevice;
        private Label labelWarning;
        private Label labelUserName;
        private ComboBox comboBoxUserName;
        private Label labelPassword;
        private TextBox textBoxPassword;
        private FlowLayoutPanel panelButtons;
        private Button buttonOK;
        private Button buttonCancel;
        /// <summary>
        /// Set only by the password-only constructor. The user-name constructors leave it false, so
        /// the KeyPress filter does nothing for them.
        /// </summary>
        private bool mAllowOnlyAlphaCharacters;

        #region Properties
        public string Password
        {
            get { return textBoxPassword.Text; }
        }

        public string CurrentUsername
        {
            // Returns the combo box text, so in DropDown style a name typed by the user comes back
            // even if it is not in the list.
            get { return comboBoxUserName.Text; }
        }

        public int SelectedUserIndex
        {
            // This is -1 when nothing is selected, which includes a typed name that is not in the
            // list.
            get { return comboBoxUserName.SelectedIndex; }
        }
        #endregion

        #region CTor
        /// <summary>
        /// Password only. With allowOnlyAlphaCharacters the entry takes letters only, in upper case.
        /// </summary>
        public DeviceAuthenticationDialog(Dictionary<string, string> deviceData, string warning, bool allowOnlyAlphaCharacters)
        {
            InitializeComponent();
            mAllowOnlyAlphaCharacters = allowOnlyAlphaCharacters;
            // Letters typed in lower case are stored in upper case, so Password returns only
            // upper-case letters.
            if (allowOnlyAlphaCharacters)
                textBoxPassword.CharacterCasing = CharacterCasing.Upper;
            labelUserName.Visible = false;
            comboBoxUserName.Visible = false;
            SetupTexts(deviceData, warning);
        }

        /// <summary>
        /// User name picked from the list, then the password (cyber security edition 2).
        /// </summary>
        public DeviceAuthenticationDialog(List<string> availableUsername, Dictionary<string, string> deviceData, string warning, int userIndex)
            : this(availableUsername, deviceData, warning, userIndex, null, true)
        {
        }

        /// <summary>
        /// User name and password (cyber security edition 3). The name given is shown first; with
        /// SAT a name not in the list may be typed.
        /// </summary>
        public DeviceAuthenticationDialog(List<string> availableUsername, Dictionary<string, string> deviceData, string warning, int userIndex, string userName, bool isCSEd3WithoutSAT)
        {
            InitializeComponent();
            // DropDownList allows only names from the list, while DropDown also accepts typed
            // text.
            comboBoxUserName.DropDownStyle = isCSEd3WithoutSAT ? ComboBoxStyle.DropDownList : ComboBoxStyle.DropDown;
            if (availableUsername != null)
                comboBoxUserName.Items.AddRange(availableUsername.ToArray());
            // A given name found in the list wins. Otherwise it is typed in when the style allows
            // it, and only then is userIndex used. The edition 2 constructor passes a null name,
            // so only the index applies.
            if (!string.IsNullOrEmpty(userName) && comboBoxUserName.Items.Contains(userName))
                comboBoxUserName.SelectedItem = userName;
            else if (!string.IsNullOrEmpty(userName) && !isCSEd3WithoutSAT)
                comboBoxUserName.Text = userName;
            else if (userIndex >= 0 && userIndex < comboBoxUserName.Items.Count)
                comboBoxUserName.SelectedIndex = userIndex;
            SetupTexts(deviceData, warning);
        }
        #endregion

        /// <summary>
        /// One "name: value" line per device data entry; an empty warning hides its line.
        /// </summary>
        private void SetupTexts(Dictionary<string, string> deviceData, string warning)
        {
            List<string> lines = new List<string>();
            if (deviceData != null)
            {
                foreach (KeyValuePair<string, string> item in deviceData)
                    lines.Add(item.Key + ": " + item.Value);
            }
            // Two entries such as Model and Serial give two lines.
            labelDevice.Text = string.Join("\n", lines.ToArray());
            labelDevice.Visible = lines.Count > 0;
            labelWarning.Text = warning;
            labelWarning.Visible = !string.IsNullOrEmpty(warning);
            // Runs last, so resource captions replace the English defaults from
            // InitializeComponent, and those defaults stay when Manager is null.
            ChangeLanguage(LanguageResources.Manager);
        }

        public void ChangeLanguage(System.Resources.ResourceManager rm)
        {
            if (rm == null)
                return;
            this.Text = rm.GetString("PasswordEntry");
            // If a key is missing, GetString returns null and the label shows only ":".
            this.labelUserName.Text = rm.GetString("&UserName") + ":";
            this.labelPassword.Text = rm.GetString("&Password") + ":";
            this.buttonOK.Text = rm.GetString("OK");
            this.buttonCancel.Text = rm.GetString("&Cancel");
        }

        private void textBoxPassword_KeyPress(object sender, KeyPressEventArgs e)
        {
            if (mAllowOnlyAlphaCharacters)
                e.Handled = !char.IsLetter(e.KeyChar) && !char.IsControl(e.KeyChar);
        }

        private void InitializeComponent()
        {
            this.tableLayoutPanel = new TableLayoutPanel();
            this.labelDevice = new Label();
            this.labelWarning = new Label();
            this.labelUserName = new Label();
            this.comboBoxUserName = new ComboBox();
            this.labelPassword = new Label();
            this.textBoxPassword = new TextBox();
            this.panelButtons = new FlowLayoutPanel();
            this.buttonOK = new Button();
            this.buttonCancel = new Button();
            this.tableLayoutPanel.SuspendLayout();
            this.panelButtons.SuspendLayout();
            this.SuspendLayout();
            //
            // tableLayoutPanel
            //
            this.tableLayoutPanel.ColumnCount = 2;
            this.tableLayoutPanel.ColumnStyles.Add(new ColumnStyle(SizeType.AutoSize));
            this.tableLayoutPanel.ColumnStyles.Add(new ColumnStyle(SizeType.Percent, 100F));
            this.tableLayoutPanel.Controls.Add(this.labelDevice, 0, 0);
            this.tableLayoutPanel.SetColumnSpan(this.labelDevice, 2);
            this.tableLayoutPanel.Controls.Add(this.labelWarning, 0, 1);
            this.tableLayoutPanel.SetColumnSpan(this.labelWarning, 2);
            this.tableLayoutPanel.Controls.Add(this.labelUserName, 0, 2);
            this.tableLayoutPanel.Controls.Add(this.comboBoxUserName, 1, 2);
            this.tableLayoutPanel.Controls.Add(this.labelPassword, 0, 3);
            this.tableLayoutPanel.Controls.Add(this.textBoxPassword, 1, 3);
            this.tableLayoutPanel.Controls.Add(this.panelButtons, 0, 4);
            this.tableLayoutPanel.SetColumnSpan(this.panelButtons, 2);
            this.tableLayoutPanel.Dock = DockStyle.Fill;
            this.tableLayoutPanel.Padding = new Padding(6);
            this.tableLayoutPanel.RowCount = 5;
            this.tableLayoutPanel.Name = "tableLayoutPanel";
            //
            // labelDevice, labelWarning
            //
            this.labelDevice.AutoSize = true;
            this.labelDevice.Name = "labelDevice";
            this.labelWarning.AutoSize = true;
            this.labelWarning.ForeColor = Color.Red;
            this.labelWarning.MaximumSize = new Size(300, 0);
            this.labelWarning.Name = "labelWarning";
            //
            // labelUserName, comboBoxUserName
            //
            this.labelUserName.Anchor = AnchorStyles.Left;
            this.labelUserName.AutoSize = true;
            this.labelUserName.Name = "labelUserName";
            this.comboBoxUserName.Dock = DockStyle.Fill;
            this.comboBoxUserName.Name = "comboBoxUserName";
            this.comboBoxUserName.TabIndex = 0;
            //
            // labelPassword, textBoxPassword
            //
            this.labelPassword.Anchor = AnchorStyles.Left;
            this.labelPassword.AutoSize = true;
            this.labelPassword.Name = "labelPassword";
            this.textBoxPassword.Dock = DockStyle.Fill;
            this.textBoxPassword.Name = "textBoxPassword";
            this.textBoxPassword.UseSystemPasswordChar = true;
            this.textBoxPassword.TabIndex = 1;
            this.textBoxPassword.KeyPress += new KeyPressEventHandler(this.textBoxPassword_KeyPress);
            //
            // panelButtons
            //
            this.panelButtons.AutoSize = true;
            this.panelButtons.Dock = DockStyle.Fill;
            this.panelButtons.FlowDirection = FlowDirection.RightToLeft;
            this.panelButtons.Controls.Add(this.buttonCancel);
            this.panelButtons.Controls.Add(this.buttonOK);
            this.panelButtons.Name = "panelButtons";
            this.buttonOK.DialogResult = DialogResult.OK;
            this.buttonOK.Name = "buttonOK";
            this.buttonOK.TabIndex = 2;
            this.buttonOK.Text = "OK";
            this.buttonCancel.DialogResult = DialogResult.Cancel;
            this.buttonCancel.Name = "buttonCancel";
            this.buttonCancel.TabIndex = 3;
            this.buttonCancel.Text = "Cancel";
            //
            // DeviceAuthenticationDialog
            //
            this.AcceptButton = this.buttonOK;
            this.CancelButton = this.buttonCancel;
            this.ClientSize = new Size(320, 170);
            this.Controls.Add(this.tableLayoutPanel);
            this.FormBorderStyle = FormBorderStyle.FixedDialog;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "DeviceAuthenticationDialog";
            this.ShowInTaskbar = false;
            this.StartPosition = FormStartPosition.CenterParent;
            this.Text = "Password Entry";
            this.panelButtons.ResumeLayout(false);
            this.tableLayoutPanel.ResumeLayout(false);
            this.tableLayoutPanel.PerformLayout();
            this.ResumeLayout(false);
        }
    }
}

// Stand-in for the WinFormsUI.Docking library (DockPanel, DockContent), written from its callers in
// StudioToolsCCT: only the members the program calls. Content forms are docked into the main
// window with plain Windows Forms: a Document fills what is left, side panes take their share.
namespace WinFormsUI.Docking
{
    using System;
    using System.Windows.Forms;

    public enum DocumentStyle
    {
        DockingMdi,
        DockingWindow,
        DockingSdi,
        SystemMdi
    }

    public enum DockState
    {
        Unknown,
        Float,
        DockTopAutoHide,
        DockLeftAutoHide,
        DockBottomAutoHide,
        DockRightAutoHide,
        Document,
        DockTop,
        DockLeft,
        DockBottom,
        DockRight,
        Hidden
    }

    [Flags]
    public enum DockAreas
    {
        Float = 1,
        DockLeft = 2,
        DockRight = 4,
        DockTop = 8,
        DockBottom = 16,
        Document = 32
    }

    /// <summary>
    /// The area of the main window that hosts the content forms.
    /// </summary>
    public class DockPanel : Panel
    {
        private double mDockLeftPortion = 0.25;

        public DockContent ActiveAutoHideContent { get; set; }

        /// <summary>
        /// Share of the width given to a pane docked left: below 1 a fraction, else pixels.
        /// The other sides take a quarter.
        /// </summary>
        public double DockLeftPortion
        {
            get { return mDockLeftPortion; }
            set { mDockLeftPortion = value; }
        }

        public DocumentStyle DocumentStyle { get; set; }

        internal void Add(DockContent content)
        {
            var pane = new DockPane();
            content.TopLevel = false;
            content.FormBorderStyle = FormBorderStyle.None;
            content.Dock = DockStyle.Fill;
            pane.Controls.Add(content);

            switch (content.ShowHint)
            {
                case DockState.DockLeft:
                case DockState.DockLeftAutoHide:
                    pane.Dock = DockStyle.Left;
                    pane.Width = Share(DockLeftPortion, Width);
                    break;
                case DockState.DockRight:
                case DockState.DockRightAutoHide:
                    pane.Dock = DockStyle.Right;
                    pane.Width = Share(0.25, Width);
                    break;
                case DockState.DockTop:
                case DockState.DockTopAutoHide:
                    pane.Dock = DockStyle.Top;
                    pane.Height = Share(0.25, Height);
                    break;
                case DockState.DockBottom:
                case DockState.DockBottomAutoHide:
                    pane.Dock = DockStyle.Bottom;
                    pane.Height = Share(0.25, Height);
                    break;
                default:
                    pane.Dock = DockStyle.Fill;
                    break;
            }

            Controls.Add(pane);
            // The Fill pane is laid out last, after every side pane has taken its share.
            if (DockStyle.Fill == pane.Dock)
            {
                pane.BringToFront();
            }
            else
            {
                var splitter = new Splitter { Dock = pane.Dock };
                Controls.Add(splitter);
                splitter.SendToBack();
                pane.SendToBack();
                pane.Splitter = splitter;
            }

            content.Pane = pane;
        }

        private static int Share(double portion, int whole)
        {
            return (int)(portion < 1.0 ? portion * whole : portion);
        }
    }

    /// <summary>
    /// The panel that holds one content form inside the DockPanel.
    /// </summary>
    public class DockPane : Panel
    {
        internal Splitter Splitter { get; set; }

        protected override void OnVisibleChanged(EventArgs e)
        {
            if (null != Splitter)
            {
                Splitter.Visible = Visible;
            }
            base.OnVisibleChanged(e);
        }
    }

    /// <summary>
    /// A form that docks into a DockPanel instead of opening its own window.
    /// </summary>
    public class DockContent : Form
    {
        private string mTabText;
        private bool mShownPending;

        public DockContent()
        {
            DockAreas = DockAreas.DockLeft | DockAreas.DockRight | DockAreas.DockTop | DockAreas.DockBottom | DockAreas.Document | DockAreas.Float;
            ShowHint = DockState.Document;
            CloseButton = true;
        }

        public DockPanel DockPanel { get; private set; }

        public DockPane Pane { get; internal set; }

        public DockAreas DockAreas { get; set; }

        public DockState ShowHint { get; set; }

        public bool CloseButton { get; set; }

        public string TabText
        {
            get { return mTabText; }
            set
            {
                mTabText = value;
                if (null != Pane)
                {
                    Pane.Text = value;
                }
            }
        }

        /// <summary>
        /// Docks the form into the panel the first time, and shows it again there after Hide.
        /// </summary>
        public void Show(DockPanel dockPanel)
        {
            if (null == Pane)
            {
                DockPanel = dockPanel;
                dockPanel.Add(this);
            }
            Show();
        }

        /// <summary>
        /// Mono raises Shown as soon as a docked form is made visible, before its window exists and
        /// before Load; Windows Forms raises it after Load. Shown is held back until then.
        /// </summary>
        protected override void OnShown(EventArgs e)
        {
            if (!IsHandleCreated)
            {
                mShownPending = true;
                return;
            }
            base.OnShown(e);
        }

        protected override void OnLoad(EventArgs e)
        {
            base.OnLoad(e);
            if (mShownPending)
            {
                mShownPending = false;
                BeginInvoke(new MethodInvoker(() => base.OnShown(EventArgs.Empty)));
            }
        }

        protected override void SetVisibleCore(bool value)
        {
            // Hide takes the pane off the main window as well.
            base.SetVisibleCore(value);
            if (null != Pane)
            {
                Pane.Visible = value;
            }
        }

        protected override void OnFormClosed(FormClosedEventArgs e)
        {
            if (null != Pane)
            {
                Pane.Visible = false;
            }
            base.OnFormClosed(e);
        }
    }
}

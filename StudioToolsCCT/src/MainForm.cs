/*
 * Main window of the curve tool, created once through Instance and shown after the splash form.
 * Its constructor reads the installed templates, reports any read problem in an info or error box,
 * builds the curve document from the template adapter and docks one graph form into the dock
 * panel. It then registers its command handlers and sets the window title from the language
 * resources, which the ChangeLanguage command repeats later. Closing first closes the graph form
 * and stops if that form stays open.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using System.Globalization;

using Studio.Classes;


using Studio.Tools.CCT.Interface;
using Studio.Tools.CCT.View.Commands;
using Studio.Tools.CCT.Data;

using CurveGraphForm = Studio.Tools.CCT.View.GraphView.CurveGraphForm;


namespace Studio.Tools.CCT
{
    /// <summary>
    /// Summary description for MainForm.
    /// </summary>
    public class MainForm : Form, IView
    {
        #region Data Definition

        /// <summary>
        /// CurveDocument
        /// </summary>
        private CurveDocument mDocument;

        /// <summary>
        /// View Graph Form
        /// </summary>
        private CurveGraphForm graphForm;

        #endregion

        #region Construction / Cleaning Up Resources

        /// <summary>
        /// Shared instance that CCTAppContext reads through AppForm when the splash form closes.
        /// </summary>
        private static MainForm instance;
        public static MainForm Instance
        {
            get
            {
                // The first access runs the whole constructor, including template reading and any
                // message box it shows. The constructor is public, so forms built elsewhere are
                // not stored here.
                if (instance == null)
                {
                    instance = new MainForm();
                }
                return instance;
            }
        }

        /// <summary>
        /// MainForm constructor
        /// </summary>
        public MainForm()
        {
            // Must run first because it creates mDockPanel, which the graph form is docked into
            // below.
            InitializeComponent();

            // Temporary title; ChangeLanguage replaces it when not in design mode.
            this.Text = Studio.Classes.ApplicationInfo.AssemblyProduct;

            #region Read Installed Template Documents From Template Directory

                TemplateAdapter_MultiLang templateAdapter = new TemplateAdapter_MultiLang();

                // The result picks the message: a missing directory or no defined template gives
                // an info box, an XML read failure or general error gives an error box, and Ok or
                // any other value shows nothing.
                TemplateAdapter_MultiLang.eErrors error = templateAdapter.ReadTemplatesFromTemplateDirectory();
                string errorMessage = String.Empty;
                bool isErrorMessageBoxAsError = false;

                switch (error)
                {
                    case TemplateAdapter_MultiLang.eErrors.errNoAnyTemplateIsDefined:
                    case TemplateAdapter_MultiLang.eErrors.errDirectoryNotExists:
                        errorMessage = templateAdapter.ErrorMessage;
                        break;
                    case TemplateAdapter_MultiLang.eErrors.errReadingFromXmlFailed:
                    case TemplateAdapter_MultiLang.eErrors.errGeneral:
                        isErrorMessageBoxAsError = true;
                        errorMessage = templateAdapter.ErrorMessage;
                        break;

                    case TemplateAdapter_MultiLang.eErrors.Ok:
                    default:
                        errorMessage = String.Empty;
                        break;
                }

                // An empty adapter message shows no box even when the result is not Ok.
                if (!String.IsNullOrEmpty(errorMessage))
                {
                    if (isErrorMessageBoxAsError)
                        CurveGraphForm.ShowMessageBoxAsError(this, errorMessage);
                    else
                        CurveGraphForm.ShowMessageBoxAsInfo(this, errorMessage);
                }

            #endregion

            #region Initialize Document Objects And Graph Form

            // The document is built from the adapter whatever the read result, so it may start
            // with no templates.
            mDocument = new CurveDocument(templateAdapter);
            
            graphForm = new CurveGraphForm(mDocument);
            graphForm.Show(mDockPanel);

            #endregion

            #region Register Command Handlers

            // Passes this form so its methods marked with CommandHandler, such as
            // OnChangeLanguage, can be bound to commands.
            CommandManager.RegisterHandlers(this);

            #endregion 

            if (!this.DesignMode)
            {
                ChangeLanguage(UserCurveTool.Languages.LanguageResources.Manager);
            }
            
        }

        /// <summary>
        /// Override default 
        /// </summary>
        /// <param name="e"></param>
        protected override void OnClosing(CancelEventArgs e)
        {
            if (graphForm != null)
            {
                // Closing the graph form lets it deal with the open document first. If it stays
                // open, the cancelled close means FormClosed is not raised, so CCTAppContext does
                // not end the application.
                graphForm.Close();

                if (graphForm.Visible)
                    e.Cancel = true; //Cancel the form close, because the user didn't save or discard the document
            }

            base.OnClosing(e);
        }
        #endregion

        #region Command Handlers

        #region Command Handlers - Application Common

        /// <summary>
        /// Command handler m_CmdChangeLanguage is tasked for handling change language command.
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="args"></param>
        [CommandHandler("ChangeLanguage")]
        public void OnChangeLanguage(object sender, EventArgs args)
        {
            // Reads the manager again so the title follows the language now selected.
            ChangeLanguage(UserCurveTool.Languages.LanguageResources.Manager);                         
        }
        #endregion

        #endregion

        #region IView Members

        public void ChangeLanguage(System.Resources.ResourceManager rm)
        {
            // The title joins the product name from the resources, the short release version and
            // the build configuration. For example "Curve Tool", "2.1" and "Release" give "Curve
            // Tool V2.1 Release". A missing resource string formats as empty.
            this.Text = String.Format(CultureInfo.InvariantCulture, 
                "{0} V{1} {2}", 
                rm.GetString("MiCOMPx40UserProgrammableCurveTool"), 
                ApplicationInfo.AssemblyReleaseVersionShort,
                ApplicationInfo.AssemblyConfiguration);

            
        }

        #endregion

        #region Ui Generated code

        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            // components stays null because InitializeComponent never creates it.
            if (disposing && components != null)
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Windows Form Designer generated code
        /// <summary>
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.IContainer components;

        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources =
                new System.ComponentModel.ComponentResourceManager(typeof(MainForm));
            this.mDockPanel = new WinFormsUI.Docking.DockPanel();
            this.SuspendLayout();
            // 
            // mDockPanel
            // 
            this.mDockPanel.ActiveAutoHideContent = null;
            this.mDockPanel.Dock = DockStyle.Fill; ;
            this.mDockPanel.DockLeftPortion = 0.45;
            this.mDockPanel.DocumentStyle = WinFormsUI.Docking.DocumentStyle.DockingWindow;
            this.mDockPanel.Font = new System.Drawing.Font("Tahoma", 11F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.World);
            this.mDockPanel.Location = new System.Drawing.Point(0, 0);
            this.mDockPanel.Name = "mDockPanel";
            this.mDockPanel.Size = new System.Drawing.Size(932, 626);
            this.mDockPanel.TabIndex = 0;
            // 
            // MainForm
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(932, 626);
            this.Controls.Add(this.mDockPanel);            
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.Name = "MainForm";
            this.Text = "MainForm";
            
            this.ResumeLayout(false);

        }


        #endregion

        #endregion

      
        #region Data Member 

        /// <summary>
        /// Fills the whole client area and hosts the graph form.
        /// </summary>
        private WinFormsUI.Docking.DockPanel mDockPanel;
        #endregion
    }
}

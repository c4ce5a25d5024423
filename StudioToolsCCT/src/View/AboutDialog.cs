using System;
using System.Windows.Forms;
using System.Resources;
using System.Globalization;

using Studio.Classes;
using Studio.Tools.CCT.Interface;

namespace Studio.Tools.CCT.View
{
    /// <summary>
    /// About dialog showing product, version and copyright information.
    /// </summary>
    public partial class AboutDialog : Form, IView
    {
        #region Constructors

        public AboutDialog()
        {
            InitializeComponent();

            if (!this.DesignMode)
            {
                ChangeLanguage(UserCurveTool.Languages.LanguageResources.Manager);
            }            
        }

        #endregion


        #region Method

        protected override void OnVisibleChanged(EventArgs e)
        {
            base.OnVisibleChanged(e);

            // Texts are re-read on every show, so a language change made while the dialog was
            // hidden is reflected.
            if (Visible && !DesignMode)
            {
                ChangeLanguage(UserCurveTool.Languages.LanguageResources.Manager);
            }
        }

        /// <summary>
        /// Sets the texts of the dialog from the given resources.
        /// </summary>
        /// <param name="rm">The resource manager that holds the translated texts.</param>
        public void ChangeLanguage(ResourceManager rm)
        {
            // A null manager leaves the current label texts in place; on the first call these are
            // the designer defaults.
            if (rm == null)
            {
                return;
            }

            Text = String.Format(CultureInfo.InvariantCulture, "{0} {1}", rm.GetString("About"), rm.GetString("MiCOMPx40UserProgrammableCurveTool"));
            // The title, company name and description labels are cleared rather than filled, so
            // those rows stay empty.
            mProductNameTitleLabel.Text = String.Empty;

            mProductNameLabel.Text = rm.GetString("EngineeringToolForMiCOMPx40");

            mVersionLabel.Text = String.Format(CultureInfo.InvariantCulture, "{0}:", rm.GetString("Version"));
            // Version and build values come from the assembly info, not from resources, so they
            // read the same in every language.
            mVersionValue.Text = String.Format(CultureInfo.InvariantCulture, "{0} {1}", ApplicationInfo.AssemblyReleaseVersionShort, ApplicationInfo.AssemblyConfiguration);

            string assemblyBuildWithoutRevisionNumber = string.Empty;
            assemblyBuildWithoutRevisionNumber = ApplicationInfo.AssemblyVersion;

            mBuildLabel.Text = String.Format(CultureInfo.InvariantCulture, "{0}:", rm.GetString("Build"));
            mBuildValue.Text = String.Format(CultureInfo.InvariantCulture, "{0}", assemblyBuildWithoutRevisionNumber);
            
            mCopyrightLabel.Text = rm.GetString("Copyright");
            mCompanyNameLabel.Text = String.Empty;
            mDescriptionLabel.Text = String.Empty;
            mCopyrightWarningLabel.Text = rm.GetString("CopyrightWarning");
        }

        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #endregion
    }
}

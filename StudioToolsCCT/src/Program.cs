/*
 * Entry point. It applies the saved language preference, runs the message loop under CCTAppContext
 * (splash form, then main form) and saves the user settings when the loop ends. Any exception
 * shows only its message.
 */
using System;
using System.Windows.Forms;

using UserCurveTool.Languages;

namespace Studio.Tools.CCT
{
    static class Program
    {
        /// <summary>
        /// The main entry point for the application.
        /// </summary>
        [STAThread]
        static void Main()
        {
            try
            {
                // Set before any form is built so that their resource lookups use it. The value is
                // "en-GB" until the user stores another.
                LanguageResources.Language = Properties.Settings.Default.AppLanguagePrefered;

                CCTAppContext context = new CCTAppContext();
                // Blocks until the context ends the loop.
                Application.Run(context);

                //Save settings when application exits.
                Studio.Tools.CCT.Properties.Settings.Default.Save();
            }
            catch (Exception e)
            {
                // Exceptions reaching here skip the settings save above.
                MessageBox.Show(e.Message);
            }
            
        }
    }
}

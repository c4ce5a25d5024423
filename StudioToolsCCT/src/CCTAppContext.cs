using System;
using System.Windows.Forms;

using Studio.Tools.CCT.SplashForms;

namespace Studio.Tools.CCT
{
    /// <summary>
    /// Come from http://social.msdn.microsoft.com/Forums/en/clr/thread/e8870b18-f73a-458e-a9aa-d24fcb5b1231   
    /// Uses ApplicationContext and thus works on .NET CF PPC/SP and full .NET 2.0 
    /// </summary> 
    sealed class CCTAppContext : ApplicationContext
    {
        private static object classLock = typeof(CCTAppContext);

        private const int ShortTime = 3000;
        private const int LongTime = 9000;


        private Form mSplashForm = null;
        /// <summary>
        /// Reading this after CloseSplashForm has cleared the field creates a new splash form.
        /// </summary>
        public Form SplashForm
        {
            get
            {
                if (this.mSplashForm == null)
                {
                    lock (classLock)
                    {
                        if (mSplashForm == null)
                        {
                            this.mSplashForm = new SplashForm();
                        }
                    }
                }

                return this.mSplashForm;
            }            
        }

        private MainForm mMainForm = null;
        public Form AppForm
        {
            get
            {
                // Each read goes through MainForm.Instance, so repeated reads return the same
                // form.
                this.mMainForm = Studio.Tools.CCT.MainForm.Instance;
                return this.mMainForm;
            }
        }

        Timer mSplashTimer = null;
        public CCTAppContext()
        {
            // The splash is the first main form, so Run shows it, and OnMainFormClosed swaps in
            // the real form when it closes.
            this.MainForm = this.SplashForm;
      
            this.mSplashTimer = new System.Windows.Forms.Timer();
            this.mSplashTimer.Tick += new EventHandler(this.mSplashTimer_Tick);                            
            // After 3000 ms the tick closes the splash once.
            this.mSplashTimer.Interval = ShortTime;
            this.mSplashTimer.Enabled = true;
        }

        /// <summary>
        /// mSplashTimer.Tick handler - 
        /// switch mainform from SplashForm to this.AppForm 
        /// so that the application can be closed when the AppForm closed.
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void mSplashTimer_Tick(object sender, System.EventArgs e)
        {
            CloseSplashForm();            
        }

        private void CloseSplashForm()
        {
            if (mSplashForm != null)
            {
                // Close before clearing the field, because OnMainFormClosed matches the sender
                // against mSplashForm.
                mSplashForm.Close();
                mSplashForm = null;
            }

            // Both fields end as null, so a repeated call does nothing.
            if (mSplashTimer != null)
            {
                mSplashTimer.Enabled = false;
                mSplashTimer.Dispose();
                mSplashTimer = null;
            }
        }

        protected override void OnMainFormClosed(object sender, System.EventArgs e)
        {
            if (sender != null && sender.Equals(mSplashForm))
            {
                //Close the SplashForm by the timer and show UPCT-MainForm instead
                this.MainForm = this.AppForm;
                
                if (this.MainForm != null)
                {
                    this.MainForm.Show();                 
                }

                CloseSplashForm();

                
                // Return without calling the base, which would end the message loop when the
                // splash closes.
                return;
            }

            //Quit the application when the mSplashTimer is NOT enabled
            if (mSplashTimer == null || mSplashTimer.Enabled == false)
            {
                base.OnMainFormClosed(sender, e);
            }
        }
    }
}

using System;
using System.Collections.Generic;
using System.IO;
using System.Runtime.InteropServices;
using System.Threading;
using System.Windows.Forms;
using Studio.Tools.CCT;

namespace CSharpTests.Start
{
    /// <summary>
    /// Test scaffolding: starts StudioToolsCCT.exe once per test run, in this test domain, the way
    /// a user starts it. The process's command line is set to the program's path (mono's
    /// Application.ExecutablePath and StartupPath are read from it), then ExecuteAssembly runs the
    /// real Program.Main on an STA thread, which also makes the program the domain's entry
    /// assembly (LanguageResources finds the language packs through both). The program keeps
    /// running on its own thread for the rest of the run; tests act on it through Invoke.
    /// Anything that reads LanguageResources must call EnsureStarted first.
    /// </summary>
    public static class ProgramHost
    {
        [DllImport("__Internal")]
        private static extern int mono_runtime_set_main_args(int argc, string[] argv);

        private static readonly object sLock = new object();
        private static readonly ManualResetEvent sShown = new ManualResetEvent(false);
        private static readonly List<string> sSeenForms = new List<string>();
        private static readonly List<Form> sForms = new List<Form>();
        private static Thread sThread;
        private static MainForm sMainForm;

        /// <summary>
        /// The program beside the test assembly (the test project references it, so its language
        /// packs, Templates, Schemas and Help are copied there too).
        /// </summary>
        public static string ProgramPath
        {
            get { return Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "StudioToolsCCT.exe"); }
        }

        /// <summary>
        /// Every top-level form the program showed, as "Type: caption", in the order first seen;
        /// a message box shows as "MessageBoxForm: caption".
        /// </summary>
        public static string[] SeenForms
        {
            get { lock (sSeenForms) return sSeenForms.ToArray(); }
        }

        /// <summary>
        /// Starts the program unless it runs already, and waits for its main window.
        /// </summary>
        public static MainForm EnsureStarted()
        {
            lock (sLock)
            {
                if (null == sThread)
                {
                    mono_runtime_set_main_args(1, new[] { ProgramPath });
                    sThread = new Thread(() =>
                    {
                        Application.Idle += OnIdle;
                        AppDomain.CurrentDomain.ExecuteAssembly(ProgramPath);
                    });
                    sThread.IsBackground = true;
                    sThread.Name = "StudioToolsCCT";
                    sThread.SetApartmentState(ApartmentState.STA);
                    sThread.Start();
                    // Before the domain goes, the forms the program showed are disposed, owned ones
                    // first (mono leaves message boxes and dialogs to finalizers, which then lay out
                    // owners already finalized), and its message loop ends, so no window is torn
                    // down by a thread abort in mid-paint.
                    AppDomain.CurrentDomain.DomainUnload += (s, e) =>
                    {
                        if (null != sMainForm && sMainForm.IsHandleCreated)
                            sMainForm.BeginInvoke((Action)(() =>
                            {
                                for (int i = sForms.Count - 1; i >= 0; i--)
                                    sForms[i].Dispose();
                                Application.ExitThread();
                            }));
                        sThread.Join(TimeSpan.FromSeconds(20));
                    };
                }
            }

            if (!sShown.WaitOne(TimeSpan.FromSeconds(90)))
            {
                throw new TimeoutException("The main window did not show. Forms seen: " + string.Join(", ", SeenForms));
            }
            return sMainForm;
        }

        /// <summary>
        /// Runs the function on the program's UI thread and returns its result.
        /// </summary>
        public static T Invoke<T>(Func<T> function)
        {
            return (T)EnsureStarted().Invoke(function);
        }

        /// <summary>
        /// On each idle moment of the program's thread: notes new top-level forms and finds the
        /// shown main window.
        /// </summary>
        private static void OnIdle(object sender, EventArgs e)
        {
            if (Thread.CurrentThread != sThread)
            {
                return;
            }

            foreach (Form form in Application.OpenForms)
            {
                if (!form.Visible || !form.TopLevel)
                {
                    continue;
                }
                if (!sForms.Contains(form))
                {
                    sForms.Add(form);
                }
                string seen = string.Format("{0}: {1}", form.GetType().Name, form.Text);
                lock (sSeenForms)
                {
                    if (!sSeenForms.Contains(seen))
                    {
                        sSeenForms.Add(seen);
                    }
                }
                if (null == sMainForm && form is MainForm)
                {
                    sMainForm = (MainForm)form;
                    sShown.Set();
                }
            }
        }
    }

    /// <summary>
    /// xunit fixture for test classes and collections that need the started program (or
    /// LanguageResources): IClassFixture&lt;ProgramFixture&gt; or ICollectionFixture&lt;ProgramFixture&gt;.
    /// </summary>
    public sealed class ProgramFixture
    {
        public ProgramFixture()
        {
            MainForm = ProgramHost.EnsureStarted();
        }

        public MainForm MainForm { get; private set; }
    }
}

using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Runtime.InteropServices;
using System.Windows.Forms;
using CSharpTests.Communications;
using CSharpTests.Start;
using Studio.Tools.CCT.Data;
using Studio.Tools.CCT.View.GraphView;
using WinFormsUI.Docking;
using Xunit;

namespace CSharpTests.Curves
{
    [CollectionDefinition("Curves")]
    public class CurvesCollection : ICollectionFixture<ProgramFixture> { }

    /// <summary>
    /// Test scaffolding for the curve jobs: acts on the started program's graph form on its UI
    /// thread and answers the dialogs a job opens (message boxes, file dialogs, the program's own
    /// forms) as a user would, one step per timer tick.
    /// </summary>
    internal static class CurveUi
    {
        public static CurveGraphForm Graph
        {
            get
            {
                return ProgramHost.Invoke(() => ProgramHost.EnsureStarted().Controls.OfType<DockPanel>().Single()
                    .Controls.OfType<DockPane>().SelectMany(p => p.Controls.OfType<CurveGraphForm>()).Single());
            }
        }

        public static CurveDocument Document
        {
            get { return Graph.Document; }
        }

        /// <summary>
        /// Runs the action on the program's thread while the steps answer what it opens; fails when
        /// it does not end within a minute or a step was left unplayed.
        /// </summary>
        public static T Run<T>(Func<T> action, params Func<bool>[] steps)
        {
            return Run(action, true, steps);
        }

        /// <summary>
        /// As Run; with playAll false a step may stay unplayed (a dialog that opens only on some
        /// machines or in some states).
        /// </summary>
        public static T Run<T>(Func<T> action, bool playAll, params Func<bool>[] steps)
        {
            int played = 0;
            var counted = steps.Select(s => (Func<bool>)(() => s() && ++played > 0)).ToArray();
            var main = ProgramHost.EnsureStarted();
            IAsyncResult call = main.BeginInvoke((Func<T>)(() =>
            {
                using (new ModalDriver(counted))
                {
                    return action();
                }
            }));
            Assert.True(call.AsyncWaitHandle.WaitOne(TimeSpan.FromMinutes(1)), "The job did not end.");
            T result = (T)main.EndInvoke(call);
            Assert.True(!playAll || steps.Length == played, "A dialog the job should open did not open.");
            return result;
        }

        public static void Run(Action action, params Func<bool>[] steps)
        {
            Run(() => { action(); return 0; }, steps);
        }

        /// <summary>
        /// Clicks a menu item of the graph form, as the designer named it.
        /// </summary>
        public static void Click(string menuItem, params Func<bool>[] steps)
        {
            Run(() => Field<ToolStripItem>(Graph, menuItem).PerformClick(), steps);
        }

        /// <summary>
        /// A private field of the object or of one of its base classes (a form's controls).
        /// </summary>
        public static T Field<T>(object owner, string name)
        {
            for (Type type = owner.GetType(); ; type = type.BaseType)
            {
                FieldInfo field = type.GetField(name, BindingFlags.NonPublic | BindingFlags.Instance | BindingFlags.DeclaredOnly);
                if (null != field)
                    return (T)field.GetValue(owner);
            }
        }

        /// <summary>
        /// Calls a private method of the object (a handler the form attaches to its controls).
        /// </summary>
        public static object Call(object target, string method, params object[] args)
        {
            return target.GetType().GetMethod(method, BindingFlags.NonPublic | BindingFlags.Instance).Invoke(target, args);
        }

        /// <summary>
        /// The last visible form of type T (and of the given type name), or null.
        /// </summary>
        public static T Open<T>(string typeName = null) where T : Form
        {
            return Application.OpenForms.Cast<Form>().OfType<T>().LastOrDefault(f => f.Visible
                && (null == typeName || f.GetType().Name == typeName));
        }

        /// <summary>
        /// Step: the next message box is answered with the button giving the result; its text is
        /// added to the list.
        /// </summary>
        public static Func<bool> Answer(DialogResult result, List<string> texts = null)
        {
            return () =>
            {
                var box = Open<Form>("MessageBoxForm");
                if (null == box)
                    return false;
                if (null != texts)
                    texts.Add(Field<string>(box, "msgbox_text"));
                Field<Button[]>(box, "buttons").First(b => null != b && b.Text.Replace("&", "") == result.ToString()).PerformClick();
                return true;
            };
        }

        /// <summary>
        /// Step: the open dialog (file, colour, page setup, print) of type T gets the action on its
        /// component, e.g. the path typed and Open or Save pressed.
        /// </summary>
        public static Func<bool> OnDialog<T>(Action<T> act) where T : CommonDialog
        {
            return () =>
            {
                var form = Open<Form>("DialogForm");
                T dialog = null == form ? null : form.GetType().GetField("owner", BindingFlags.NonPublic | BindingFlags.Instance).GetValue(form) as T;
                if (null == dialog)
                    return false;
                act(dialog);
                return true;
            };
        }

        /// <summary>
        /// Step: the open file dialog goes to the file's folder, then the path is typed and Open or
        /// Save pressed (going to the folder first keeps mono's dialog from refusing the path when
        /// the folder it remembers is gone).
        /// </summary>
        public static Func<bool> ChooseFile(string path)
        {
            return OnDialog<FileDialog>(d =>
            {
                object view = Field<object>(d, "mwfFileView");
                view.GetType().GetMethod("ChangeDirectory", new[] { typeof(object), typeof(string) }).Invoke(view, new object[] { null, Path.GetDirectoryName(path) });
                Field<ComboBox>(d, "fileNameComboBox").Text = path;
                Later(() => Field<Button>(d, "openSaveButton").PerformClick());
            });
        }

        /// <summary>
        /// Step: acts on the program's open form of type T; done when the action returns true.
        /// </summary>
        public static Func<bool> OnForm<T>(Func<T, bool> act) where T : Form
        {
            return () =>
            {
                var form = Open<T>();
                return null != form && act(form);
            };
        }

        /// <summary>
        /// Runs the action after the current step, so a step does not wait inside the dialog the
        /// action opens.
        /// </summary>
        public static void Later(Action action)
        {
            ProgramHost.EnsureStarted().BeginInvoke(action);
        }

        [DllImport("__Internal")]
        private static extern int mono_runtime_set_main_args(int argc, string[] argv);

        /// <summary>
        /// Runs CurveGraphForm_Shown as when the program is started with the file argument, then
        /// gives the program its plain command line back.
        /// </summary>
        public static void StartWithArgument(string file, params Func<bool>[] steps)
        {
            mono_runtime_set_main_args(2, new[] { ProgramHost.ProgramPath, file });
            try
            {
                Run(() => Call(Graph, "CurveGraphForm_Shown", Graph, EventArgs.Empty), steps);
            }
            finally
            {
                mono_runtime_set_main_args(1, new[] { ProgramHost.ProgramPath });
            }
        }

        /// <summary>
        /// Writes a user CSV as the input table writer lays it out (header, Ctrl+Z, count, "Q,T").
        /// </summary>
        public static string UserCsv(string path, int count, params double[] xy)
        {
            var lines = new List<string> { "APP: Courier", "TYPE: User Curve", "FORMAT: 1.0", "MODEL: ", "VERSION: 1.0",
                "DOMAIN: 6", "SUBDOMAIN: 0", "REFERENCE: Typed", "DESCRIPTION: from a test", "", "\x1a", count.ToString() };
            for (int i = 0; i < xy.Length; i += 2)
                lines.Add(string.Format(CultureInfo.InvariantCulture, "{0},{1}", xy[i], xy[i + 1]));
            File.WriteAllText(path, string.Join("\n", lines) + "\n");
            return path;
        }

        /// <summary>
        /// Closes every curve through File > Close Curve, answering No to saving it.
        /// </summary>
        public static void CloseAll()
        {
            var list = Field<ListView>(Graph, "Curveslist");
            for (int n = 0; n < 20 && ProgramHost.Invoke(() => list.Items.Count) > 0; n++)
            {
                Run(() => list.Items[0].Selected = true);
                Run(() => { Field<ToolStripItem>(Graph, "menuItem_File_CloseCurve").PerformClick(); return 0; }, false, new[] { Answer(DialogResult.No) });
            }
        }

        /// <summary>
        /// A fresh folder for the files of one test.
        /// </summary>
        public static string TempDir()
        {
            string dir = Path.Combine(Path.GetTempPath(), "CurvesTests", Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(dir);
            return dir;
        }

        public static void DeleteDir(string dir)
        {
            try
            {
                Directory.Delete(dir, true);
            }
            catch (IOException)
            {
                // A curve's product view may still hold its file.
            }
        }
    }
}

using System;
using System.Collections.Generic;
using System.Reflection;
using System.Windows.Forms;

namespace CSharpTests.Communications
{
    /// <summary>
    /// Test scaffolding: plays steps, one per timer tick, inside the modal loop a dialog runs on
    /// the test thread, as a user would act on the open window. A step returns false to be tried
    /// again on the next tick (e.g. while the dialog it waits for is not open yet).
    /// </summary>
    internal sealed class ModalDriver : IDisposable
    {
        private readonly Queue<Func<bool>> mSteps;
        private readonly Timer mTimer = new Timer { Interval = 20 };

        public ModalDriver(params Func<bool>[] steps)
        {
            mSteps = new Queue<Func<bool>>(steps);
            mTimer.Tick += (s, e) =>
            {
                if (mSteps.Count > 0 && mSteps.Peek()())
                    mSteps.Dequeue();
            };
            mTimer.Start();
        }

        public void Dispose()
        {
            mTimer.Dispose();
        }

        /// <summary>
        /// A private field of a form (its controls), as the designer named it.
        /// </summary>
        public static T Field<T>(object form, string name)
        {
            return (T)form.GetType().GetField(name, BindingFlags.NonPublic | BindingFlags.Instance).GetValue(form);
        }

        /// <summary>
        /// The open dialog of type T that is not in answered yet, or null.
        /// </summary>
        public static T OpenDialog<T>(ICollection<Form> answered) where T : Form
        {
            foreach (Form form in Application.OpenForms)
            {
                if (form is T && form.Visible && !answered.Contains(form))
                    return (T)form;
            }
            return null;
        }
    }
}

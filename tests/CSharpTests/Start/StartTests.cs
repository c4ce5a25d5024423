using System;
using System.Linq;
using System.Windows.Forms;
using Studio.Classes;
using Studio.Tools.CCT.Data;
using Studio.Tools.CCT.View.GraphView;
using UserCurveTool.Languages;
using WinFormsUI.Docking;
using Xunit;

namespace CSharpTests.Start
{
    /// <summary>
    /// The program as a user starts it: splash, then the main window with the graph docked, the
    /// templates read and the title in the pack's language.
    /// </summary>
    public class StartTests
    {
        [Fact]
        public void Start_SplashThenMainWindow_GraphDockedTemplatesReadTitleLocalised()
        {
            var main = ProgramHost.EnsureStarted();
            var state = ProgramHost.Invoke(() =>
            {
                var pane = main.Controls.OfType<DockPanel>().Single().Controls.OfType<DockPane>()
                    .Single(p => p.Controls.OfType<CurveGraphForm>().Any());
                var graph = pane.Controls.OfType<CurveGraphForm>().Single();
                return new
                {
                    Title = main.Text,
                    GraphShown = pane.Visible && graph.Visible && DockStyle.Fill == pane.Dock,
                    GraphTab = graph.TabText,
                    Templates = graph.Document.TemplateAdapter.Templates
                        .OrderBy(t => t.Id).Select(t => t.Id + " " + t.CurveCharacteristicType).ToArray(),
                };
            });

            string[] seen = ProgramHost.SeenForms;
            Assert.StartsWith("SplashForm", seen[0]);
            Assert.Contains(seen, f => f.StartsWith("MainForm"));
            // Only the start itself: tests run before this one may have shown boxes of their jobs.
            Assert.DoesNotContain(seen.TakeWhile(f => !f.StartsWith("MainForm")), f => f.StartsWith("MessageBox"));

            Assert.True(state.GraphShown);
            Assert.Equal(new[] { "1.0 eOperate", "2.0 eReset" }, state.Templates);

            string name = LanguageResources.GetString("MiCOMPx40UserProgrammableCurveTool");
            Assert.Contains(LanguageResources.Language, LanguageResources.AvailableLanguages.Keys);
            Assert.Equal(new[] { "de-DE", "en-GB" }, LanguageResources.AvailableLanguages.Keys.OrderBy(k => k));
            Assert.NotEqual("MiCOMPx40UserProgrammableCurveTool", name);
            Assert.Equal(string.Format("{0} V{1} {2}", name, ApplicationInfo.AssemblyReleaseVersionShort, ApplicationInfo.AssemblyConfiguration), state.Title);
            Assert.Equal(LanguageResources.GetString("FennoZaPx40UserProgrammableCurveTool"), state.GraphTab);
        }

        /// <summary>
        /// A key with its ampersand past the end of the translation gets it at the end.
        /// </summary>
        [Fact]
        public void Language_AmpersandPastTranslation_GoesAtItsEnd()
        {
            ProgramHost.EnsureStarted();
            string name = LanguageResources.GetString("LanguageNameNative") + "&";
            Assert.Equal(name, LanguageResources.GetString("LanguageName&Native"));
            Assert.Equal(name, LanguageResources.Manager.GetString("LanguageName&Native", LanguageResources.LanguageInfo));
        }
    }
}

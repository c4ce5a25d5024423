using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using CSharpTests.Start;
using Studio.Tools.CCT.Data;
using Studio.Tools.CCT.View.InfoView;
using UserCurveTool.Languages;
using Xunit;
using ZedGraph;
using static CSharpTests.Curves.CurveUi;

namespace CSharpTests.Curves
{
    /// <summary>
    /// The curve jobs as a user runs them in the started program: from the graph form's menus and
    /// panes to the document, the plot and the files.
    /// </summary>
    [Collection("Curves")]
    public class CurveJobTests : IDisposable
    {
        public void Dispose()
        {
            CloseAll();
        }

        private static Template TemplateById(string id)
        {
            return Document.TemplateAdapter.Templates.Single(t => t.Id == id);
        }

        /// <summary>
        /// Types the points into the curve details pane's table, one cell edit after another.
        /// </summary>
        private static void TypePoints(CurveInfoForm info, params double[] values)
        {
            var grid = Field<DataGridView>(info, "mPointsGrid");
            for (int i = 0; i < values.Length; i++)
            {
                grid.CurrentCell = grid.Rows[i / 2].Cells[i % 2];
                grid.BeginEdit(true);
                grid.EditingControl.Text = values[i].ToString();
                grid.EndEdit();
            }
        }

        private static bool Plotted(Curve curve)
        {
            return Field<ZedGraphControl>(Graph, "zg1").GraphPane.CurveList.Any(c => c.Tag == curve);
        }

        [Fact]
        public void NewInputTable_PointsTypedTemplatePicked_ProductViewInterpolatedAndDrawn()
        {
            Click("menuItem_File_New_InputTable");
            Click("menuItem_View_ShowCurveDetails");
            var state = Run(() =>
            {
                var info = Application.OpenForms.OfType<CurveInfoForm>().Single();
                TypePoints(info, 1, 10, 2, 5, 10, 1, 20, 0.5);
                Field<ComboBox>(info, "mTemplateComboBox").SelectedItem = TemplateById("1.0");
                Field<CheckBox>(info, "mShowProductViewCheckBox").Checked = true;
                Curve curve = Document.CurrentSelection;
                return new { curve, Shadow = curve.ShadowCurve, Drawn = Plotted(curve) && Plotted(curve.ShadowCurve) };
            });

            Assert.Equal(Curve.CurveCreationMethod.ByHand, state.curve.CreationMethod);
            Assert.Equal(new[] { 1d, 2, 10, 20 }, state.curve.Points.Select(p => p.X));
            Assert.Equal(new[] { 10, 5, 1, 0.5 }, state.curve.Points.Select(p => p.Y));
            Assert.True(state.Shadow.IsInterpolated);
            Assert.Equal(40, state.Shadow.Points.Count);
            // On the template's points: Q 3 lies between 2 (5 s) and 10 (1 s).
            Assert.Equal(4.5, state.Shadow.Points.Single(p => Math.Abs(p.X - 3) < 1e-9).Y, 9);
            Assert.True(state.Drawn);
        }
    }
}

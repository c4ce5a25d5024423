/*
 * Drives the started curve program as a user would, one scenario per test, through the graph
 * form's menus, the formula editor, the details pane, the curve list and the command line. The
 * CurveUi helpers click menu items and answer the dialogs that follow, while private designer
 * controls are reached by field name. Results are checked on the document's curves, the ZedGraph
 * pane, the files written and the message texts shown. Each test gets its own temporary directory,
 * and Dispose closes all curves and deletes it afterwards. Tests in the Curves collection run one
 * after another, not in parallel.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Drawing;
using System.Drawing.Printing;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Text.RegularExpressions;
using System.Windows.Forms;
using CSharpTests.Start;
using Studio.Tools.CCT.Data;
using Studio.Tools.CCT.Data.FileOperations;
using Studio.Tools.CCT.Data.Interface;
using Studio.Tools.CCT.View;
using Studio.Tools.CCT.View.Commands;
using Studio.Tools.CCT.View.FormulaView;
using Studio.Tools.CCT.View.InfoView;
using UserCurveTool.Languages;
using Xunit;
using ZedGraph;
using static CSharpTests.Curves.CurveUi;
using Label = System.Windows.Forms.Label;

namespace CSharpTests.Curves
{
    /// <summary>
    /// The curve jobs as a user runs them in the started program: from the graph form's menus,
    /// panes and command line through the document to the plot and the files.
    /// </summary>
    [Collection("Curves")]
    public class CurveJobTests : IDisposable
    {
        /// <summary>
        /// xUnit creates one class instance per test, so each test writes its files into a
        /// directory of its own.
        /// </summary>
        private readonly string mDir = TempDir();

        public void Dispose()
        {
            // Curves are closed before the directory is deleted, since an open input table keeps
            // its file locked, as the input table test shows.
            CloseAll();
            DeleteDir(mDir);
        }

        /// <summary>
        /// Single throws when no template, or more than one, has the id; "1.0" is the operate
        /// template used throughout.
        /// </summary>
        private static Template TemplateById(string id)
        {
            return Document.TemplateAdapter.Templates.Single(t => t.Id == id);
        }

        private static ZedGraphControl Zg
        {
            // The control is read from the form's zg1 field on each access rather than cached.
            get { return Field<ZedGraphControl>(Graph, "zg1"); }
        }

        private static bool Plotted(Curve curve)
        {
            // A curve counts as drawn when some pane item's Tag is that very Curve object; the
            // comparison is by reference, since Tag is an object.
            return Zg.GraphPane.CurveList.Any(c => c.Tag == curve);
        }

        private static CurveInfoForm Info
        {
            // Single throws unless exactly one details pane is open, so tests first open it with
            // menuItem_View_ShowCurveDetails.
            get { return Application.OpenForms.OfType<CurveInfoForm>().Single(); }
        }

        /// <summary>
        /// Types the values into the details pane's points table from its new row on, one cell edit
        /// after another.
        /// </summary>
        private static void TypePoints(params double[] values)
        {
            var grid = Field<DataGridView>(Info, "mPointsGrid");
            // The last row is the grid's new row, so typing starts after the existing points.
            int first = grid.Rows.Count - 1;
            for (int i = 0; i < values.Length; i++)
            {
                // Values go in X, Y pairs: value i lands in row first + i/2, column i%2.
                // TypePoints(1, 10, 2, 5), for example, fills (1, 10) in the new row and (2, 5) in
                // the row that committing it creates.
                grid.CurrentCell = grid.Rows[first + i / 2].Cells[i % 2];
                grid.BeginEdit(true);
                grid.EditingControl.Text = values[i].ToString();
                grid.EndEdit();
            }
        }

        /// <summary>
        /// The IEC standard inverse curve on the operate template, as the formula editor generates
        /// it (CurveDocument.GenerateCurve); it is added, selected and drawn.
        /// </summary>
        private static Curve Generate(string name, double tms = 1)
        {
            return Run(() =>
            {
                Formula formula = Document.NewFormula();
                // At Q = 1, Q^ALPHA - 1 is zero, which is why the first generated point has an
                // infinite time.
                formula.Expression = "TMS*K/(Q^ALPHA-1)";
                formula.Parse();
                formula.Constants["TMS"] = tms;
                formula.Constants["K"] = 0.14;
                formula.Constants["ALPHA"] = 0.02;
                // A return value of 0 is the success code; the new curve is then the current
                // selection.
                Assert.Equal(0, Document.GenerateCurve(formula, TemplateById("1.0"), name));
                return Document.CurrentSelection;
            });
        }

        /// <summary>
        /// Opens the formula editor from the menu item and plays the steps on it.
        /// </summary>
        private static void Editor(string menuItem, params Func<CurveFormulaForm, bool>[] steps)
        {
            // Each step is wrapped in OnForm, so it is given the editor form that the menu item
            // opens.
            Click(menuItem, steps.Select(s => OnForm(s)).ToArray());
        }

        private static bool Press(Form form, string button)
        {
            // The click is handed to Later rather than done in place, and the step reports itself
            // done at once, because the click may close the form or open another dialog.
            Later(() => Field<Button>(form, button).PerformClick());
            return true;
        }

        private static bool Fill(CurveFormulaForm f, string expression, params object[] constants)
        {
            Field<TextBox>(f, "mExpressionTextBox").Text = expression;
            // Validating first parses the expression, so the constants grid has a row for each
            // constant name before values are set.
            Field<Button>(f, "mValidateButton").PerformClick();
            var grid = Field<DataGridView>(f, "mConstantsGrid");
            // Constants come in name, value pairs, so i steps by 2; Single throws if the parsed
            // expression has no row of that name.
            for (int i = 0; i < constants.Length; i += 2)
                grid.Rows.Cast<DataGridViewRow>().Single(r => (string)r.Cells[0].Value == (string)constants[i]).Cells[1].Value = constants[i + 1];
            return true;
        }

        /// <summary>
        /// The IEC standard inverse formula on the operate template, in the editor's controls.
        /// </summary>
        private static void FillStandardInverse(CurveFormulaForm f)
        {
            Fill(f, "TMS*K/(Q^ALPHA-1)", "TMS", "1", "K", "0.14", "ALPHA", "0.02");
            // Setting the index from the enum assumes the combo lists the characteristics in enum
            // order.
            Field<ComboBox>(f, "mCharacteristicComboBox").SelectedIndex = (int)eCurveCharacteristicType.eOperate;
            Field<ComboBox>(f, "mTemplateComboBox").SelectedItem = TemplateById("1.0");
        }

        [Fact]
        public void NewInputTable_PointsTypedTemplatePicked_ProductViewInterpolatedAndDrawn()
        {
            Click("menuItem_File_New_InputTable");
            Click("menuItem_View_ShowCurveDetails");
            var curve = Run(() =>
            {
                // Points (1, 10), (2, 5), (10, 1) and (20, 0.5) are typed in increasing X.
                TypePoints(1, 10, 2, 5, 10, 1, 20, 0.5);
                Field<ComboBox>(Info, "mTemplateComboBox").SelectedItem = TemplateById("1.0");
                Field<CheckBox>(Info, "mShowProductViewCheckBox").Checked = true;
                return Document.CurrentSelection;
            });

            Assert.Equal(Curve.CurveCreationMethod.ByHand, curve.CreationMethod);
            Assert.Equal(new[] { 1d, 2, 10, 20 }, curve.Points.Select(p => p.X));
            Assert.Equal(new[] { 10, 5, 1, 0.5 }, curve.Points.Select(p => p.Y));
            Assert.True(curve.ShadowCurve.IsInterpolated);
            Assert.Equal(40, curve.ShadowCurve.Points.Count);
            // The product view is interpolated into 40 points. At X = 3, between (2, 5) and (10,
            // 1), the slope is -0.5 per unit, so Y = 5 - 0.5 = 4.5.
            Assert.Equal(4.5, curve.ShadowCurve.Points.Single(p => Math.Abs(p.X - 3) < 1e-9).Y, 9);
            Assert.True(ProgramHost.Invoke(() => Plotted(curve) && Plotted(curve.ShadowCurve)));

            // A point typed after a language switch joins those typed before it.
            Func<string, ToolStripItem> language = tag => Field<ToolStripMenuItem>(Graph, "menuItem_Language").DropDownItems.Cast<ToolStripItem>().Single(i => (string)i.Tag == tag);
            // The finally block switches back to en-GB, so a failure here does not leave the next
            // tests reading German resources.
            try
            {
                Run(() => { language("de-DE").PerformClick(); TypePoints(30, 0.25); });
                Assert.Equal(new[] { 1d, 2, 10, 20, 30 }, curve.Points.Select(p => p.X));
                Assert.Equal(new[] { 10, 5, 1, 0.5, 0.25 }, curve.Points.Select(p => p.Y));
            }
            finally
            {
                Run(() => language("en-GB").PerformClick());
            }

            // A row deleted with Delete, and a row with an emptied value, leave the curve.
            Run(() =>
            {
                var grid = Field<DataGridView>(Info, "mPointsGrid");
                grid.ClearSelection();
                grid.Rows[1].Selected = true;
                // ProcessDeleteKey is invoked through reflection with the Delete key, as if
                // pressed, on the selected row 1 (X = 2).
                Call(grid, "ProcessDeleteKey", Keys.Delete);
                grid.CurrentCell = grid.Rows[0].Cells[1];
                grid.BeginEdit(true);
                // Emptying row 0's value (X = 1) removes that point as well, leaving X = 10, 20
                // and 30.
                grid.EditingControl.Text = string.Empty;
                grid.EndEdit();
            });
            Assert.Equal(new[] { 10d, 20, 30 }, curve.Points.Select(p => p.X));
        }

        [Fact]
        public void Formula_GeneratesCurveAndProductView_InvalidFormulaRefusedWithMessage()
        {
            Editor("menuItem_View_ShowFormulaEditor", f =>
            {
                FillStandardInverse(f);
                Field<TextBox>(f, "mCurveNameTextBox").Text = "IEC SI";
                return Press(f, "mGenerateButton");
            });
            Curve curve = Document.CurrentSelection;
            Assert.Equal("IEC SI", curve.Name);
            Assert.Equal(Curve.CurveCreationMethod.ByFormula, curve.CreationMethod);
            // The editor gives 40 points, the first of them at Q = 1 with an infinite time.
            Assert.Equal(40, curve.Points.Count);
            Assert.True(double.IsPositiveInfinity(curve.Points[0].Y));
            // With TMS = 1 at Q = 2: 2^0.02 ≈ 1.013959, so T ≈ 0.14 / 0.013959 ≈ 10.03.
            Assert.Equal(0.14 / (Math.Pow(2, 0.02) - 1), curve.Points.Single(p => p.X == 2).Y, 9);
            Assert.True(curve.ShadowCurve.IsInterpolated);

            var messages = new List<string>();
            // The unbalanced "TMS*(K" is refused on Generate. The message box is answered OK and
            // recorded, then the editor is closed, so the document keeps only the first curve.
            Click("menuItem_File_New_Formula",
                OnForm<CurveFormulaForm>(f => { Field<TextBox>(f, "mExpressionTextBox").Text = "TMS*(K"; return Press(f, "mGenerateButton"); }),
                Answer(DialogResult.OK, messages),
                OnForm<CurveFormulaForm>(f => Press(f, "mCloseButton")));
            Assert.Equal(new[] { LanguageResources.GetString("InvalidFormula") }, messages);
            Assert.Single(Document.CurvesList);
        }

        [Fact]
        public void Formula_DefiniteMinimumTimeFromTheEditor_FixesTRightOfItsQ()
        {
            Editor("menuItem_View_ShowFormulaEditor", f =>
            {
                FillStandardInverse(f);
                Field<CheckBox>(f, "mDMTCheckBox").Checked = true;
                // The definite minimum time starts at Q = 10 with T = 0.5, below the formula's
                // 0.14 / (10^0.02 - 1) ≈ 2.97 there.
                Field<NumericUpDown>(f, "mDMTxUpDown").Value = 10;
                Field<NumericUpDown>(f, "mDMTyUpDown").Value = 0.5m;
                return Press(f, "mGenerateButton");
            });
            Curve curve = Document.CurrentSelection;
            Assert.All(curve.Points.Where(p => p.X >= 10), p => Assert.Equal(0.5, p.Y));
            // Left of Q = 10 the formula still holds: at Q = 5, 5^0.02 ≈ 1.03271, so T ≈ 4.28.
            Assert.Equal(0.14 / (Math.Pow(5, 0.02) - 1), curve.Points.Single(p => p.X == 5).Y, 9);
        }

        [Fact]
        public void Formula_ConstantThatIsNoNumber_RefusedInItsRowAndTheEditorGoesOn()
        {
            string error = null;
            Editor("menuItem_File_New_Formula", f =>
            {
                var grid = Field<DataGridView>(f, "mConstantsGrid");
                grid.CurrentCell = grid.Rows[0].Cells[1];
                grid.BeginEdit(true);
                grid.EditingControl.Text = "abc";
                // The editor still holds "abc" while Validate is clicked twice. The row's error
                // text is read after the second click, and the editor stays open.
                Field<Button>(f, "mValidateButton").PerformClick();
                Field<Button>(f, "mValidateButton").PerformClick();
                error = grid.Rows[0].ErrorText;
                grid.EditingControl.Text = "2";
                Field<Button>(f, "mValidateButton").PerformClick();
                // Validating with "2" commits it into the cell; error ends up as the row's
                // message, then "|", then the value.
                error += "|" + grid.Rows[0].Cells[1].Value;
                return Press(f, "mCloseButton");
            });
            Assert.Equal(LanguageResources.GetString("ValueIsNotANumber") + "|2", error);
        }

        [Fact]
        public void FormulaFile_SavedThenOpenedFromMenuAndCommandLine()
        {
            string file = Path.Combine(mDir, "si.xml");
            Editor("menuItem_View_ShowFormulaEditor", f =>
            {
                Field<TextBox>(f, "mNameTextBox").Text = "Standard inverse";
                Fill(f, "TMS*K/(Q^ALPHA-1)", "TMS", "0.5", "K", "0.14", "ALPHA", "0.02");
                Field<ComboBox>(f, "mCharacteristicComboBox").SelectedIndex = (int)eCurveCharacteristicType.eOperate;
                return Press(f, "mSaveAsButton");
            }, f => ChooseFile(file)(), f => f.Text.Contains("si.xml") && Press(f, "mCloseButton"));
            Assert.True(File.Exists(file));

            var shown = new List<string>();
            Func<CurveFormulaForm, bool> read = f =>
            {
                // The same wait is used when reading: steps are retried until the editor shows the
                // opened file.
                if (!f.Text.Contains("si.xml"))
                    return false;
                shown.Add(string.Join("|", Field<TextBox>(f, "mNameTextBox").Text, Field<TextBox>(f, "mExpressionTextBox").Text,
                    Field<ComboBox>(f, "mCharacteristicComboBox").SelectedIndex,
                    string.Join(" ", Field<DataGridView>(f, "mConstantsGrid").Rows.Cast<DataGridViewRow>().Select(r => r.Cells[0].Value + "=" + r.Cells[1].Value))));
                return Press(f, "mCloseButton");
            };
            Click("mContextMenu_Formula", ChooseFile(file), OnForm(read));
            StartWithArgument(file, OnForm(read));
            // The 2 is the combo index that was set from eOperate before saving, read back from
            // both openings.
            string expected = "Standard inverse|TMS*K/(Q^ALPHA-1)|2|TMS=0.5 K=0.14 ALPHA=0.02";
            Assert.Equal(new[] { expected, expected }, shown);
        }

        [Fact]
        public void OpenInputTable_UserCsvAndProductCrvLoadAndDraw_BadFilesGiveTheirMessages()
        {
            // Points (1, 8), (4, 2) and (20, 1). count.csv differs only in its leading count of 4,
            // which gives the invalid-number-of-points message.
            string csv = UserCsv(Path.Combine(mDir, "user.csv"), 3, 1, 8, 4, 2, 20, 1);
            File.Copy(csv, Path.Combine(mDir, "copy.csv"));
            string badHeader = Path.Combine(mDir, "bad.csv");
            // Renaming the TYPE: header key makes header reading fail with code -10.
            File.WriteAllText(badHeader, File.ReadAllText(csv).Replace("TYPE:", "KIND:"));
            string badCount = UserCsv(Path.Combine(mDir, "count.csv"), 4, 1, 8, 4, 2, 20, 1);
            Click("mContextMenu_InputTable", ChooseFile(csv));
            Curve user = Document.CurrentSelection;
            Assert.Equal(new[] { 1d, 4, 20 }, user.Points.Select(p => p.X));
            Assert.Equal(new[] { 8d, 2, 1 }, user.Points.Select(p => p.Y));
            Assert.Equal("1.0", user.Template.Id);
            Assert.True(user.ShadowCurve.IsInterpolated);

            string crv = Path.Combine(mDir, "product.crv");
            user.ShadowCurve.FileDir = mDir;
            user.ShadowCurve.FileName = "product.crv";
            // Writing the product view as a CRV returns 0 on success. Opening it from the command
            // line then yields a CrvFile curve to compare with the interpolated points.
            Assert.Equal(0, new SaveProductCRV_Strategy().SaveCurve(user.ShadowCurve));
            StartWithArgument(crv);
            Curve product = Document.CurrentSelection;
            Assert.Equal(Curve.CurveSourceType.CrvFile, product.SourceType);
            Assert.Equal(40, product.Points.Count);
            Assert.All(product.Points.Zip(user.ShadowCurve.Points, (a, b) => a.X - b.X), d => Assert.Equal(0, d, 9));
            // Y is compared as a ratio to 5 digits because the CRV stores times as integers.
            Assert.All(product.Points.Zip(user.ShadowCurve.Points, (a, b) => a.Y / b.Y), r => Assert.Equal(1, r, 5));
            Assert.True(ProgramHost.Invoke(() => Plotted(user) && Plotted(product)));

            // An open input table keeps its file locked, so the command line gives a copy.
            StartWithArgument(Path.Combine(mDir, "copy.csv"));
            // The user curve, the product file and the copy make three curves.
            Assert.Equal(3, Document.CurvesList.Count);

            var messages = new List<string>();
            Click("mContextMenu_InputTable", ChooseFile(badHeader), Answer(DialogResult.OK, messages));
            Click("mContextMenu_InputTable", ChooseFile(badCount), Answer(DialogResult.OK, messages));
            // The file held by the open input table gives its message.
            Click("mContextMenu_InputTable", ChooseFile(csv), Answer(DialogResult.OK, messages));
            // Messages arrive in the order of the three attempts, and none of the failed files
            // adds a curve.
            Assert.Equal(new[] { string.Format(LanguageResources.GetString("ErrorDuringHeaderReading"), -10), LanguageResources.GetString("InvalidNumberOfPoints"),
                string.Format(LanguageResources.GetString("ErrorDuringOpeningFile"), csv) }, messages);
            Assert.Equal(3, Document.CurvesList.Count);
        }

        [Fact]
        public void SaveAs_InputTableProductAndDccFiles_LoadBackToTheSamePoints()
        {
            Curve curve = Generate("Saved");
            Func<string, Curve> load = path =>
            {
                // Reading into a new Curve checks what is on disk, independent of the curves in
                // the document.
                var c = new Curve(Document) { FileDir = mDir, FileName = path };
                Assert.Equal(0, c.Read());
                // Releasing the lock right after reading lets the directory be deleted in Dispose.
                c.LockRelease();
                return c;
            };

            Click("menuItem_File_SaveAs_InputTableView", ChooseFile(Path.Combine(mDir, "user.csv")));
            // Changed, Save > Input Table View writes to that file again without asking.
            Run(() => curve.Points[5].Y = 42);
            Click("menuItem_File_Save_InputTableView");
            Click("menuItem_File_SaveAs_ProductView", ChooseFile(Path.Combine(mDir, "product.crv")));
            Click("menuItem_File_SaveAs_ProductView", ChooseFile(Path.Combine(mDir, "product.csv")));
            Click("menuItem_File_SaveAs_DccFile", ChooseFile(Path.Combine(mDir, "curve.dcc")));
            // With All files chosen, a name typed without extension is saved as an input table.
            Click("menuItem_File_SaveAs_InputTableView", OnDialog<FileDialog>(d => Field<ComboBox>(d, "fileTypeComboBox").SelectedIndex = 1), ChooseFile(Path.Combine(mDir, "plain")));
            // Close Curve lets go of the input table's file; the product view keeps its CSV until asked.
            CloseAll();
            curve.ShadowCurve.LockRelease();

            Assert.Equal(File.ReadAllText(Path.Combine(mDir, "user.csv")), File.ReadAllText(Path.Combine(mDir, "plain.csv")));
            Curve user = load("user.csv");
            Assert.All(user.Points.Zip(curve.Points, (a, b) => a.X - b.X), d => Assert.Equal(0, d, 12));
            // Point 0 is skipped because its Y is infinite, and infinity divided by infinity is
            // NaN.
            Assert.All(user.Points.Skip(1).Zip(curve.Points.Skip(1), (a, b) => a.Y / b.Y), r => Assert.Equal(1, r, 12));
            Assert.Equal(42, user.Points[5].Y);
            Curve product = load("product.crv");
            Assert.All(product.Points.Zip(curve.ShadowCurve.Points, (a, b) => a.X - b.X), d => Assert.Equal(0, d, 9));
            // The CRV holds int.MaxValue / (1000 T) as an integer: long times lose a few digits.
            Assert.All(product.Points.Skip(1).Zip(curve.ShadowCurve.Points.Skip(1), (a, b) => a.Y / b.Y), r => Assert.InRange(r, 0.999, 1.001));
            Assert.True(double.IsPositiveInfinity(product.Points[0].Y));

            string[] productCsv = File.ReadAllLines(Path.Combine(mDir, "product.csv"));
            Assert.Equal(new[] { "40", "0", (2147483647u / Convert.ToUInt32(curve.ShadowCurve.Points[1].Y * 1000)).ToString() }, productCsv.Skip(11).Take(3));
            // Eleven header lines, the count line and one line per point.
            Assert.Equal(12 + 40, productCsv.Length);
            string[] dcc = File.ReadAllLines(Path.Combine(mDir, "curve.dcc"));
            Assert.Equal("BEGIN CURR-DEVICE", dcc[0]);
            Assert.Equal(39 + 5, dcc.Length);
        }

        [Fact]
        public void CloseCurveAndExit_ChangedCurveAsksToSave_CancelKeepsIt()
        {
            Curve curve = Generate("Unsaved");
            var messages = new List<string>();
            // Answering Cancel to the unsaved-changes prompt keeps the curve open.
            Click("menuItem_File_CloseCurve", Answer(DialogResult.Cancel, messages));
            Assert.Contains(curve, Document.CurvesList);

            Click("menuItem_File_Exit", Answer(DialogResult.Cancel, messages));
            // The cancelled exit leaves both the main form and the graph form visible.
            Assert.True(ProgramHost.Invoke(() => ProgramHost.EnsureStarted().Visible && Graph.Visible));
            Assert.Contains(curve, Document.CurvesList);
            Assert.Equal(2, messages.Count);
            Assert.All(messages, m => Assert.StartsWith(LanguageResources.GetString("UserCurveIsChanged"), m));

            // Answering No closes the curve without saving it.
            Click("menuItem_File_CloseCurve", Answer(DialogResult.No));
            Assert.Empty(Document.CurvesList);
        }

        [Fact]
        public void CurveList_CheckSelectColourPointsViewAndDoubleClickOnAPoint()
        {
            Curve first = Generate("First");
            Curve second = Generate("Second", 3);
            Click("menuItem_View_ShowCurveDetails");
            var list = Field<ListView>(Graph, "Curveslist");
            // Curve list rows carry their Curve in Tag; Single throws if a curve has no row or
            // several.
            Func<Curve, ListViewItem> row = c => list.Items.Cast<ListViewItem>().Single(i => i.Tag == c);

            Assert.False(Run(() => { row(first).Checked = false; return Plotted(first); }));
            Assert.True(Run(() => { row(first).Checked = true; return Plotted(first); }));
            Assert.Same(first, Run(() => { row(first).Selected = true; return Document.CurrentSelection; }));

            // The colour dialog is answered by setting its private selected-colour panel and
            // pressing OK.
            Run(() => Field<Button>(Info, "mColorButton").PerformClick(), OnDialog<ColorDialog>(d =>
            {
                Field<Panel>(d, "selectedColorPanel").BackColor = Color.FromArgb(10, 20, 30);
                Field<Button>(d, "okButton").PerformClick();
            }));
            var line = ProgramHost.Invoke(() => (LineItem)Zg.GraphPane.CurveList.Single(c => c.Tag == first));
            Assert.Equal(Color.FromArgb(10, 20, 30).ToArgb(), line.Color.ToArgb());

            Assert.Equal(SymbolType.Circle, Run(() => { Field<CheckBox>(Info, "mShowPointsCheckBox").Checked = true; return line.Symbol.Type; }));
            // Unchecking the view removes the curve from the plot, while the product view checkbox
            // adds its shadow curve.
            Assert.False(Run(() => { Field<CheckBox>(Info, "mShowViewCheckBox").Checked = false; return Plotted(first); }));
            Assert.True(Run(() => { Field<CheckBox>(Info, "mShowProductViewCheckBox").Checked = true; return Plotted(first.ShadowCurve); }));

            // A double-click on the 6th point of the second curve selects that curve and point.
            var picked = Run(() =>
            {
                CurvePoint point = second.Points[5];
                // GeneralTransform turns the point's axis values into pixel coordinates in the
                // pane, where the double-click is sent.
                PointF at = Zg.GraphPane.GeneralTransform(point.X, point.Y, CoordType.AxisXYScale);
                Call(Zg, "OnMouseDoubleClick", new MouseEventArgs(MouseButtons.Left, 2, (int)at.X, (int)at.Y, 0));
                // The selection and the grid row are read on the UI thread and returned together
                // in one anonymous object.
                return new { Document.CurrentSelection, Field<DataGridView>(Info, "mPointsGrid").CurrentCell.RowIndex };
            });
            Assert.Same(second, picked.CurrentSelection);
            // Row index 5 is the sixth point, the one double-clicked.
            Assert.Equal(5, picked.RowIndex);
        }

        [Fact]
        public void CurveList_DoubleClickOnTheName_KeepsTheCheckAndRefreshesTheRow()
        {
            Curve curve = Generate("Clicked");
            var list = Field<ListView>(Graph, "Curveslist");
            Assembly forms = typeof(Control).Assembly;
            // Mono's X11 driver keeps the mouse button state in this static field, which the list
            // reads while it handles a double-click.
            FieldInfo buttons = forms.GetType("System.Windows.Forms.XplatUIX11").GetField("MouseState", BindingFlags.NonPublic | BindingFlags.Static);
            var shown = Run(() =>
            {
                ListViewItem row = list.Items.Cast<ListViewItem>().Single(i => i.Tag == curve);
                row.Selected = true;
                Control items = Field<Control>(list, "item_control");
                Rectangle name = row.GetBounds(ItemBoundsPortion.Label);
                // The point lies 10 pixels into the name's label, at half its height.
                Point at = new Point(name.X + 10, name.Y + name.Height / 2);
                // The pointer is over the name with its button down, as X reports it while the list
                // handles the double-click.
                Cursor.Position = list.PointToScreen(at);
                // The button is set down only for the call; the finally block resets it, so later
                // input does not see a held button.
                buttons.SetValue(null, MouseButtons.Left);
                try
                {
                    // The list's coordinates are shifted into the item control's own, and a click
                    // count of 2 makes it a double-click.
                    Call(items, "OnMouseDown", new MouseEventArgs(MouseButtons.Left, 2, at.X - items.Left, at.Y - items.Top, 0));
                }
                finally
                {
                    buttons.SetValue(null, MouseButtons.None);
                }
                return row;
            });
            // The check mark and the plotted curve must survive the double-click.
            Assert.True(Run(() => shown.Checked && Plotted(curve)));
        }

        [Fact]
        public void GraphOptions_AxesLinearOrLogarithmic_GridLinesOnAndOff()
        {
            Func<string, string> click = item => Run(() =>
            {
                Field<ToolStripItem>(Graph, item).PerformClick();
                var pane = Zg.GraphPane;
                // Each result gives the X and Y axis types and the major and minor grid
                // visibility. The first result implies the graph starts as Log, Log, True, True.
                return string.Join(" ", pane.XAxis.Type, pane.YAxis.Type, pane.XAxis.MajorGrid.IsVisible, pane.YAxis.MinorGrid.IsVisible);
            });
            Assert.Equal("Linear Log True True", click("menuItem_GraphOptions_XAxisScale_Linear"));
            Assert.Equal("Linear Linear True True", click("menuItem_GraphOptions_YAxisScale_Linear"));
            // The grid items toggle: the first click turns a grid off, and the second click,
            // further down, turns it on again.
            Assert.Equal("Linear Linear False True", click("menuItem_GraphOptions_DrawGridLines_MajorGridLines"));
            Assert.Equal("Linear Linear False False", click("menuItem_GraphOptions_DrawGridLines_MinorGridLines"));
            Assert.Equal("Log Linear False False", click("menuItem_GraphOptions_XAxisScale_Logarithmic"));
            Assert.Equal("Log Log False False", click("menuItem_GraphOptions_YAxisScale_Logarithmic"));
            Assert.Equal("Log Log True False", click("menuItem_GraphOptions_DrawGridLines_MajorGridLines"));
            Assert.Equal("Log Log True True", click("menuItem_GraphOptions_DrawGridLines_MinorGridLines"));
        }

        [Fact]
        public void PageSetupPrintPreviewAndPrint_AnyOrder_EachPreviewShowsThePageAndEachPrintSendsOneJob()
        {
            // The preview needs a valid printer queue on this machine.
            Assert.True(new PrinterSettings().IsValid, "The preview needs a printer queue (CUPS) on this machine.");
            Generate("Printed");
            // Cancelling Page Setup and Print first checks that they do not spoil the preview and
            // print that follow.
            Click("menuItem_File_PageSetup", OnDialog<PageSetupDialog>(d => Field<Button>(d, "button_cancel").PerformClick()));
            Click("menuItem_File_Print", OnDialog<PrintDialog>(d => Field<Button>(d, "cancel_button").PerformClick()));

            Func<int> ink = () =>
            {
                Click("menuItem_File_PrintPreview");
                return Run(() =>
                {
                    var preview = Open<PrintPreviewDialog>();
                    // Events are pumped so the preview renders its page before the page list is
                    // read.
                    Application.DoEvents();
                    var pages = Field<PreviewPageInfo[]>(preview.PrintPreviewControl, "page_infos");
                    var page = (Bitmap)pages.Single().Image;
                    int dark = 0;
                    // Every fourth pixel in each direction is sampled; more than 100 dark samples
                    // means the page is not blank.
                    for (int x = 0; x < page.Width; x += 4)
                        for (int y = 0; y < page.Height; y += 4)
                            if (page.GetPixel(x, y).GetBrightness() < 0.5)
                                dark++;
                    preview.Close();
                    return dark;
                });
            };
            // The highest job id in the CUPS queues, printed or not.
            Func<int> lastJob = () =>
            {
                var lpstat = Process.Start(new ProcessStartInfo("lpstat", "-W all -o") { UseShellExecute = false, RedirectStandardOutput = true });
                string jobs = lpstat.StandardOutput.ReadToEnd();
                lpstat.WaitForExit();
                // Job lines look like "queue-123 …", and the largest number is taken.
                // DefaultIfEmpty gives 0 when no job is listed.
                return Regex.Matches(jobs, @"^\S+-(\d+) ", RegexOptions.Multiline).Cast<Match>().Select(m => int.Parse(m.Groups[1].Value)).DefaultIfEmpty().Max();
            };
            Assert.True(ink() > 100, "The preview page is blank.");
            int before = lastJob();
            Click("menuItem_File_Print", OnDialog<PrintDialog>(d => Field<Button>(d, "accept_button").PerformClick()));
            // Exactly one new job id means accepting the dialog printed once.
            Assert.Equal(before + 1, lastJob());
            // A preview after printing must still show the page.
            Assert.True(ink() > 100, "The second preview page is blank.");
        }

        [Fact]
        public void Language_MenuListsPacks_SwitchChangesOpenWindowsAndIsKept()
        {
            Click("menuItem_View_ShowCurveDetails");
            var menu = Field<ToolStripMenuItem>(Graph, "menuItem_Language");
            var items = ProgramHost.Invoke(() => menu.DropDownItems.Cast<ToolStripMenuItem>().ToArray());
            // The menu must list exactly the available language names, compared as sorted sets.
            Assert.Equal(LanguageResources.AvailableLanguages.Values.OrderBy(v => v), items.Select(i => i.Text).OrderBy(v => v));
            Func<string, string> choose = language => Run(() =>
            {
                items.Single(i => (string)i.Tag == language).PerformClick();
                // Saving and reloading the settings shows that the chosen language is written to
                // the stored settings, not only held in memory.
                Studio.Tools.CCT.Properties.Settings.Default.Save();
                Studio.Tools.CCT.Properties.Settings.Default.Reload();
                // Gives the main title, the File menu text, the details pane title, the checked
                // item's tag and the saved language, joined with "|".
                return string.Join("|", ProgramHost.EnsureStarted().Text, Field<ToolStripItem>(Graph, "menuItem_File").Text,
                    Info.Text, items.Single(i => i.Checked).Tag, Studio.Tools.CCT.Properties.Settings.Default.AppLanguagePrefered);
            });
            try
            {
                string german = choose("de-DE");
                Assert.StartsWith(LanguageResources.GetString("MiCOMPx40UserProgrammableCurveTool") + " V", german);
                Assert.EndsWith("|" + LanguageResources.GetString("&File") + "|" + LanguageResources.GetString("CurveDetails") + "|de-DE|de-DE", german);
                Assert.Contains("Datei", german);
            }
            finally
            {
                // Switching back in the finally block restores English for later tests and checks
                // it.
                Assert.EndsWith("|en-GB|en-GB", choose("en-GB"));
            }
        }

        [Fact]
        public void Help_AboutShowsProductVersionBuild_HelpContentOpensTheLanguagesIndex()
        {
            var about = new List<string>();
            Click("menuItem_Help_About", OnForm<AboutDialog>(d =>
            {
                about.AddRange(new[] { d.Text, Field<Label>(d, "mProductNameLabel").Text, Field<Label>(d, "mVersionValue").Text, Field<Label>(d, "mBuildValue").Text });
                return Press(d, "mOkButton");
            }));
            Assert.Equal(new[]
            {
                LanguageResources.GetString("About") + " " + LanguageResources.GetString("MiCOMPx40UserProgrammableCurveTool"),
                LanguageResources.GetString("EngineeringToolForMiCOMPx40"),
                "1.0.0 " + Studio.Classes.ApplicationInfo.AssemblyConfiguration,
                "1.0.0.0",
            }, about);

            // The shell may not open files on this machine; then the code's warning is shown.
            var messages = new List<string>();
            // The warning may not appear, and All passes on an empty list, so only its text is
            // checked when it is shown.
            Run(() => { Field<ToolStripItem>(Graph, "menuItem_Help_HelpContent").PerformClick(); return 0; }, false, Answer(DialogResult.OK, messages));
            Assert.All(messages, m => Assert.Equal(LanguageResources.GetString("HelpFilesAreNotAccessible"), m));
            // GetHelpFilePath is private and is reached through Call.
            string help = Run(() => (string)Call(Graph, "GetHelpFilePath"));
            // The path follows the current language: Help, then the language, then HelpIndex.html.
            Assert.Equal(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Help", LanguageResources.Language, "HelpIndex.html"), help);
            Assert.True(File.Exists(help));
        }

        [Fact]
        public void PublicCalls_FormulaValidatorAndGlobalizedAttributes()
        {
            string valid = Path.Combine(mDir, "valid.xml"), invalid = Path.Combine(mDir, "invalid.xml");
            var formula = new Formula("A*Q") { Name = "f", FileDirectory = mDir, FileName = "valid.xml" };
            formula.Parse();
            // Save returns 0 on success, writing valid.xml, which the invalid copy is made from.
            Assert.Equal(0, formula.Save());
            // Replacing the numeric characteristic with text is what makes the copy fail the
            // schema.
            File.WriteAllText(invalid, File.ReadAllText(valid).Replace("<Characteristic>0</Characteristic>", "<Characteristic>zero</Characteristic>"));
            string schema = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Schemas", "formula.xsd");
            Func<string, bool> validate = file =>
            {
                var validator = new FormulaValidatorObserver(file) { SchemaFile = schema };
                validator.ValidateXml(file, XMLSchemaType.eSchema);
                // Validated, the file is let go.
                File.Open(file, FileMode.Open, FileAccess.ReadWrite, FileShare.None).Close();
                return validator.ValidationResult;
            };
            Assert.True(validate(valid));
            Assert.False(validate(invalid));

            Assert.Equal(LanguageResources.GetString("Template"), new GlobalizedDisplayNameAttribute("Template").DisplayName);
            Assert.Equal(LanguageResources.GetString("CurveDescription"), new GlobalizedDescriptionAttribute("CurveDescription").Description);
            Assert.Equal(LanguageResources.GetString("Device"), new GlobalizedCategoryAttribute("Device").Category);
            // Without this check, an untranslated key returned as itself would still satisfy the
            // three equalities above.
            Assert.NotEqual("CurveDescription", LanguageResources.GetString("CurveDescription"));
        }

        [Fact]
        public void PublicCalls_CommandEnablesAndShowsItsToolStripInvokers()
        {
            var item = new ToolStripMenuItem();
            var command = new Command("Invokers");
            command.InvokerAdd(item);
            // Disabling and hiding the command must carry over to each invoker added to it.
            command.Enabled = false;
            command.Visible = false;
            Assert.False(item.Enabled);
            // Available is false when Visible was set false, whether or not the item is shown on
            // screen.
            Assert.False(item.Available);
        }
    }
}

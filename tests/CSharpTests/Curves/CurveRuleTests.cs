/*
 * Checks the rules the curve jobs depend on: formula parsing and evaluation, interpolation of a
 * curve's shadow onto its template's points, the text and byte layouts the save strategies write,
 * reading dot decimals under a comma culture, the CRV checksum on read-back, and template loading
 * with its error codes. Curves come from the started program's document through the CurveUi
 * helpers. Jobs that may open a message box run on the program's thread through Run, with steps
 * that answer the box and record its text. Each test instance writes into its own temporary
 * folder, which Dispose removes.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Text;
using System.Threading;
using System.Windows.Forms;
using Studio.Tools.CCT.Data;
using Studio.Tools.CCT.Data.FileOperations;
using Studio.Tools.CCT.Data.FileOperations.Interfaces;
using UserCurveTool.Languages;
using Xunit;
using static CSharpTests.Curves.CurveUi;

namespace CSharpTests.Curves
{
    /// <summary>
    /// The rules the curve jobs rest on: the formula evaluator, interpolation onto a template, the
    /// file formats with the CRV's CRC, and template reading with its error codes.
    /// </summary>
    [Collection("Curves")]
    public class CurveRuleTests : IDisposable
    {
        /// <summary>
        /// xUnit creates a new instance for each test, so every test gets a fresh folder.
        /// </summary>
        private readonly string mDir = TempDir();

        public void Dispose()
        {
            // DeleteDir swallows IOException, so a file still held open leaves the folder behind
            // instead of failing the test.
            DeleteDir(mDir);
        }

        /// <summary>
        /// A curve of the program's document on the template, with the points (Q, T, Q, T, ...).
        /// </summary>
        private static Curve NewCurve(string templateId, params double[] xy)
        {
            Curve curve = Document.NewCurve();
            curve.NameLow = "Rule";
            curve.Description = "rules";
            // 0 is the success code; a template version the adapter does not know fails here,
            // before any point is added.
            Assert.Equal(0, curve.SetTemplateMemberByVersion(templateId));
            // Arguments are taken in pairs, and the third argument is the pair's index, so (1, 10,
            // 2, 5) gives points 0 and 1; an odd count would read past the array.
            for (int i = 0; i < xy.Length; i += 2)
                curve.Points.Add(new CurvePoint(xy[i], xy[i + 1], i / 2));
            return curve;
        }

        private static double At(Curve curve, double x)
        {
            // The 1e-9 tolerance lets computed X values match. Single throws when no point or more
            // than one point lies at x.
            return curve.Points.Single(p => Math.Abs(p.X - x) < 1e-9).Y;
        }

        [Fact]
        public void Evaluator_PrecedencePowerUnaryMinusConstants_InvalidTextRefused()
        {
            // Each text must parse before it is evaluated, and the text is the assertion message,
            // so a failing case names itself.
            Func<string, double> eval = text =>
            {
                var formula = new Formula(text);
                Assert.True(formula.Parse(), text);
                return formula.EvaluateFormula();
            };
            Assert.Equal(7, eval("1 + 2 * 3"));
            Assert.Equal(9, eval("(1 + 2) * 3"));
            Assert.Equal(1, eval("8 / 4 / 2"));
            // 2 ^ 3 ^ 2 gives 512 = 2 ^ 9, so power groups to the right; -2 ^ 2 gives -4, so power
            // binds tighter than unary minus.
            Assert.Equal(512, eval("2 ^ 3 ^ 2"));
            Assert.Equal(-4, eval("-2 ^ 2"));
            Assert.Equal(-6, eval("2 * -3"));
            Assert.Equal(0.25, eval("2 ^ -2"));

            var iec = new Formula("TMS * K / (Q ^ ALPHA - 1)");
            Assert.True(iec.Parse());
            // Parsing collects every identifier as a constant; the order of Keys is not fixed,
            // hence the sort.
            Assert.Equal(new[] { "ALPHA", "K", "Q", "TMS" }, iec.Constants.Keys.OrderBy(k => k));
            iec.Constants["TMS"] = 0.5;
            iec.Constants["K"] = 0.14;
            iec.Constants["ALPHA"] = 0.02;
            iec.Constants["Q"] = 10;
            Assert.Equal(0.5 * 0.14 / (Math.Pow(10, 0.02) - 1), iec.EvaluateFormula(), 12);
            iec.Constants["Q"] = 1;
            // With Q = 1, Q ^ ALPHA - 1 is 0, and evaluation must throw rather than return a
            // value.
            Assert.ThrowsAny<Exception>(() => iec.EvaluateFormula());

            // In order: an unknown operator, an unclosed parenthesis, two decimal points, a
            // missing operator, a missing operand and a doubled operator.
            foreach (string invalid in new[] { "2 # 3", "(1 + 2", "1.2.3", "3 4", "2 *", "Q ^ ^ 2" })
                Assert.False(new Formula(invalid).Parse(), invalid);
        }

        [Fact]
        public void Interpolation_OntoOperateAndResetTemplates()
        {
            var result = Run(() =>
            {
                // Version 1.0 is the operate template and 2.0 the reset template; the operate
                // curve starts with an infinite time at Q = 1.
                Curve operate = NewCurve("1.0", 1, double.PositiveInfinity, 2, 4, 4, 2, 10, 1);
                Curve reset = NewCurve("2.0", 0.1, 2, 0.5, 1, 0.8, 0.5);
                Curve operateLine = NewCurve("1.0", 1, 10, 20, 1);
                Curve resetLine = NewCurve("2.0", 0.1, 2, 0.8, 0.5);
                var curves = new[] { operate, reset, operateLine, resetLine };
                foreach (Curve curve in curves)
                    Document.UpdateCurveShadowAndInterpolate(curve);
                // Only the shadow curves are returned, and the asserts check the interpolated
                // points there.
                return curves.Select(c => c.ShadowCurve).ToArray();
            });
            Curve op = result[0], re = result[1];
            // Two points give the line between them, not a step.
            Assert.Equal(10 - 9 / 19d * 2, At(result[2], 3), 9);
            Assert.Equal(2 - 1.5 / 0.7 * 0.2, At(result[3], 0.3), 9);

            Assert.True(op.IsInterpolated && re.IsInterpolated);
            // The operate template has 40 points from 1 to 20, past the last input Q of 10. At
            // 4.6, between (4, 2) and (10, 1), the value is 2 - 0.6/6 = 1.9. At 20 it stays at 1.
            Assert.Equal(40, op.Points.Count);
            Assert.Equal(new[] { 1d, 20 }, new[] { op.Points.First().X, op.Points.Last().X }.Select(x => Math.Round(x, 9)));
            Assert.True(double.IsPositiveInfinity(At(op, 1)));
            Assert.Equal(3, At(op, 3), 9);
            Assert.Equal(1.9, At(op, 4.6), 9);
            Assert.Equal(1, At(op, 20), 9);

            // The reset template has 20 points from 0.05 to 0.9. Below the first input at 0.1 the
            // value is held at 2. At 0.3 it is 2 - 0.2/0.4 = 1.5. At 0.9 the last segment is
            // continued: 0.5 - 0.1 * 0.5/0.3 ≈ 0.333.
            Assert.Equal(20, re.Points.Count);
            Assert.Equal(new[] { 0.05, 0.9 }, new[] { re.Points.First().X, re.Points.Last().X }.Select(x => Math.Round(x, 9)));
            Assert.Equal(2, At(re, 0.05), 9);
            Assert.Equal(1.5, At(re, 0.3), 9);
            Assert.Equal(0.5 - 0.5 / 0.3 * 0.1, At(re, 0.9), 9);
        }

        [Fact]
        public void Writers_UserCsvProductCsvDccAndCrvLayouts()
        {
            Curve curve = NewCurve("1.0", 1, 10, 2, 5, 4.5, 0.25);
            // One curve is saved under each strategy in turn, so the single header below serves
            // every format.
            Func<string, ISaveCurveStrategy, string> save = (name, strategy) =>
            {
                curve.FileDir = mDir;
                curve.FileName = name;
                curve.SaveStrategy = strategy;
                Assert.Equal(0, curve.Save());
                curve.LockRelease();
                return File.ReadAllText(Path.Combine(mDir, name));
            };
            // The name is padded with 28 spaces, and the header ends with a blank line, the 0x1a
            // byte and the point count of 3.
            string header = "APP: Courier\nTYPE: User Curve\nFORMAT: 1.0\nMODEL: \nVERSION: 1.0\nDOMAIN: 6\nSUBDOMAIN: 0\n"
                + "REFERENCE: Rule" + new string(' ', 28) + "\nDESCRIPTION: rules\n\n\x1a\n3\n";

            Assert.Equal(header + "1,10\n2,5\n4.5,0.25\n", save("user.csv", new SaveUserCSV_Strategy()));
            Assert.Equal(header + "214748\n429496\n8589934\n", save("product.csv", new SaveProductCSV_Strategy()));
            save("curve.dcc", new SaveDccFile_Strategy());
            // Only the points at Q 2 and 4.5 appear in the DCC table; the point at Q 1 is not
            // written.
            Assert.Equal(new[] { "BEGIN CURR-DEVICE", " BEGIN TABLE", "  NAME Rule" + new string(' ', 28), "    2,          5", "    4.5,        0.25", " END TABLE", "END CURR-DEVICE" },
                File.ReadAllLines(Path.Combine(mDir, "curve.dcc")));

            save("curve.crv", new SaveProductCRV_Strategy());
            byte[] crv = File.ReadAllBytes(Path.Combine(mDir, "curve.crv"));
            // The CRV repeats the text header only up to and including the 0x1a byte. After it
            // come an Int32 of 1, the template name and a blank field of 96 bytes each in UTF-16,
            // a UInt32 count and three UInt32 values. That is 4 + 96 + 96 + 4 + 12 = 212 bytes,
            // followed by a two-byte CRC over exactly those bytes.
            int data = Array.IndexOf(crv, (byte)0x1a) + 1;
            Assert.Equal(header.Substring(0, header.Length - 3), Encoding.ASCII.GetString(crv, 0, data));
            Assert.Equal(1, BitConverter.ToInt32(crv, data));
            Assert.Equal(curve.Template.Name, Encoding.Unicode.GetString(crv, data + 4, 96).TrimEnd());
            Assert.Equal(string.Empty, Encoding.Unicode.GetString(crv, data + 100, 96).Trim());
            Assert.Equal(3u, BitConverter.ToUInt32(crv, data + 196));
            Assert.Equal(new uint[] { 214748, 429497, 8589935 }, Enumerable.Range(0, 3).Select(i => BitConverter.ToUInt32(crv, data + 200 + 4 * i)));
            Assert.Equal(crv.Length - 2, data + 212);
            Assert.Equal(CRC16Support.GenerateCRC(crv.Skip(data).Take(212).ToArray()), BitConverter.ToUInt16(crv, crv.Length - 2));

            // A product time of zero is past the format's maximum: asked about, then saved.
            var messages = new List<string>();
            // Setting the third point's time to zero triggers one message box; it is answered OK
            // and the save still returns 0.
            curve.Points[2].Y = 0;
            curve.FileName = "zero.csv";
            curve.SaveStrategy = new SaveProductCSV_Strategy();
            Assert.Equal(0, Run(() => curve.Save(), Answer(DialogResult.OK, messages)));
            curve.LockRelease();
            Assert.Single(messages);

            // A folder that is gone gives the writers' error code.
            curve.FileDir = Path.Combine(mDir, "gone");
            // These strategies are called directly rather than through Run, so no dialog is
            // expected before -2 comes back.
            Assert.Equal(-2, new SaveDccFile_Strategy().SaveCurve(curve));
            Assert.Equal(-2, new SaveUserCSV_Strategy().SaveCurve(curve));
        }

        [Fact]
        public void Constants_DotDecimalReadAsSuchWhereTheCultureGroupsWithADot()
        {
            CultureInfo culture = Thread.CurrentThread.CurrentCulture;
            // de-DE uses a comma for decimals and a dot for grouping, so "0.14" must still read as
            // 0.14 and not as 14. The finally block restores the culture for later tests on this
            // thread.
            Thread.CurrentThread.CurrentCulture = new CultureInfo("de-DE");
            try
            {
                Assert.Equal(0.5, CurveConverts.ToDouble("0,5"));
                Assert.Equal(0.14, CurveConverts.ToDouble("0.14"));
            }
            finally
            {
                Thread.CurrentThread.CurrentCulture = culture;
            }
        }

        [Fact]
        public void Crv_ReadsBack_ChangedByteCaughtByItsCrc()
        {
            string path = Path.Combine(mDir, "rule.crv");
            Curve written = NewCurve("1.0", 1, 10, 20, 1);
            // Interpolation may touch the UI, so it runs on the program's thread; the shadow curve
            // is what gets written.
            Run(() => Document.UpdateCurveShadowAndInterpolate(written));
            written.ShadowCurve.FileDir = mDir;
            written.ShadowCurve.FileName = "rule.crv";
            Assert.Equal(0, new SaveProductCRV_Strategy().SaveCurve(written.ShadowCurve));

            var messages = new List<string>();
            // With playAll false, the OK answer plays only if a box opens, so an intact file reads
            // with no message.
            Func<int> read = () => Run(() => new Curve(Document) { FileDir = mDir, FileName = "rule.crv" }.Read(), false, Answer(DialogResult.OK, messages));
            Assert.Equal(0, read());
            Assert.Empty(messages);

            byte[] bytes = File.ReadAllBytes(path);
            // Flipping one bit of a data byte just before the two-byte CRC makes the stored CRC
            // disagree with the data: Read returns -3 and shows one box.
            bytes[bytes.Length - 7] ^= 0x01;
            File.WriteAllBytes(path, bytes);
            Assert.Equal(-3, read());
            Assert.Single(messages);
            // Only the resource text before its first placeholder is compared, so the values
            // formatted into the message do not matter.
            Assert.StartsWith(LanguageResources.GetString("WrongChecksumCalculated").Split('{')[0], messages[0]);
        }

        [Fact]
        public void Templates_ReadFromTheFirstExistingFolder_ErrorCodesForFailures()
        {
            var adapter = new TemplateAdapter_MultiLang();
            Assert.Equal(TemplateAdapter_MultiLang.eErrors.Ok, adapter.ReadTemplatesFromTemplateDirectory());
            // A second read on the same adapter reports that it is already initialized instead of
            // reading again.
            Assert.Equal(TemplateAdapter_MultiLang.eErrors.wrnAlreadyInitialized, adapter.ReadTemplatesFromTemplateDirectory());
            Template operate = adapter.GetTemplateByVersion("1.0");
            Assert.Same(operate, adapter.GetTemplateByName(operate.Name));
            Assert.Equal(eCurveCharacteristicType.eOperate, operate.CurveCharacteristicType);
            Assert.Equal(eCurveCharacteristicType.eReset, adapter.GetTemplateByVersion("2.0").CurveCharacteristicType);
            // The range values add up to 40, the same count the interpolation test sees.
            Assert.Equal(40, operate.CurveDefinition.Points.Ranges.Sum(r => (int)r.Value));
            Assert.Null(adapter.GetTemplateByVersion("9.9"));

            // The folder beside the common application data comes before the program's own.
            string shared = Path.Combine(Path.GetDirectoryName(Application.CommonAppDataPath), "Templates");
            string own = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Templates");
            Func<TemplateAdapter_MultiLang.eErrors> read = () => new TemplateAdapter_MultiLang().ReadTemplatesFromTemplateDirectory();
            // Once the shared folder exists, it alone is read: empty, it gives
            // errNoAnyTemplateIsDefined even though the program's folder has templates.
            Directory.CreateDirectory(shared);
            try
            {
                Assert.Equal(TemplateAdapter_MultiLang.eErrors.errNoAnyTemplateIsDefined, read());
                File.WriteAllText(Path.Combine(shared, "broken.xml"), "<Curve_Templates><Template_Names>");
                Assert.Equal(TemplateAdapter_MultiLang.eErrors.errReadingFromXmlFailed, read());
                // A valid reset template with its hlp attribute changed still parses as XML, but
                // turning it into the collection fails.
                File.WriteAllText(Path.Combine(shared, "broken.xml"), File.ReadAllText(Path.Combine(own, "UserCurve_Reset.xml")).Replace("hlp=\"reset_2.0\"", "hlp=\"none\""));
                Assert.Equal(TemplateAdapter_MultiLang.eErrors.errXmlToCollectionFailed, read());
                Directory.Delete(shared, true);
                // With both folders gone, the read reports that the directory does not exist.
                Directory.Move(own, own + ".away");
                Assert.Equal(TemplateAdapter_MultiLang.eErrors.errDirectoryNotExists, read());
            }
            finally
            {
                // The program's templates are moved back so the tests that follow can read them.
                if (Directory.Exists(shared))
                    Directory.Delete(shared, true);
                if (Directory.Exists(own + ".away"))
                    Directory.Move(own + ".away", own);
            }
        }
    }
}

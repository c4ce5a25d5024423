using System;
using System.Text;
using Studio.Tools.CCT.Data.FileOperations.Abstracts;
using Studio.Tools.CCT.Data.FileOperations.Interfaces;
using System.Windows.Forms;
using UserCurveTool.Languages;

namespace Studio.Tools.CCT.Data.FileOperations
{
    /// <summary>
    /// strategy object to save the curve as a product CSV
    /// </summary>
    public class SaveProductCSV_Strategy
        :SaveCurveCSV, ISaveCurveStrategy
    {
        /// <summary>
        /// returns the data line
        /// </summary>
        /// <param name="cp"></param>
        /// <returns></returns>
        protected override string GetDataLine(CurvePoint cp)
        {
            // Values are written as Int32.MaxValue divided by Y times 1000, with Y rounded to
            // uint. For example, Y=2 gives 2147483647/2000 = 1073741.
            uint maxInt = Int32.MaxValue;
            uint yValue;

            // Infinite Y is written as 0.
            if(cp.Y == (double)System.Single.PositiveInfinity || cp.Y == (double)System.Single.NegativeInfinity )
            {
                yValue = 0;
                return yValue.ToString();
            }

            double doubleConverted = (cp.Y * 1000);
            try
            {
                // Negative Y, or Y too large for uint, overflows. If Y*1000 rounds to 0, the
                // division by zero is reported the same way, its result being past the maximum.
                yValue = (maxInt) / Convert.ToUInt32(doubleConverted);
            }
            catch (ArithmeticException)
            {
                DialogResult errInvalidValueMessage = DialogResult.None;

                string strErrMessage = String.Format(LanguageResources.GetString("ValueIsLessThanZeroOrGreaterThanMaxValue"),
                                                doubleConverted.ToString());

                errInvalidValueMessage = MessageBox.Show(strErrMessage,
                                                         LanguageResources.GetString("Error"),
                                                         MessageBoxButtons.OKCancel,
                                                         MessageBoxIcon.Error);
                // Cancel stops the whole save; OK skips this value and writes an empty line.
                if (DialogResult.Cancel == errInvalidValueMessage)
                {
                    mOperationCancelled = true;
                }

                return String.Empty;
            }

            return yValue.ToString();
        }
    }
}

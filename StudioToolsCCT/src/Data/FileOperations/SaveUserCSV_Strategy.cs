using System;
using System.Windows.Forms;
using Studio.Tools.CCT.Data.FileOperations.Abstracts;
using Studio.Tools.CCT.Data.FileOperations.Interfaces;
using UserCurveTool.Languages;

namespace Studio.Tools.CCT.Data.FileOperations
{
    /// <summary>
    /// strategy object to save the curve as a user CSV
    /// </summary>
    public class SaveUserCSV_Strategy
        :SaveCurveCSV, ISaveCurveStrategy
    {

        /// <summary>
        /// returns the data line
        /// </summary>
        /// <param name="cp"></param>
        /// <returns></returns>
        protected override string GetDataLine(CurvePoint cp)
        {
            if (cp == null)
            {
                return String.Empty;
            }
            
            // The variable holds X despite its name; each line is X then Y, split by the culture's
            // list separator.
            double yValue = cp.X;
            return yValue.ToString() + System.Threading.Thread.CurrentThread.CurrentCulture.TextInfo.ListSeparator +
                   cp.Y.ToString();
        }
    }
}

/*
 * Writes a curve to a text file as a block of lines: an opening header that names the curve, one
 * "X, Y" line per point in sorted order, and a closing footer. SaveCurve is the only entry point.
 * It sets the protected fields, opens the writer, then runs writeHeader, the point loop built on
 * getDataLine, and writeFooter in that order, because each step writes through the shared SW field
 * and writeHeader reads CvName. Results are 0 for success, -1 for missing input and -2 when the
 * file cannot be opened or written.
 */
#region Using

using System;
using System.Collections.Generic;
using System.IO;
using System.Text.RegularExpressions;

#endregion

namespace Studio.Tools.CCT.Data.FileOperations
{
    public class SaveDccFile_Strategy : Interfaces.ISaveCurveStrategy
    {
        #region Fields

        /// <summary>
        /// Shared writer used by writeHeader, writeFooter and the point loop; SaveCurve opens it
        /// and closes it in its finally block, but the field still holds the closed instance
        /// afterwards.
        /// </summary>
        protected StreamWriter mSW;
        /// <summary>
        /// Curve name printed on the NAME header line; SaveCurve sets it before the writer is
        /// opened.
        /// </summary>
        protected string mCvName;
        protected string mStrFullPath;

        #endregion

        #region Properties

        protected StreamWriter SW
        {
            get
            {
                return mSW;
            }
            set
            {
                mSW = value;
            }
        }

        protected string CvName
        {
            get
            {
                return mCvName;
            }
            set
            {
                mCvName = value;
            }
        }

        protected string StrFullPath
        {
            get
            {
                return mStrFullPath;
            }
            set
            {
                mStrFullPath = value;
            }
        }
        #endregion

        #region constants

        /// <summary>
        /// The leading spaces indent each nesting level by one space, so the table sits inside the
        /// device block and the NAME line inside the table.
        /// </summary>
        private static string BEGIN_CURR_DEVICE = "BEGIN CURR-DEVICE";
        private static string BEGIN_TABLE = " BEGIN TABLE";
        private static string NAME = "  NAME";
        private static string END_TABLE = " END TABLE";
        private static string END_CURR_DEVICE = "END CURR-DEVICE";
        private static string CORD_SEPARATOR = ", ";

        #endregion

        #region Methods

        /// <summary>
        /// Writes the three opening lines; with CvName "abc" the third line is "  NAME abc".
        /// Returns -1 with no open writer and -2 when a write throws; SaveCurve turns any non-zero
        /// result into -2.
        /// </summary>
        protected int writeHeader()
        {
            if (SW == null)
            {
                return -1;
            }


            try
            {
                SW.WriteLine(BEGIN_CURR_DEVICE);
                SW.WriteLine(BEGIN_TABLE);

                SW.WriteLine(NAME + " " + CvName);

            }
            catch (Exception)
            {
                return -2;
            }

            return 0;
        }

        /// <summary>
        /// Closes the table and then the device block, the reverse of writeHeader's order, with the
        /// same return codes.
        /// </summary>
        protected int writeFooter()
        {
            if (SW == null)
            {
                return -1;
            }
            try
            {
                SW.WriteLine(END_TABLE);

                SW.WriteLine(END_CURR_DEVICE);
            }
            catch (Exception)
            {
                return -2;
            }

            return 0;
        }

        /// <summary>
        /// Turns a comma used as decimal mark into a dot. Mode 0 is for the X part, which already
        /// ends with the ", " separator: one comma means X had none and the text is kept; two or
        /// more means the first is X's decimal mark and only that one is replaced. Any other mode
        /// replaces the first comma, as used for Y. Null or empty input returns null.
        /// </summary>
        private string replaceCoordFormats(string inputStr, int mode)
        {
            if (string.IsNullOrEmpty(inputStr))
            {
                return null;
            }

            string oldString = ",";
            string newString = ".";
            string output;

            Regex rx = new Regex(oldString);
            if (mode == 0)
            {
                int matches = 0;
                for (Match m = rx.Match(inputStr); m.Success; m = m.NextMatch())
                {
                    matches++;
                }
                // Example: "2, " has one match and is kept; "1,5, " has two and becomes "1.5, ".
                // With no comma at all the default branch runs and Replace finds nothing to
                // change.
                switch (matches)
                {
                    case 1:
                        {
                            output = inputStr;
                        }
                        break;

                    case 2:
                    default:
                        {
                            output = rx.Replace(inputStr, newString, 1);
                        }
                        break;

                }
            }
            else
            {
                // Example for Y: "0,25" becomes "0.25"; text without a comma comes back unchanged.
                output = rx.Replace(inputStr, newString, 1);
            }

            return output;
        }

        /// <summary>
        /// Builds one data line: four spaces, X plus the separator left-aligned in a 12-character
        /// field, then Y. With a dot as decimal mark, X 1.5 and Y 0.25 give "    1.5,        0.25".
        /// A null point yields an empty string.
        /// </summary>
        private string getDataLine(CurvePoint cp)
        {
            if (cp == null)
            {
                return string.Empty;
            }
            return replaceCoordFormats(string.Format("    {0,-12}", cp.X.ToString() + CORD_SEPARATOR), 0) + replaceCoordFormats(cp.Y.ToString(), 1);
        }

        #region ISaveCurveStrategy Members

        /// <summary>
        /// Returns -1 for a null curve, an empty FilePath or a null point list, and -2 when the
        /// file cannot be created or any write fails. The file is overwritten, not appended to;
        /// when the point list is null the header is already written, so the file holds only the
        /// header.
        /// </summary>
        public int SaveCurve(Curve cv)
        {
            if (cv == null)
            {
                return -1;
            }

            this.StrFullPath = cv.FilePath;

            if (string.IsNullOrEmpty(StrFullPath))
            {
                return -1;
            }

            // Cleared first so that if opening the file throws, the finally block does not close a
            // writer left from an earlier call.
            SW = null;
            List<CurvePoint> cvList = null;
            CvName = cv.NameLowHighFormated;

            try
            {
                // Opened inside the try block, so a file that cannot be opened returns -2.
                SW = new StreamWriter(StrFullPath);
                if (writeHeader() != 0)
                {
                    return -2;
                }

                cvList = cv.Points;
                if (cvList == null)
                {
                    return -1;
                }
                
                // Sorts the curve's own list in place by CurvePoint's ordering, so the caller's
                // curve stays sorted after saving.
                cvList.Sort();

                foreach (CurvePoint cp in cvList)
                {
                    // Points whose X is exactly 1 are not written.
                    if (cp.X == 1)
                    {
                        continue;
                    }

                    string data = getDataLine(cp);
                    
                    SW.WriteLine(data);
                }

                // Throws rather than returning so the shared catch reports -2, the same code a
                // failed header gives.
                if (writeFooter() != 0)
                {
                    throw new Exception();
                }
            }
            catch (Exception)
            {
                return -2;
            }
            finally
            {
                // Runs on every exit, including the early returns inside the try, so the file is
                // closed whether or not the save succeeded.
                if (SW != null)
                {
                    SW.Close();
                }
            }

            return 0;
        }

        #endregion

        #endregion
    }
}

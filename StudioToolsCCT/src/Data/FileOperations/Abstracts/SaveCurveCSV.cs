using System;
using System.IO;
using UserCurveTool.Languages;
using System.Windows.Forms;
using Studio.Tools.CCT.Data.FileOperations.Interfaces;

namespace Studio.Tools.CCT.Data.FileOperations.Abstracts
{
    /// <summary>
    /// abstract class to save a curve as CSV
    /// it will be the base for the different curve formats
    /// </summary>
    public abstract class SaveCurveCSV
    {
        /// <summary>
        /// string to use for the header line
        /// </summary>
        public static string APP = "APP: ";
        public static string TYPE = "TYPE: ";
        public static string FORMAT = "FORMAT: ";
        public static string MODEL = "MODEL: ";
        public static string VERSION = "VERSION: ";
        public static string DOMAIN = "DOMAIN: ";
        public static string SUBDOMAIN = "SUBDOMAIN: ";
        public static string NEW_LINE = "\n";
        public static string NAME = "NAME: ";
        public static string BLANC_RECORD = String.Empty;
        public static string DESCRIPTION = "DESCRIPTION: ";
        public static string REFERENCE = "REFERENCE: ";
        /// <summary>
        /// The header ends with a blank record and then this character, and the point count comes
        /// after it.
        /// </summary>
        public static string CONTROL_Z = ((char)0x1A).ToString();
        


        #region attributes
        /// <summary>
        /// curve to save
        /// </summary>
        protected Curve mCv;
        /// <summary>
        /// stream in which the curve will be saved
        /// </summary>
        protected StreamWriter mSw;

        /// <summary>
        /// flag to track operation cancellation
        /// </summary>
        protected bool mOperationCancelled;

        #endregion

        #region properties
        /// <summary>
        /// gets or sets the curve
        /// </summary>
        protected Curve Cv
        {
            get
            {
                return mCv;
            }
            set
            {
                mCv = value;
            }
        }

        /// <summary>
        /// gets or sets the stream
        /// </summary>
        protected StreamWriter Sw
        {
            get
            {
                return mSw;
            }
            set
            {
                mSw = value;
            }
        }
        #endregion
        public SaveCurveCSV()
        {
            mOperationCancelled = false;
        }

        /// <summary>
        /// opens the stream
        /// </summary>
        /// <returns></returns>
        protected int OpenStream()
        {
            if (Cv == null)
            {
                return -1;
            }

            string filePath = Cv.FilePath;

            if (String.IsNullOrEmpty(filePath))
            {
                return -2;
            }

            // The existing file is overwritten; a file that cannot be opened gives -3. The null
            // check below can never succeed, since the constructor either returns an instance or
            // throws.
            try
            {
                Sw = new StreamWriter(filePath);
            }
            catch (Exception)
            {
                return -3;
            }
            Sw.NewLine = NEW_LINE;
            if (Sw == null)
            {
                return -3;
            }

            return 0;
        }

        /// <summary>
        /// closes a stream
        /// </summary>
        protected void CloseStream()
        {
            if (Sw == null)
            {
                return;
            }
            Sw.Close();
        }

        /// <summary>
        /// writes the header
        /// </summary>
        /// <returns></returns>
        protected virtual int WriteHeader()
        {
            if (Sw == null || Cv == null)
            {
                return -1;
            }

            try
            {
                Sw.WriteLine(APP + Cv.App);
                Sw.WriteLine(TYPE + Cv.Type);
                Sw.WriteLine(FORMAT + Cv.Format);
                Sw.WriteLine(MODEL + Cv.Model);
                String curveVersion = GetCurveVersion();
                Sw.WriteLine(VERSION + curveVersion);
                Sw.WriteLine(DOMAIN + Cv.Domain);
                Sw.WriteLine(SUBDOMAIN + Cv.SubDomain.ToString());
                Sw.WriteLine(REFERENCE + Cv.NameLowHighFormated);
                Sw.WriteLine(DESCRIPTION + Cv.Description);
                Sw.WriteLine(BLANC_RECORD);
                Sw.WriteLine(CONTROL_Z);

                // The count is written before the body, so a cancelled body leaves fewer lines
                // than this count states.
                Sw.WriteLine(Cv.Points.Count.ToString());
            }
            catch (Exception)
            {
                return -2;
            }

            return 0;
        }

        /// <summary>
        /// Returns the Current used version of the curve
        /// </summary>
        /// <returns></returns>
        protected virtual string GetCurveVersion()
        {
            if ((Cv == null) || (Sw == null) || (Cv.Template == null))
            {
                return String.Empty;
            }
            // Falls back to an empty version when there is no template.
            return Cv.Template.Id;
        }
        
        /// <summary>
        /// writes the body
        /// </summary>
        /// <returns></returns>
        protected virtual int WriteBody()
        {
            if (Sw == null || Cv == null)
            {
                return -1;
            }

            string dataLine = String.Empty;
            foreach (CurvePoint cp in Cv.Points)
            {
                dataLine = GetDataLine(cp);
                // GetDataLine may set the cancel flag, so it is checked before each line is
                // written.
                if (mOperationCancelled)
                {
                    return -1;
                }
                Sw.WriteLine(dataLine);
            }
            return 0;
        }

        /// <summary>
        /// returns the data line
        /// </summary>
        /// <param name="cp"></param>
        /// <returns></returns>
        protected abstract string GetDataLine(CurvePoint cp);

        /// <summary>
        /// writes the footer
        /// </summary>
        /// <returns></returns>
        protected virtual int WriteFooter()
        {
            return 0;
        }

        /// <summary>
        /// saves the curve
        /// </summary>
        /// <param name="cv"></param>
        /// <returns></returns>
        public int SaveCurve(Curve cv)
        {
            if (cv == null)
            {
                return -1;
            }

            Cv = cv;

            // The lock is released before writing and recreated afterwards, whether the save
            // succeeded or not.
            Cv.LockRelease();

            if (OpenStream() != 0)
            {
                Cv.LockCreate();
                return -2;
            }

            int ret;
            try
            {
                if (WriteHeader() != 0)
                {
                    ret = -3;
                    return ret;
                }

                if (WriteBody() != 0)
                {
                    ret = -4;
                    return ret;
                }

                if (WriteFooter() != 0)
                {
                    ret = -5;
                    return ret;
                }
            }
            catch (Exception)
            {
                return -10;
            }
            finally
            {
                CloseStream();
                Cv.LockCreate();
                // The flag is reset so the next save starts uncancelled.
                mOperationCancelled = false;
            }

            return 0;
        }
    }
}

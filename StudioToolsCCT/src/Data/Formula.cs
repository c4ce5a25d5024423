using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using System.Windows.Forms;
using System.IO;
using System.Xml.Schema;
using System.Xml;
using System.Data;
using Studio.Tools.CCT.Data.Interface;
using UserCurveTool.Languages;

namespace Studio.Tools.CCT.Data
{
    internal static class FormulaConstants
    {
        public static String sXmlSchemasFolder = "Schemas";
        public static String sXmlSchemaFile = "formula.xsd";
    }

    /// <summary>
    /// A named expression with constants, validated by Parse and stored as schema-checked XML.
    /// </summary>
    public class Formula
        : Eval.Evaluator, IStoredInFileElement, IModifiedElement
    {

        #region XML tag names
        private const string mTableDataName = "Data";
        private const string mTableDataColumnNameName = "Name";
        private const string mTableDataColumnExpressionName = "Expression";
        private const string mTableDataColumnCharacteristicName = "Characteristic";

        private const string mTableConstantName = "Constant";
        private const string mTableConstantColumnNameName = "Name";
        private const string mTableConstantColumnValueName = "Value";
        #endregion

        /// <summary>
        /// the name of the formula
        /// </summary>
        private string mName;

        /// <summary>
        /// the string describing the formula
        /// </summary>
        private string mExpression = String.Empty;

        /// <summary>
        /// the type of characteristic
        /// </summary>
        private eCurveCharacteristicType mCharacteristic;

        /// <summary>
        /// tells if the formula is valid
        /// </summary>
        private bool mIsValid;

        private string mFileName = String.Empty;
        private string mFileDirectory = String.Empty;

        /// <summary>
        /// the execute limit of the related formula, for the x axis
        /// </summary>
        private double mDMTx;
        /// <summary>
        /// the execute limit of the related formula, for the y axis
        /// </summary>
        private double mDMTy;

        /// <summary>
        /// tells if the test has been filled
        /// </summary>
        private bool mDMTstate;

        /// <summary>
        /// tells if the curve has been modified since last save
        /// </summary>
        private bool mModified;

        /// <summary>
        /// Relative to the executable's folder.
        /// </summary>
        private string mSchemaFile = @"Schemas\formula.xsd";

        public Formula()
            : this(String.Empty)
        {
        }

        public Formula(string expr)
        {
            mIsValid = false;

            FileName = String.Empty;
            FileDirectory = String.Empty;
            Expression = expr;
            DMTx = 0;
            DMTy = 0;
            DMTstate = false;
            CurveCharacteristicType = eCurveCharacteristicType.eUnknown;

            Modified = false;
        }

        /// <summary>
        /// Only Expression sets this to true; loading and saving never reset it.
        /// </summary>
        public bool Modified
        {
            get
            {
                return mModified;
            }
            set
            {
                if(mModified != value)
                {
                    mModified = value;
                }
            }
        }

        public string FileName
        {
            get
            {
                return mFileName;
            }
            set
            {
                if (String.IsNullOrEmpty(value))
                {
                    mFileName = String.Empty;
                    return;
                }
                mFileName = value;
            }
        }

        public string FileDirectory
        {
            get
            {
                return mFileDirectory;
            }
            set
            {
                if (String.IsNullOrEmpty(value))
                {
                    mFileDirectory = String.Empty;
                    return;
                }
                mFileDirectory = value;
            }
        }

        public string FileFullPath
        {
            get
            {
                string result = String.Empty;
                try
                {
                    result = Path.Combine(FileDirectory, FileName);
                }
                catch (Exception)
                {
                    result = String.Empty;
                }

                return result;
            }
        }

        public static string mNewFormulaName
        {
            get
            {
                return UserCurveTool.Languages.LanguageResources.GetString("NewFormula");
            }
        }

        /// <summary>
        /// gets or sets the name of the formula
        /// </summary>
        public string Name
        {
            get
            {
                return mName;
            }
            set
            {
                mName = value;
            }
        }

        public static string mDefaultExpression = "TMS * (K / (Q^ALPHA) - 1) + C";

        /// <summary>
        /// gets or sets the expression
        /// </summary>
        public string Expression
        {
            get
            {
                return mExpression;
            }
            // A null value makes CompareTo throw, and the expression is then set to empty.
            set
            {
                try
                {
                    if (mExpression.CompareTo(value) != 0)
                    {
                        mExpression = value;
                        Modified = true;
                    }
                }
                catch(Exception)
                {
                    mExpression = String.Empty;
                }
            }
        }

        /// <summary>
        /// gets or sets the type of characteristic
        /// </summary>
        public eCurveCharacteristicType CurveCharacteristicType
        {
            get
            {
                return mCharacteristic;
            }
            set
            {
                mCharacteristic = value;
            }
        }

        /// <summary>
        /// gets or sets the dictionnary of constants
        /// </summary>
        public Dictionary<string, double> Constants
        {
            get
            {
                return mConstants;
            }
            set
            {
                mConstants = value;
            }

        }

        /// <summary>
        /// tells if the formula is valid or not
        /// </summary>
        public bool isValid
        {
            get
            {
                return mIsValid;
            }
        }

        public double DMTx
        {
            get
            {
                return mDMTx;
            }
            set
            {
                mDMTx = value;
            }
        }

        public double DMTy
        {
            get
            {
                return mDMTy;
            }
            set
            {
                mDMTy = value;
            }
        }

        public bool DMTstate
        {
            get
            {
                return mDMTstate;
            }
            set
            {
                mDMTstate = value;
            }
        }

        /// <summary>
        /// Lists up the constants in the expression
        /// </summary>
        /// <returns>True if there are any constant</returns>
        public bool Parse()
        {
            // An empty expression is not valid.
            if (String.IsNullOrEmpty(mExpression) == false)
            {
                mIsValid = GetConstants(mExpression);
            }
            else
            {
                mIsValid = false;
            }
            return mIsValid;
        }

        /// <summary>
        /// evaluates the formula with the current constants
        /// </summary>
        /// <returns></returns>
        public double EvaluateFormula()
        {
            // An invalid formula evaluates to 0 without calling Evaluate.
            if (mIsValid)
            {
                double result;
                try
                {
                    result = Evaluate();
                }
                catch (Exception)
                {
                    // Evaluation errors are rethrown as a generic exception; GenerateCurve relies
                    // on catching it.
                    throw new Exception("Invalid Formula");
                }
                return result;
            }
            return 0;
        }

        

        #region open and save method
        /// <summary>
        /// Open the contents of a Curve Formula from a file.
        /// Based on reference to a neutral schema uppon which the file is based.
        /// </summary>
        /// <returns></returns>
        public int Open()
        {
            //--- retrieve the current file fullpath wherever it was assigned, else return an error code
            string szRes = this.FileFullPath;
            if (String.IsNullOrEmpty(szRes))
            {
                return -1;
            }

            XmlDataDocument mXmldoc = null;

            try
            {
                string strSchemaPath = System.IO.Path.Combine(System.IO.Path.GetDirectoryName(Application.ExecutablePath), mSchemaFile);
                if (CheckIfSchemaExist(strSchemaPath) == false)
                {
                    return -1;
                }

                mXmldoc = new XmlDataDocument();
                mXmldoc.DataSet.ReadXmlSchema(strSchemaPath);
                mXmldoc.DataSet.ReadXml(FileFullPath);

                DataTable mXmlTable = mXmldoc.DataSet.Tables[mTableDataName];

                // Only the first Data row is read; an empty table throws and is reported through
                // the message box.
                DataRow mDr = mXmlTable.Rows[0];
                Name = Convert.ToString(mDr[mTableDataColumnNameName]);
                Expression = Convert.ToString(mDr[mTableDataColumnExpressionName]);

                CurveCharacteristicType = (eCurveCharacteristicType)Convert.ToInt32(mDr[mTableDataColumnCharacteristicName]);
                // Parse runs before the stored constants are loaded, so values from the file
                // overwrite the ones it collected.
                Parse();

                mXmlTable = mXmldoc.DataSet.Tables[mTableConstantName];
                foreach (DataRow mDr2 in mXmlTable.Rows)
                {
                    // Stored values may use a dot or the local separator, so CurveConverts tries
                    // both.
                    mConstants[Convert.ToString(mDr2[mTableConstantColumnNameName])] =
                        CurveConverts.ToDouble(mDr2[mTableConstantColumnValueName]);
                }
                
                
            }
            catch (Exception e)
            {
                MessageBox.Show(e.Message);
                return -1;
            }
            finally
            {
                if (mXmldoc != null)
                {
                    if (mXmldoc.DataSet != null)
                    {
                        mXmldoc.DataSet.Dispose();
                        mXmldoc = null;
                    }
                }
            }

            return 0;
        }

        private bool CheckIfSchemaExist(string strSchemaPath)
        {
            bool ret = true;
            try
            {
                if (File.Exists(strSchemaPath) == false)
                {
                    string errMessage = string.Format(LanguageResources.GetString("SchemaFileDoesNotExist"), strSchemaPath);
                    MessageBox.Show(errMessage);
                    ret = false;
                }
            }
            catch (Exception)
            {
                string errMessage = String.Format("{0}: [{1} '{2}'].", LanguageResources.GetString("InternalError"),
                                                                    LanguageResources.GetString("CheckingASchemaExisting"),
                                                                    strSchemaPath);
                MessageBox.Show(errMessage,
                                LanguageResources.GetString("Error"),
                                MessageBoxButtons.OK,
                                MessageBoxIcon.Error);
                ret = false;
            }

            return ret;
        }

        /// <summary>
        /// Save the contents of a Curve Formula as an xml file.
        /// The xml file is the mean of a formula to be viewed and edited outside this application.
        /// Based on reference to a neutral schema uppon which the file is based.
        /// </summary>
        /// <returns></returns>
        public int Save()
        {
            // retrieve the current file fullpath wherever it was assigned, else return an error code
            string szRes = FileFullPath;
            if (String.IsNullOrEmpty(szRes))
            {
                return -1;
            }

            // initialize from a schema file generic for all curve formulae
            string strSchemaPath = System.IO.Path.Combine(System.IO.Path.GetDirectoryName(Application.ExecutablePath), mSchemaFile);
            if (CheckIfSchemaExist(strSchemaPath) == false)
            {
                return -1;
            }

            XmlDataDocument mXmldoc = new XmlDataDocument();
            mXmldoc.DataSet.ReadXmlSchema(strSchemaPath);

            // Saving always writes a dot decimal separator, whatever the user's culture.
            System.Globalization.CultureInfo cultureInfo =
                        new System.Globalization.CultureInfo("en-GB", false);
            cultureInfo.NumberFormat.NumberDecimalSeparator = ".";
            mXmldoc.DataSet.Locale = cultureInfo;

            



            DataTable mXmlTable = mXmldoc.DataSet.Tables[mTableDataName];
            DataRow mDataRow = mXmlTable.NewRow();

            mDataRow[mTableDataColumnNameName] = Name;
            mDataRow[mTableDataColumnExpressionName] = Expression;
            mDataRow[mTableDataColumnCharacteristicName] = (Int32)CurveCharacteristicType;
            mXmlTable.Rows.Add(mDataRow);

            mXmlTable = mXmldoc.DataSet.Tables[mTableConstantName];
            // Every constant becomes one Constant row.
            foreach (KeyValuePair<string, double> kvp in mConstants)
            {
                mDataRow = mXmlTable.NewRow();

                mDataRow[mTableConstantColumnNameName] = kvp.Key;
                mDataRow[mTableConstantColumnValueName] = kvp.Value;
                mXmlTable.Rows.Add(mDataRow);
            }

            // save in target file
            mXmldoc.DataSet.WriteXml(szRes);

            return 0;
        }
        #endregion
    }
}

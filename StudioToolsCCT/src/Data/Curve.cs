/*
 * Holds one curve: header values, a name split into two 16-character halves, an optional template
 * that fixes the X grid, and a list of points, and it can read all of these from .csv or .crv
 * files. Read switches the thread to invariant culture and picks ReadFromCRV or ReadFromCSV by
 * file extension. Both readers parse the same labelled text header through ReadHeaderFromStream,
 * then look up the template by the version found there. Save hands the curve to an
 * ISaveCurveStrategy under the same culture switch, and Interpolate resamples the points onto the
 * template's ranges. A curve whose ShadowParent is set acts as a view of that parent, and many of
 * its getters return the parent's values.
 */
#region using directives

using System;
using System.Collections.Generic;
using System.Diagnostics.CodeAnalysis;
using System.IO;
using System.Threading;
using System.Text;
using System.Drawing;
using System.Windows.Forms;

using System.Globalization;
using System.Xml.Serialization;

using ZedGraph;

using Studio.Tools.CCT.Data.Interface;
using Studio.Tools.CCT.Data.Templates;
using Studio.Tools.CCT.Data.FileOperations.Abstracts;
using Studio.Tools.CCT.Data.FileOperations.Interfaces;

using UserCurveTool.Languages;

#endregion

namespace Studio.Tools.CCT.Data
{
    /// <summary>
    /// Represent a curve definition. Allowing to read and save it in a csv format.
    /// </summary>
    public class Curve : IStoredInFileElement, IModifiedElement
    {
        #region internal constants

        /// <summary>
        /// Language version.
        /// </summary>
        public static int LanguageVersion { get { return 1; } }

        #endregion

        #region fields

        private Color mColor;
        private string mDescription;
        private List<CurvePoint> mPoints;
        private Template mTemplate;
        private bool mShowPoints;
        private bool mShowView;
        /// <summary>
        /// A non-null mShadowParent switches many getters (name, template, header values,
        /// description, Modified) to the parent's values. While it is set, this object's own fields
        /// for those values are ignored even though their setters still write them.
        /// </summary>
        private Curve mShadowCurve;
        private Curve mShadowParent;
        private SymbolType mPointSymbol;
        private bool mInterpolated;
        private CurveCreationMethod mCreationMethod;
        private CurveSourceType mSourceType;
        private int mSubdomain;
        private ISaveCurveStrategy mSaveStrategy;

        /// <summary>
        /// Culture saved by CultureInfo_SetupTo and put back by CultureInfo_Restore. It holds a
        /// single value, so each switch must be restored before the next one starts.
        /// </summary>
        private CultureInfo mArchivedCultureInfo = null;


        #endregion

        #region properties

        /// <summary>
        /// Taken from the template, or eUnknown when there is none; a shadow curve asks its parent.
        /// The value decides the X grid direction in ReadFromCRV and which routine Interpolate
        /// runs.
        /// </summary>
        public eCurveCharacteristicType CharacteristicType
        {
            get
            {
                eCurveCharacteristicType retVal = eCurveCharacteristicType.eUnknown;

                if (ShadowParent == null)
                {
                    if (Template != null)
                        retVal = Template.CurveCharacteristicType;
                }
                else
                {
                    retVal = ShadowParent.CharacteristicType;
                }
                return retVal;
            }
        }

        /// <summary>
        /// The setter always writes this object's field, but on a shadow curve the getter keeps
        /// returning the parent's model; App, Format, Domain, SubDomain, Description and
        /// CreationMethod behave the same way.
        /// </summary>
        public string Model
        {
            get
            {
                if (ShadowParent == null)
                {
                    return mModel;
                }
                else
                {
                    return ShadowParent.Model;
                }
            }

            set
            {
                mModel = value;
            }
        }

        /// <summary>
        /// Not delegated to a shadow parent. ReadHeaderFromStream also feeds the value it reads
        /// here into NameLowHighFormated, so the file's reference line supplies the curve name.
        /// </summary>
        public string Reference
        {
            get
            {
                return mReference;
            }

            set
            {
                mReference = value;
            }
        }

        public CurveCreationMethod CreationMethod
        {
            get
            {
                if (ShadowParent == null)
                    return mCreationMethod;
                else
                    return ShadowParent.CreationMethod;
            }

            set
            {
                mCreationMethod = value;
            }
        }

        public CurveSourceType SourceType
        {
            get
            {
                return mSourceType;
            }
        }

        /// <summary>
        /// Returns FormulaName. 
        /// FormulaName allways 48 byte length, if necessary string is appended using white spaces.
        /// </summary>
        public string FormulaName
        {
            // Example: a 10-character stored name comes back followed by 38 spaces. A shadow curve
            // pads its parent's value, which is already 48 characters long.
            get
            {
                string retVal = string.Empty;
                if (ShadowParent == null)
                {
                    retVal = CutStringToLength(mFormulaName, TEMPLATE_NAME_LENGTH);
                }
                else
                {
                    retVal = ShadowParent.FormulaName;
                }

                return retVal.PadRight(TEMPLATE_NAME_LENGTH, PADING_CHAR);
            }
            // Cuts to 48 characters and trims. Assigning a padded value taken from the getter
            // therefore stores the bare name again, and null or empty input stores an empty
            // string.
            set
            {
                mFormulaName = CutStringToLength(value, TEMPLATE_NAME_LENGTH).Trim();
            }
        }
        /// <summary>
        /// Returns TemplateName. 
        /// TemplateName allways 48 byte length, if necessary string is appended using white spaces.
        /// </summary>
        public string TemplateNameFormated
        {
            // Without a template the result is 48 spaces. ReadFromCRV uses only the length of this
            // value, to skip 96 bytes of UTF-16 template name.
            get
            {
                string retVal = string.Empty;

                if (Template != null)
                {
                    retVal = Template.Name;
                    retVal = CutStringToLength(retVal, TEMPLATE_NAME_LENGTH);
                }
                return retVal.PadRight(TEMPLATE_NAME_LENGTH, PADING_CHAR);
            }
        }


        /// <summary>
        /// Returns substring with requested length bordered. 
        /// If requested lentgth is greater than string length, returns whole string.
        /// If requested length is invalid e.g. negative, returns empty string.
        /// Method returns allways value, never throws.
        /// </summary>
        /// <param name="p">Input string</param>
        /// <param name="maxLength">Maximum length of returned string.</param>
        /// <returns>Substring of input string.</returns>
        private static string CutStringToLength(string p, int maxLength)
        {
            // Example: a limit of 16 and a 20-character input give the first 16 characters, and a
            // 10-character input comes back whole. Null or empty input, or a negative limit, gives
            // an empty string.
            if (string.IsNullOrEmpty(p) || maxLength < 0)
                return string.Empty;

            
            string retVal = string.Empty;
            try
            {
                if (p.Length > maxLength)
                    retVal = p.Substring(0, maxLength);
                else
                    retVal = p;
            }
            catch (ArgumentOutOfRangeException)
            {
                retVal = p;
            }

            return retVal;
        }

        /// <summary>
        /// A non-shadow curve yields the low part, plus a space and the high part when the high
        /// part is non-empty, which happens only for extracted curves. A shadow curve yields the
        /// parent's name followed by the localized ProductView text in square brackets.
        /// </summary>
        public string Name
        {
            get
            {
                string retVal = string.Empty;
                if (ShadowParent == null)
                {
                    retVal = NameLow;
                    if (string.IsNullOrEmpty(NameHigh) == false)
                        retVal += " " + NameHigh;
                }
                else
                {
                    retVal = string.Format("{0} [{1}]", ShadowParent.Name, LanguageResources.GetString("ProductView"));
                }

                return retVal;
            }
        }

        public string NameLow
        {
            get
            {
                string retVal = string.Empty;
                if (ShadowParent == null)
                {
                    retVal = CutStringToLength(mName, CURVE_NAME_LOW_LENGTH);
                }
                else
                    retVal = ShadowParent.NameLow;

                return retVal;
            }
            // Trims but does not cut. The getter cuts to 16 characters on every read, so a longer
            // name stays whole in mName. A null value throws at Trim.
            set
            {
                mName = value.Trim();
            }
        }

        /// <summary>
        /// Empty unless the creation method is ByExtraction; then it is the localized Extracted
        /// text cut to 16 characters. The NameLowHighFormated setter compares against the same
        /// resource to restore ByExtraction from a file.
        /// </summary>
        private string NameHigh
        {
            get
            {
                string retVal = string.Empty;
                if (ShadowParent == null)
                {
                    if (CreationMethod == CurveCreationMethod.ByExtraction)
                        retVal = LanguageResources.GetString("Extracted");
                }
                else
                    retVal = ShadowParent.NameHigh;

                return CutStringToLength(retVal, CURVE_NAME_LOW_LENGTH);
            }
        }

        /// <summary>
        /// Gets Curve Name which contains of two part of the greater part.
        /// </summary>
        public string NameLowHighFormated
        {
            get
            {
                // Setup LowName with ' ' characters to 16 bytes.
                string lowName = NameLow.PadRight(CURVE_NAME_LOW_LENGTH, PADING_CHAR);
                // The result is always 32 characters: both halves are cut to 16 by their getters
                // and padded to 16 here. Example: the low name Curve1 on a curve that is not
                // extracted gives Curve1 followed by 26 spaces.
                string highName = NameHigh.PadRight(CURVE_NAME_LOW_LENGTH, PADING_CHAR);

                return lowName + highName;
            }

            set
            {
                // The value is trimmed first, so the padding of a 32-character formatted name is
                // removed before its length is tested. A null value throws here.
                value = value.Trim();

                // A value longer than 16 characters is split. The first 16 become the low name,
                // and the trimmed rest must equal the localized Extracted text exactly to set
                // ByExtraction; any other rest is dropped and leaves the creation method
                // unchanged.
                if (value.Length > CURVE_NAME_LOW_LENGTH)
                {
                    NameLow = value.Substring(0, CURVE_NAME_LOW_LENGTH);

                    string highCutMethod = LanguageResources.GetString("Extracted").Trim();
                    string highPartOfName = value.Substring(CURVE_NAME_LOW_LENGTH).Trim();
                    if (highCutMethod.CompareTo(highPartOfName) == 0) // Can be only "Extracted" string on this part of name.
                    {
                        CreationMethod = CurveCreationMethod.ByExtraction;
                    }
                }
                else
                {
                    // A value of up to 16 characters becomes the whole name directly, bypassing
                    // the NameLow setter.
                    mName = value;
                }
            }
        }

        /// <summary>
        /// Returns Curve Name which contains of two part of the greater part.
        /// Use only for SendCurve strategy
        /// </summary>
        public string NameLowFormatedAsLowHigh
        {
            get
            {
                // Setup LowName with ' ' characters to 16 bytes.
                string lowName = NameLow.PadRight(CURVE_NAME_LOW_LENGTH, PADING_CHAR);
                // The high half is always 16 spaces, so the extracted marker never appears in this
                // form, even for extracted curves.
                string highName = string.Empty.PadRight(CURVE_NAME_LOW_LENGTH, PADING_CHAR);

                return lowName + highName;
            }
        }
        #endregion

        #region constants

        /// <summary>
        /// IsValidPointsCount checks only MinCurvePoints; MaxCurvePoints is not enforced in this
        /// class.
        /// </summary>
        public const int MinCurvePoints = 1;
        public const int MaxCurvePoints = 256;
        /// <summary>
        /// Lengths are in characters. ReadFromCRV reads two bytes per character, so each
        /// 48-character name field takes 96 bytes in a .crv file.
        /// </summary>
        public const int TEMPLATE_NAME_LENGTH = 48;
        public const int FORMULA_NAME_LENGTH = 48;
        const char PADING_CHAR = ' ';
        public const int CURVE_NAME_LOW_LENGTH = 16;
        public const int CURVE_NAME_HIGH_LENGTH = 16;
        /// <summary>
        /// 16 + 16 = 32, the length of NameLowHighFormated and NameLowFormatedAsLowHigh.
        /// </summary>
        public const int CURVE_NAME_LENGTH = CURVE_NAME_LOW_LENGTH + CURVE_NAME_HIGH_LENGTH;

        /// <summary>
        /// Supported methods of curve creation.
        /// </summary>
        public enum CurveCreationMethod
        {
            /// <summary>
            /// Curve generated from a formula.
            /// </summary>
            ByFormula,
            /// <summary>
            /// Source of curve is create by user (and added manually).
            /// </summary>
            ByHand,
            /// <summary>
            /// Source of curve is create by extraction from existing, defined one.
            /// </summary>
            ByExtraction,
            /// <summary>
            /// Source of curve is load from file.
            /// </summary>
            ByLoad,
            /// <summary>
            /// Curve received from D400.
            /// </summary>
            BySend
        }

        /// <summary>
        /// ReadFromCRV and ReadFromCSV set this only after a successful read. Otherwise mSourceType
        /// keeps its default, the first member, Unknown.
        /// </summary>
        public enum CurveSourceType
        {
            /// <summary>
            ///Unknown source.
            /// </summary>
            Unknown,
            CsvFile,
            CrvFile,
        }

        /// <summary>
        /// Read compares extensions case-sensitively against .crv and .csv only; any other
        /// extension, .dcc included, is rejected there.
        /// </summary>
        public const string FILE_EXTENTION_CRV = ".crv";
        public const string FILE_EXTENTION_CSV = ".csv";
        public const string FILE_EXTENTION_DCC = ".dcc";
        #endregion

        #region Curve

        /// <summary>
        /// Supplies TemplateAdapter for template lookups. Only the two document constructors set
        /// it; the copy constructor leaves it null.
        /// </summary>
        private CurveDocument mDocument;
        /// <summary>
        /// Read stream opened with FileShare.None. It is held from LockCreate until LockRelease, or
        /// until the next LockCreate replaces it.
        /// </summary>
        private FileStream mLockAsFile = null;
        private bool mModified = false;

        
        /// <summary>
        /// Header values read from or written to a file. Init_MiCOM overwrites several of these
        /// initial values right after construction.
        /// </summary>
        private string mApp = string.Empty;
        private string mBinaryType = string.Empty;
        private string mUserType = string.Empty;
        private string mFormat = string.Empty;
        private string mModel = string.Empty;
        private string mVersion = string.Empty;
        private string mDomain = string.Empty;
        private string mReference = string.Empty;
        private string mFormulaName = string.Empty;
        private string mName;
        private string mFileName = string.Empty;
        private string mFileDir = string.Empty;



        /// <summary>
        /// New empty curve is created for given document.
        /// </summary>
        /// <param name="document">Document the curve belongs to.</param>
        public Curve(CurveDocument document) : this(null, document){ ;}

        public Curve(Template tmp, CurveDocument document)
        {
            mDocument = document;
            // Init resets the state and sets the template, and Init_MiCOM then fills the header
            // defaults. The assertion below runs only in debug builds, so a release build accepts
            // a null document until a template lookup dereferences it.
            Init(tmp);
            Init_MiCOM();

             System.Diagnostics.Debug.Assert(Document != null, "Curve Document is not a valid!");
        }

        /// <summary>
        /// Clone of Curve constructor.
        /// </summary>
        /// <param name="cv">Curve to clone from</param>
        public Curve(Curve cv)
        {
            // The header and display settings are copied, but the point list starts empty. The
            // document, shadow links, creation method, reference, save strategy and lock are not
            // taken over. Init is not called here, so fields such as mBinaryType stay null.
            this.Template = cv.Template;
            mPoints = new List<CurvePoint>();
            FileName = cv.FileName;
            FileDir = cv.FileDir;
            mColor = cv.Color;
            NameLow = cv.NameLow;
            mDescription = cv.Description;
            mShowPoints = cv.ShowPoints;
            FormulaName = cv.FormulaName;
            mPointSymbol = cv.PointSymbol;
            mApp = cv.App;
            mUserType = cv.Type;
            mFormat = cv.Format;
            this.Model = cv.Model;
            mVersion = cv.Version;
            mDomain = cv.Domain;
            mSubdomain = cv.SubDomain;
        }

        #endregion

        #region Init

        /// <summary>
        /// mFileName and mFileDir are set to null directly, bypassing the setters that turn empty
        /// input into string.Empty, so FileName returns null until it is assigned. FormulaName goes
        /// through its setter and ends up as an empty stored name.
        /// </summary>
        private void Init(Template templ)
        {
            this.Template = templ;
            mPoints = new List<CurvePoint>();
            mFileName = null;
            mFileDir = null;
            mColor = Color.Red;
            mName = null;
            mDescription = null;
            mShowPoints = false;
            mShadowCurve = null;
            mShadowParent = null;
            mPointSymbol = ZedGraph.SymbolType.Default;
            mInterpolated = false;
            mSaveStrategy = null;

            FormulaName = string.Empty; // Default value for initialized curve.
        }

        /// <summary>
        /// Header defaults for a new curve. mUserType is exposed by Type, which has no setter, and
        /// mBinaryType only by TypeForSend.
        /// </summary>
        private void Init_MiCOM()
        {
            mApp = "Courier";
            mBinaryType = "Binary";

            mUserType = "User Curve";
            mFormat = "1.0";

            Model = string.Empty;
            mVersion = string.Empty;
            mDomain = "6";
            mSubdomain = 0;
        }

        #endregion

        #region Document
        /// <summary>
        /// Gets Document associated with this Curve.
        /// </summary>
        protected CurveDocument Document
        {
            get { return mDocument; }
        }

        #endregion

        #region Graphical Properties
        /// <summary>
        /// The color of the Curve
        /// </summary>
        public Color Color
        {
            get { return mColor; }
            set { mColor = value; }
        }

        /// <summary>
        /// The point/symbol type for the Curve.
        /// </summary>
        public SymbolType PointSymbol
        {
            get { return mPointSymbol; }
            set { mPointSymbol = value; }
        }
        #endregion

        #region Template (TemplateObject, Name, Version)

        public Template Template
        {
            get
            {
                if (ShadowParent == null)
                    return mTemplate;
                else
                    return ShadowParent.Template;
            }
            set
            {
                mTemplate = value;
            }
        }

        private string TemplateVersion
        {
            get 
            {
                if (this.Template != null)
                    return this.Template.Id;

                return string.Empty;
            }
        }
        #endregion

        #region Description
        /// <summary>
        /// Gets / Sets Description related to this Reclose-Curve.
        /// </summary>
        public string Description
        {
            get
            {
                if (ShadowParent != null)
                    return ShadowParent.Description;
                else
                    return mDescription;
            }
            set
            {
                mDescription = value;
            }
        }
        #endregion

        #region File Related : FileName, FileDir, Path

        /// <summary>
        /// File name where this Curve is stored
        /// </summary>
        public string FileName
        {
            get
            {
                return mFileName;
            }
            set
            {
                if (string.IsNullOrEmpty(value))
                {
                    mFileName = string.Empty;
                    return;
                }

                mFileName = value;
            }
        }

        /// <summary>
        /// File directory where this Curve is stored
        /// </summary>
        public string FileDir
        {
            get
            {
                return mFileDir;
            }
            set
            {
                if (string.IsNullOrEmpty(value))
                {
                    mFileDir = string.Empty;
                    return;
                }
                mFileDir = value;
            }
        }

        /// <summary>
        /// Gets File path where this Curve is stored
        /// </summary>
        public string FilePath
        {
            // Without a directory the bare file name is returned, which is null on a fresh curve.
            // Path.Combine can throw on invalid path characters; that case yields an empty string,
            // and LockCreate treats an empty path as nothing to open.
            get
            {
                string retVal = string.Empty;
                if (string.IsNullOrEmpty(FileDir))
                {
                    retVal = FileName;
                }
                else
                {
                    try
                    {
                        retVal = Path.Combine(FileDir, FileName);
                    }
                    catch (Exception)
                    {
                        retVal = string.Empty;
                    }
                }
                return retVal;
            }
        }

        /// <summary>
        /// Gets or sets the lock file stream. This stream is opened on FilePath when user
        /// open file, so this causes no other program could open this file. Stream is
        /// kept until last file is closed.
        /// </summary>
        /// <value>The lock file stream.</value>
        private FileStream LockAsFile
        {
            get { return mLockAsFile; }
            set { mLockAsFile = value; }
        }

        /// <summary>
        /// Locks file as read, deny write, share none.
        /// </summary>
        /// <returns>File path</returns>
        public string LockCreate()
        {
            // An empty path returns at once and leaves any existing lock untouched.
            string canonicalFilePath = FilePath;
            if (string.IsNullOrEmpty(canonicalFilePath)) return string.Empty;

            // Any earlier lock is closed first, so at most one locking stream is held per curve.
            if (LockAsFile != null)
            {
                LockAsFile.Close();
                LockAsFile = null;
            }

            // If opening fails, the error is swallowed, LockAsFile stays null and the path is
            // still returned. LockAndCreate_StreamReader then opens the file by path without a
            // lock.
            try
            {
                LockAsFile = new FileStream(canonicalFilePath, FileMode.Open, FileAccess.Read, FileShare.None);
            }
            catch (Exception)
            {
            }

            return canonicalFilePath;
        }

        /// <summary>
        /// Releases the file stream.
        /// </summary>
        /// <returns></returns>
        public bool LockRelease()
        {
            // Returns false when nothing was held, and true after closing and dropping the stream.
            if (LockAsFile == null) return false;

            LockAsFile.Close();
            LockAsFile = null;

            return true;
        }
        #endregion

        #region Points

        /// <summary>
        /// List of all CurvePoits of the Curve
        /// </summary>
        public List<CurvePoint> Points
        {
            get
            {
                lock (this.mPoints)
                {
                    return mPoints;
                }
            }
        }
        #endregion

        #region ShowPoints

        /// <summary>
        /// Sets /gets the Flag weather the Curvepoints should be displayed.
        /// </summary>
        public bool ShowPoints
        {
            get { return mShowPoints; }
            set { mShowPoints = value; }
        }
        #endregion

        #region ShowView

        /// <summary>
        /// Sets /gets the Flag whether the Curve should be displayed.
        /// </summary>
        public bool ShowView
        {
            get
            {
                return mShowView;
            }
            set
            {
                mShowView = value;
            }
        }
        #endregion

        #region ShadowCurve

        /// <summary>
        /// Provides access to an interpolished shadow copy of itself
        /// </summary>
        public Curve ShadowCurve
        {
            get
            {
                return mShadowCurve;
            }
            set
            {
                mShadowCurve = value;
            }
        }

        /// <summary>
        /// Provides access to the original object
        /// </summary>
        public Curve ShadowParent
        {
            get
            {
                return mShadowParent;
            }
            set
            {
                mShadowParent = value;
            }
        }
        #endregion

        #region Interpoaltion

        /// <summary>
        /// State of interpolation of the Curve, if TRUE than Curve is interpolated
        /// </summary>
        public bool IsInterpolated
        {
            // Interpolate sets this flag. The IsInterpolationPossible getter also clears it
            // whenever interpolation is impossible.
            get
            {
                return mInterpolated;
            }
        }
        #endregion

        #region Header Related (App, Type RElated, Format, TemplateName, Version, Model, Domain, Reference)

        /// <summary>
        /// Gets or sets the app running on the D400. 
        /// </summary>
        /// <value>Application name. Default is "Courier".</value>
        public string App
        {
            get
            {
                if (ShadowParent == null)
                {
                    return mApp;
                }
                return ShadowParent.App;
            }
            set
            {
                mApp = value;
            }
        }

        /// <summary>
        /// Gets the type.
        /// </summary>
        /// <value>Type. Default is "User Curve".</value>
        public string Type
        {
            // There is no setter. ReadHeaderFromStream checks the type line's label and drops its
            // value, so this stays at the Init_MiCOM default.
            get
            {
                if (ShadowParent == null)
                {
                    return mUserType;
                }
                return ShadowParent.Type;
            }
        }

        /// <summary>
        /// Gets type used when the curve is sent.
        /// </summary>
        public string TypeForSend
        {
            // Unlike Type, this is not delegated to a shadow parent.
            get
            {
                return mBinaryType;
            }
        }

        /// <summary>
        /// Gets or sets the format.
        /// </summary>
        /// <value>The format. Default is "1.0".</value>
        public string Format
        {
            get
            {
                if (ShadowParent == null)
                {
                    return mFormat;
                }
                return ShadowParent.Format;
            }
            set
            {
                mFormat = value;
            }
        }


        public string TemplateName
        {
            get
            {
                if (ShadowParent == null)
                {
                    if (this.Template == null)
                        return string.Empty;

                    return this.Template.Name;
                }
                return ShadowParent.TemplateName;
            }
        }

        public string Version
        {
            get
            {
                // The getter ignores mVersion unless the curve was extracted; otherwise it returns
                // the template Id, or empty without a template. ReadHeaderFromStream's assignment
                // therefore stores the file's version in mVersion, where the readers use it for
                // the template lookup, while later reads of Version show the template Id.
                if (ShadowParent == null)
                {
                    if (CreationMethod != CurveCreationMethod.ByExtraction)
                    {
                        return TemplateVersion;
                    }
                    else
                        return mVersion;

                }
                else
                    return ShadowParent.Version;
            }
            set
            {
                mVersion = value;
            }
        }

        /// <summary>
        /// Gets readed version from last file operation.
        /// </summary>
        public string ReadedVersion
        {
            get
            {
                if (string.IsNullOrEmpty(mVersion))
                    return string.Empty;

                try
                {
                    double vers = Convert.ToDouble(mVersion);
                    return vers.ToString("F1");
                }
                catch (Exception)
                {
                   // Cannot convert Template version string to number (probably wrong format).
                   return string.Empty;
                }
            }
        }

        /// <summary>
        /// Gets or sets the "Domain".
        /// </summary>
        /// <value>Domain. Default is "6".</value>
        public string Domain
        {
            get
            {
                if (ShadowParent == null)
                {
                    return mDomain;
                }
                return ShadowParent.Domain;
            }
            set
            {
                mDomain = value;
            }
        }

        /// <summary>
        /// Gets or sets the "Sub-Domain".
        /// </summary>
        /// <value>Sub-Domain. Default is 0.</value>
        public int SubDomain
        {
            get
            {
                if (ShadowParent == null)
                {
                    return mSubdomain;
                }
                return ShadowParent.SubDomain;
            }
            set
            {
                mSubdomain = value;
            }
        }

        #endregion

        #region saving flags (modified, valid pointscount)

        /// <summary>
        /// A shadow curve reports its parent's flag. Setting it on a shadow writes only its own
        /// unused field.
        /// </summary>
        public bool Modified
        {
            get
            {
                if (ShadowParent == null)
                {
                    return mModified;
                }
                return ShadowParent.Modified;
            }
            set
            {
                mModified = value;
            }
        }

        /// <summary>
        /// Flag which indicate, curve has valid points count for saving.
        /// </summary>
        public bool IsValidPointsCount
        {
            get
            {
                // Curve points is from min to max range.
                if (Points.Count >= MinCurvePoints)
                    return true;
                else
                    return false;
            }
        }

        #endregion

        #region SaveScrategy interface methods

        public ISaveCurveStrategy SaveStrategy
        {
            get
            {
                return mSaveStrategy;
            }
            set
            {
                mSaveStrategy = value;
            }
        }

        public bool IsUserCurve
        {
            get
            {
                // True for any curve without a shadow parent; IsShadowCurve is simply the
                // opposite.
                return null == ShadowParent;
            }
        }

        public bool IsShadowCurve
        {
            get
            {
                return !IsUserCurve;
            }
        }

        public bool ContainsNaNValue
        {
            get
            {
                // Only Y values are checked. Infinity, which ReadFromCRV stores for a raw value of
                // zero, does not count as NaN.
                foreach (CurvePoint pt in Points)
                    if (Double.IsNaN(pt.Y)) return true;

                return false;
            }
        }

        public bool ContainsAllZeroValues
        {
            get
            {
                // An empty point list counts as all zero.
                foreach (CurvePoint pt in Points)
                    if (0 != pt.Y) return false;

                return true;
            }
        }
        #endregion

        #region static methods

        // Returns encoding for .crv file.
        public static Encoding Encoding_CrvFile { get { return Encoding.ASCII; } }
        /// <summary>
        /// ASCII decodes the text header in front of Ctrl+Z in .crv files. The binary part is read
        /// with BinaryReader methods that do not decode characters.
        /// </summary>
        public static int TemplateAndFormulaName_CodepageNumber = 1252;     

        #endregion

        #region Reading

        /// <summary>
        /// Reads the curve from the file given by FileDir and FileName.
        /// The file type is recognized by its extension.
        /// </summary>
        /// <returns>0 on success, negative value on error.</returns>
        public int Read()
        {
            int retVal = 0;
            string extension = Path.GetExtension(FileName);

            // Invariant culture is active while parsing, so numbers with a dot as decimal
            // separator convert whatever the user's settings are. Every branch falls through to
            // the restore below.
            CultureInfo_SetupTo(CultureInfo.InvariantCulture);

            // Example: a file ending in .CRV fails both comparisons, shows the message box and
            // returns -11.
            if (string.Compare(extension, FILE_EXTENTION_CRV) == 0)
            {
                retVal = ReadFromCRV();
            }
            else if (string.Compare(extension, FILE_EXTENTION_CSV) == 0)
            {
                retVal = ReadFromCSV();
            }
            else
            {
                MessageBox.Show(LanguageResources.GetString("WrongFileExtension"));
                retVal = -11;
            }

            CultureInfo_Restore();

            // A curve left without a template becomes ByHand. This overrides the ByLoad set by
            // ReadHeaderFromStream, including the case where the extension was rejected.
            if (Template == null)
                CreationMethod = CurveCreationMethod.ByHand;

            return retVal;
        }

        private void CultureInfo_SetupTo(CultureInfo cultureInfo)
        {
            // A null culture is ignored, and nothing is archived, so the matching
            // CultureInfo_Restore does nothing.
            if (cultureInfo == null)
                return;

            mArchivedCultureInfo = Thread.CurrentThread.CurrentCulture;
            Thread.CurrentThread.CurrentCulture = cultureInfo;
        }

        private void CultureInfo_Restore()
        {
            if (mArchivedCultureInfo != null)
            {
                Thread.CurrentThread.CurrentCulture = mArchivedCultureInfo;
                mArchivedCultureInfo = null;
            }
        }

        /// <summary>
        /// Reads the curve from a binary .crv file.
        /// </summary>
        /// <returns>0 on success, negative value on error.</returns>
        private int ReadFromCRV()
        {
            string filePath;
            // Uses the raw fields. A null directory means the name alone is used, and -2 is
            // returned only when the name is null as well.
            if (mFileDir == null)
                filePath = mFileName;
            else
                filePath = Path.Combine(mFileDir, mFileName);

            if (filePath == null)
                return -2;

            XML_CurveDefinitionItem curveDefinition = null;
            FileStream fileStream = null;
            StreamReader textReader = null;
            BinaryReader binaryReader = null;

            try
            {
                Encoding encoding = Encoding_CrvFile;

                // The text header is in front of the Ctrl+Z character.
                fileStream = new FileStream(filePath, FileMode.Open, FileAccess.Read);
                textReader = new StreamReader(fileStream, encoding);
                if (ReadHeaderFromStream(textReader) != 0)
                    return -10;

                // StreamReader buffers ahead, so its stream position does not show where the
                // header ended. The file is closed and reopened, and the binary part is found by
                // scanning for Ctrl+Z instead.
                textReader.Close();
                fileStream.Close();

                fileStream = new FileStream(filePath, FileMode.Open, FileAccess.Read);
                binaryReader = new BinaryReader(fileStream, encoding);
                binaryReader.BaseStream.Position = 0;

                // dataPosition is the offset just after the first Ctrl+Z byte. IsCRCValid reads
                // from there to the end, so the position must be set back before parsing.
                long dataPosition = GetCtrlZPossition(binaryReader);
                if (!IsCRCValid(binaryReader, dataPosition))
                    return -3;

                binaryReader.BaseStream.Position = dataPosition;
                // Layout after Ctrl+Z: a 4-byte value that is skipped, 96 bytes of template name,
                // 96 bytes of UTF-16 formula name, a 4-byte point count, one 4-byte value per
                // point, and finally the 2-byte CRC.
                binaryReader.ReadInt32();

                binaryReader.ReadBytes(TemplateNameFormated.Length * 2);
                // The template is chosen by the header version, not by the stored name. If the
                // lookup fails, curveDefinition stays null and building the X values throws, which
                // the catch turns into -4.
                if (SetTemplateMemberByVersion(mVersion) == 0)
                    curveDefinition = Template.CurveDefinition;

                byte[] formulaNameBytes = binaryReader.ReadBytes(FormulaName.Length * 2);
                FormulaName = ConvertFromByteArray(formulaNameBytes);

                uint pointsCount = binaryReader.ReadUInt32();
                byte[] valueBytes = BitConverter.GetBytes(pointsCount);
                // On little-endian hosts the value passes through unchanged. Otherwise its bytes
                // go through CRC16Support.ReverseByteTable before it is rebuilt.
                if (!BitConverter.IsLittleEndian)
                    valueBytes = CRC16Support.ReverseByteTable(valueBytes);
                pointsCount = BitConverter.ToUInt32(valueBytes, 0);

                // X values are given by the ranges of the template.
                double[] xValues = new double[pointsCount];
                if (CharacteristicType == eCurveCharacteristicType.eReset)
                {
                    int xIndex = 0;
                    // Reset grids walk the ranges from last to first, and each range steps from
                    // Iend toward Istart. The range whose Istart equals the last range's Istart
                    // loses one step so that its end value is written only once.
                    for (int rangeIndex = curveDefinition.Points.Ranges.Count - 1; rangeIndex >= 0; rangeIndex--)
                    {
                        Xml_RangeItem range = curveDefinition.Points.Ranges[rangeIndex];
                        int stepsCount = (int)range.Value;
                        if (range.Istart == curveDefinition.Points.Ranges[curveDefinition.Points.Ranges.Count - 1].Istart)
                            stepsCount--;

                        double step = (range.Istart - range.Iend) / stepsCount;
                        double xValue = range.Iend;
                        for (int stepIndex = 0; stepIndex < stepsCount; stepIndex++)
                        {
                            xValues[xIndex++] = xValue;
                            xValue += step;
                        }
                        xValues[xIndex] = xValue;
                    }
                }
                else
                {
                    int xIndex = 0;
                    foreach (Xml_RangeItem range in curveDefinition.Points.Ranges)
                    {
                        // Example with ranges (Istart 1, Iend 2, Value 10) and (2, 4, 11): the
                        // first range writes 1.0 to 1.9 at indexes 0 to 9 and then 2 at index 10.
                        // The second range, the last, gets 10 steps of 0.2 that overwrite index 10
                        // with 2 and go on to 3.8, and its closing write puts 4 at index 20,
                        // giving 21 X values.
                        int stepsCount = (int)range.Value;
                        if (range.Iend == curveDefinition.Points.Ranges[curveDefinition.Points.Ranges.Count - 1].Iend)
                            stepsCount--;

                        double step = (range.Iend - range.Istart) / stepsCount;
                        double xValue = range.Istart;
                        for (int stepIndex = 0; stepIndex < stepsCount; stepIndex++)
                        {
                            xValues[xIndex++] = xValue;
                            xValue += step;
                        }
                        xValues[xIndex] = xValue;
                    }
                }

                // Each raw value becomes Y = 2147483647 / raw / 1000. For example, raw 2147483647
                // gives 0.001 and raw 1000 gives about 2147.48. A raw 0 becomes positive infinity,
                // which the interpolation routines strip from the first or last point.
                uint scaleFactor = 2147483647u;
                for (int pointIndex = 0; pointIndex < pointsCount; pointIndex++)
                {
                    uint rawValue = binaryReader.ReadUInt32();
                    valueBytes = BitConverter.GetBytes(rawValue);
                    if (!BitConverter.IsLittleEndian)
                        valueBytes = CRC16Support.ReverseByteTable(valueBytes);
                    rawValue = BitConverter.ToUInt32(valueBytes, 0);

                    double yValue;
                    if (rawValue == 0)
                        yValue = double.PositiveInfinity;
                    else
                        yValue = Convert.ToDouble(scaleFactor) / Convert.ToDouble(rawValue) / 1000d;

                    // Labels are the zero-based index as text, while ReadValuesFromCSV_AsUserCurve
                    // numbers its points from 1.
                    CurvePoint point = new CurvePoint(xValues[pointIndex], yValue, Convert.ToString(pointIndex));
                    mPoints.Add(point);
                }
            }
            catch (Exception)
            {
                // Any exception, including an X grid that does not fit pointsCount, ends in -4.
                // Points already added stay in the list.
                return -4;
            }
            finally
            {
                if (binaryReader != null)
                    binaryReader.Close();
                if (fileStream != null)
                    fileStream.Close();
                if (textReader != null)
                    textReader.Close();
            }

            mSourceType = CurveSourceType.CrvFile;
            return 0;
        }

        public static byte[] ConvertToByteArray(string str)
        {
            byte[] retVal;
            try
            {
                // A default UnicodeEncoding writes little-endian UTF-16 with no byte order mark,
                // two bytes per character, matching the 96-byte name fields. If encoding fails,
                // the result is a zeroed array with one byte per character.
                UnicodeEncoding encoding = new UnicodeEncoding();
                retVal = encoding.GetBytes(str);
            }
            catch (Exception)
            {
                retVal = new byte[str.Length];
            }
            return retVal;
        }

        public static string ConvertFromByteArray(byte[] stringAsBytes)
        {
            string retVal;
            try
            {
                UnicodeEncoding encoding = new UnicodeEncoding();
                // Decodes two bytes per character with the same encoding. If decoding fails, the
                // result is one space per byte.
                retVal = encoding.GetString(stringAsBytes);
            }
            catch (Exception)
            {
                retVal = new string(' ', stringAsBytes.Length);
            }
            return retVal;
        }

        /// <summary>
        /// Checks the CRC stored at the end of the file against the data from given position.
        /// </summary>
        private bool IsCRCValid(BinaryReader BR, long pos)
        {
            bool retVal = true;

            // The checksum covers every byte from pos up to, but not including, the last two.
            // Reading them leaves the reader exactly on the stored 2-byte CRC.
            byte[] data = BR.ReadBytes((int)(BR.BaseStream.Length - 2 - pos));
            ushort calculatedCrc = CRC16Support.GenerateCRC(data);

            ushort storedCrc = BR.ReadUInt16();
            if (!BitConverter.IsLittleEndian)
            {
                byte[] crcBytes = BitConverter.GetBytes(storedCrc);
                crcBytes = CRC16Support.ReverseByteTable(crcBytes);
                storedCrc = BitConverter.ToUInt16(crcBytes, 0);
            }

            // A mismatch shows both values in a message box and returns false, which ReadFromCRV
            // turns into -3.
            if (calculatedCrc != storedCrc)
            {
                retVal = false;
                string message = string.Format(LanguageResources.GetString("WrongChecksumCalculated"), calculatedCrc.ToString(), storedCrc.ToString());
                MessageBox.Show(message);
            }

            return retVal;
        }

        /// <summary>
        /// Returns the position right behind the Ctrl+Z character, or -1 if it is not found.
        /// </summary>
        private long GetCtrlZPossition(BinaryReader BR)
        {
            // Reads byte by byte from the current position, and ReadByte throws at end of stream,
            // which ends the scan with -1. Example: with Ctrl+Z at offset 3, the stream position
            // afterwards, and so the result, is 4.
            const byte ctrlZ = 26;
            byte readByte;
            do
            {
                try
                {
                    readByte = BR.ReadByte();
                }
                catch (Exception)
                {
                    return -1;
                }
            }
            while (readByte != ctrlZ);

            return BR.BaseStream.Position;
        }

        /// <summary>
        /// Reads the curve from a .csv file.
        /// </summary>
        /// <returns>0 on success, negative value on error.</returns>
        private int ReadFromCSV()
        {
            StreamReader reader = null;

            try
            {
                // Null means no file path is set, and the method returns -1.
                reader = LockAndCreate_StreamReader();
                if (reader == null)
                    return -1;

                if (ReadHeaderFromStream(reader) != 0)
                    return -10;

                // An empty header version leaves the curve without a template, and Read later
                // marks it ByHand. A failed lookup also leaves Template null, because
                // SetTemplateMemberBySelection clears it before searching.
                if (string.IsNullOrEmpty(mVersion))
                    mTemplate = null;
                else
                    SetTemplateMemberByVersion(mVersion);

                // The line after the header gives the expected number of points. Non-numeric or
                // negative text makes Convert.ToUInt32 throw, which the catch reports as -1.
                string pointsCountLine = reader.ReadLine();
                uint pointsCount = Convert.ToUInt32(pointsCountLine);
                // Returns -20 when the number of data lines differs from that count. The points
                // read so far stay in the list.
                if (!ReadValuesFromCSV_AsUserCurve(reader, pointsCount))
                    return -20;
            }
            catch (Exception)
            {
                return -1;
            }
            finally
            {
                // A reader opened without the lock is closed; one on the lock keeps the file held.
                if (reader != null && LockAsFile == null)
                    reader.Close();
            }

            mSourceType = CurveSourceType.CsvFile;
            return 0;
        }

        private StreamReader LockAndCreate_StreamReader()
        {
            // LockCreate returns an empty string when FilePath is empty, and the caller turns that
            // into a read failure.
            string filePath = LockCreate();
            if (string.IsNullOrEmpty(filePath))
                return null;

            StreamReader reader;
            // Reading through the locked stream avoids opening a second handle, which
            // FileShare.None would refuse. When locking failed, the file is opened by path
            // instead.
            if (LockAsFile != null)
                reader = new StreamReader(LockAsFile);
            else
                reader = new StreamReader(filePath);

            return reader;
        }

        private int ReadHeaderFromStream(StreamReader SR)
        {
            if (SR == null)
                return -1;

            try
            {
                // The labels must appear in exactly this order, one per line. A missing line or a
                // wrong label throws inside ReadLine and is reported as -2.
                App = ReadLine(SR, SaveCurveCSV.APP);
                ReadLine(SR, SaveCurveCSV.TYPE);
                Format = ReadLine(SR, SaveCurveCSV.FORMAT);
                Model = ReadLine(SR, SaveCurveCSV.MODEL);
                Version = ReadLine(SR, SaveCurveCSV.VERSION);
                Domain = ReadLine(SR, SaveCurveCSV.DOMAIN);
                // A sub-domain that is not an integer also ends the header read with -2.
                SubDomain = Convert.ToInt32(ReadLine(SR, SaveCurveCSV.SUBDOMAIN));
                Reference = ReadLine(SR, SaveCurveCSV.REFERENCE);
                Description = ReadDescription(SR);
                // Skips the rest of the line on which the description's Ctrl+Z stood.
                SR.ReadLine();

                // The name is rebuilt from the reference line. A high part equal to the localized
                // Extracted text sets ByExtraction, and that method survives the next step, while
                // every other method becomes ByLoad.
                NameLowHighFormated = Reference;
                if (CreationMethod != CurveCreationMethod.ByExtraction)
                    CreationMethod = CurveCreationMethod.ByLoad;
            }
            catch (Exception)
            {
                return -2;
            }

            return 0;
        }

        /// <summary>
        /// Reads one "label: value" line and returns its value.
        /// </summary>
        private string ReadLine(StreamReader SR, string label)
        {
            // At end of stream ReadLine returns null and Split throws, which the caller catches.
            string line = SR.ReadLine();
            string[] parts = line.Split(new char[] { ':' }, 2);

            if (parts.Length < 2)
                throw new Exception("Label has been not found. Required a '" + label + "' one.");

            // Labels include their colon. Example: for the label Format: and the line Format :
            // 1.0, the parts Format and 1.0 are trimmed, Format plus a colon matches, and 1.0 is
            // returned. Only the first colon splits, so values may themselves contain colons.
            if (label.Trim().CompareTo(parts[0].Trim() + ":") != 0)
            {
                string message = string.Format("Label doesn't match to the required one. Found '{0}', required '{1}'.", parts[0].Trim(), label);
                throw new Exception(message);
            }

            return parts[1].Trim();
        }

        /// <summary>
        /// Reads the description up to the Ctrl+Z character.
        /// </summary>
        private string ReadDescription(StreamReader SR)
        {
            string retVal = string.Empty;

            // Reads one character at a time, so the text can span several lines and the reader
            // stops right after Ctrl+Z, or at end of stream when there is none.
            while (!SR.EndOfStream)
            {
                int readChar = SR.Read();
                char character = Convert.ToChar(readChar);
                if (character.Equals(Convert.ToChar(SaveCurveCSV.CONTROL_Z)))
                    break;

                retVal += character;
            }

            if (retVal.Length > 0)
            {
                // Remove trailing line breaks.
                while (!string.IsNullOrEmpty(retVal) &&
                       (retVal[retVal.Length - 1] == '\n' || retVal[retVal.Length - 1] == '\r'))
                {
                    retVal = retVal.Substring(0, retVal.Length - 1);
                }

                // Text that does not start with SaveCurveCSV.DESCRIPTION, or that consists only of
                // that label, yields an empty description. Whitespace after the label is kept.
                if (retVal.Length > SaveCurveCSV.DESCRIPTION.Length &&
                    retVal.Substring(0, SaveCurveCSV.DESCRIPTION.Length).CompareTo(SaveCurveCSV.DESCRIPTION) == 0)
                {
                    retVal = retVal.Substring(SaveCurveCSV.DESCRIPTION.Length);
                }
                else
                {
                    retVal = string.Empty;
                }
            }

            return retVal;
        }

        public int SetTemplateMemberByVersion(string version)
        {
            return SetTemplateMemberBySelection(version, false);
        }

        public int SetTemplateMemberByName(string name)
        {
            return SetTemplateMemberBySelection(name, true);
        }

        private int SetTemplateMemberBySelection(string value, bool isName)
        {
            // The template is cleared first, so every failure leaves the curve without one. Return
            // codes: -1 for an empty value, -2 without an adapter, -3 for an unknown name, -4 for
            // an unknown version, and 0 when a template is found.
            this.Template = null;

            if (string.IsNullOrEmpty(value))
                return -1;

            TemplateAdapter_MultiLang adapter = Document.TemplateAdapter;
            if (adapter == null)
                return -2;

            int retVal;
            if (isName)
            {
                this.Template = adapter.GetTemplateByName(value);
                retVal = -3;
            }
            else
            {
                this.Template = adapter.GetTemplateByVersion(value);
                retVal = -4;
            }

            if (this.Template != null)
                retVal = 0;

            return retVal;
        }

        private bool ReadValuesFromCSV_AsUserCurve(StreamReader SR, uint pointsCount)
        {
            if (SR == null)
                return false;

            // The invariant list separator is a comma. Empty entries are dropped, so each line
            // needs at least two numbers; fields beyond the second are ignored, and a blank line
            // throws at values[0].
            string[] separators = new string[] { CultureInfo.InvariantCulture.TextInfo.ListSeparator };
            uint pointNumber = 1;

            // Reads to end of stream regardless of the declared count. pointsCount is unsigned, so
            // more lines than declared wrap it past zero and the result is false. Example: a count
            // of 3 followed by three data lines gives true.
            while (SR.Peek() >= 0)
            {
                string line = SR.ReadLine();
                string[] values = line.Split(separators, StringSplitOptions.RemoveEmptyEntries);
                CurvePoint point = new CurvePoint(Convert.ToDouble(values[0]), Convert.ToDouble(values[1]), Convert.ToString(pointNumber++));
                mPoints.Add(point);
                pointsCount--;
            }

            return pointsCount == 0;
        }

        #endregion

        #region Saving

        /// <summary>
        /// Saves the curve using the current save strategy.
        /// </summary>
        /// <returns>Result of the strategy, -1 if no strategy is set.</returns>
        public int Save()
        {
            // Returns -1 without a strategy, and the culture is switched only when a strategy is
            // present.
            if (mSaveStrategy == null)
                return -1;

            CultureInfo_SetupTo(CultureInfo.InvariantCulture);
            int retVal = mSaveStrategy.SaveCurve(this);
            CultureInfo_Restore();

            return retVal;
        }

        #endregion

        #region Interpolation methods

        public bool IsInterpolationPossible
        {
            get
            {
                // Needs a template and at least one point. The getter has a side effect: it clears
                // the interpolated flag whenever the answer is false.
                if (Template != null && IsValidPointsCount)
                    return true;

                mInterpolated = false;
                return false;
            }
        }

        /// <summary>
        /// Interpolates the curve points onto the ranges of its template.
        /// </summary>
        /// <returns>0 on success or when no interpolation is possible, -1 for unknown characteristic.</returns>
        public int Interpolate()
        {
            int retVal = 0;

            // When interpolation is impossible, the method returns 0 and leaves the points as they
            // are.
            if (IsInterpolationPossible)
            {
                switch (CharacteristicType)
                {
                    case eCurveCharacteristicType.eReset:
                        InterpolateReset();
                        mInterpolated = true;
                        break;

                    case eCurveCharacteristicType.eOperate:
                        InterpolateOperate();
                        mInterpolated = true;
                        break;

                    default:
                        mInterpolated = false;
                        retVal = -1;
                        break;
                }
            }

            return retVal;
        }

        private void InterpolateOperate()
        {
            XML_CurveDefinitionItem curveDefinition = Template.CurveDefinition;

            bool startsWithInfinity = false;
            // A leading infinite point is removed before the slopes are built; the first grid
            // point of the first range gets infinity back below.
            if (double.IsInfinity(Points[0].Y))
            {
                Points.Remove(Points[0]);
                startsWithInfinity = true;
            }

            int count = Points.Count;
            double[] yValues = new double[count];
            double[] xValues = new double[count];
            int index = 0;
            foreach (CurvePoint point in Points)
            {
                yValues[index] = point.Y;
                xValues[index] = point.X;
                index++;
            }

            // Slopes of the segments between neighbouring points.
            double[] slopes = new double[count];
            // With a single point every slope stays zero, so each resampled value copies its Y
            // unchanged.
            if (count > 1)
            {
                for (int i = 0; i < count - 1; i++)
                    slopes[i] = (yValues[i + 1] - yValues[i]) / (xValues[i + 1] - xValues[i]);
                // The last slope is zero, so beyond the last source X the value holds the last Y
                // (see segmentOffset below).
                slopes[count - 1] = 0d;
            }

            int pointNumber = 0;
            Points.Clear();

            double deltaX = 0d;
            double x = 0d;
            double y = 0d;

            foreach (Xml_RangeItem range in curveDefinition.Points.Ranges)
            {
                int stepsCount = (int)range.Value;
                // Builds the same grid as the operate branch of ReadFromCRV, so the result has one
                // point per grid X.
                if (range.Iend == curveDefinition.Points.Ranges[curveDefinition.Points.Ranges.Count - 1].Iend)
                    stepsCount--;

                double step = (range.Iend - range.Istart) / stepsCount;
                x = range.Istart;
                // The segment search and segmentOffset restart for each range. Once segmentOffset
                // is 1, it stays 1 for the remaining steps of that range.
                int segment = 0;
                int segmentOffset = 0;

                // Only the range that starts where the first range starts gets an extra point at
                // its Istart. Every other range's first X is covered by the previous range's last
                // step.
                if (range.Istart == curveDefinition.Points.Ranges[0].Istart)
                {
                    if (startsWithInfinity)
                    {
                        y = double.PositiveInfinity;
                    }
                    else
                    {
                        // segment advances while the next source X lies below x, but never past
                        // count - 2. It ends on the last segment whose start lies below x, or
                        // stays 0 when x is at or below the second source X.
                        if (xValues[segment] < x)
                        {
                            while (segment + 2 < count && xValues[segment + 1] < x)
                                segment++;
                        }
                        // When x lies beyond the last source X, offset 1 picks the last point and
                        // its zero slope, so y equals the last Y. Before the first source X,
                        // deltaX is negative and the first slope is extended backwards.
                        if (segment + 1 < count && xValues[segment + 1] < x)
                            segmentOffset = 1;

                        deltaX = x - xValues[segment];
                        y = yValues[segment + segmentOffset] + slopes[segment + segmentOffset] * deltaX;
                    }
                    Points.Add(new CurvePoint(x, y, pointNumber++));
                }

                segment = 0;
                for (int stepIndex = 0; stepIndex < stepsCount; stepIndex++)
                {
                    // Example with points (1,10), (2,20) and (3,30), whose slopes are 10, 10 and
                    // 0: x = 2.5 gives segment 1 and y = 20 + 10 × 0.5 = 25, while x = 3.5 sets
                    // offset 1 and gives y = 30.
                    x += step;
                    if (xValues[segment] < x)
                    {
                        while (segment + 2 < count && xValues[segment + 1] < x)
                            segment++;
                    }
                    if (segment + 1 < count && xValues[segment + 1] < x)
                        segmentOffset = 1;

                    deltaX = x - xValues[segment];
                    y = yValues[segment + segmentOffset] + slopes[segment + segmentOffset] * deltaX;
                    Points.Add(new CurvePoint(x, y, pointNumber++));
                }
            }

            // The points are re-sorted using CurvePoint's own ordering.
            Points.Sort();
        }

        private void InterpolateReset()
        {
            XML_CurveDefinitionItem curveDefinition = Template.CurveDefinition;

            // A trailing infinite point is removed, mirroring the leading one in
            // InterpolateOperate, but no infinite value is put back afterwards.
            CurvePoint lastPoint = Points[Points.Count - 1];
            if (double.IsInfinity(lastPoint.Y))
                Points.Remove(lastPoint);

            int count = Points.Count;
            double[] yValues = new double[count];
            double[] xValues = new double[count];
            int index = 0;
            foreach (CurvePoint point in Points)
            {
                yValues[index] = point.Y;
                xValues[index] = point.X;
                index++;
            }

            // Slopes of the segments between neighbouring points.
            double[] slopes = new double[count];
            if (count > 1)
            {
                for (int i = 0; i < count - 1; i++)
                    slopes[i] = (yValues[i + 1] - yValues[i]) / (xValues[i + 1] - xValues[i]);
                // The last slope copies the one before it, so beyond the last source X the last
                // segment's line continues instead of holding flat. With a single point every
                // slope stays zero.
                slopes[count - 1] = slopes[count - 2];
            }

            int pointNumber = 0;
            Points.Clear();

            double deltaX = 0d;
            double x = 0d;
            double y = 0d;

            // Ranges are walked from last to first, and each starts at Iend and steps by (Istart -
            // Iend) / steps, adding a point before each step.
            for (int rangeIndex = curveDefinition.Points.Ranges.Count - 1; rangeIndex >= 0; rangeIndex--)
            {
                Xml_RangeItem range = curveDefinition.Points.Ranges[rangeIndex];
                int stepsCount = (int)range.Value;
                if (range.Istart == curveDefinition.Points.Ranges[curveDefinition.Points.Ranges.Count - 1].Istart)
                    stepsCount--;

                double step = (range.Istart - range.Iend) / stepsCount;
                x = range.Iend;
                int segment = 0;

                for (int stepIndex = 0; stepIndex < stepsCount; stepIndex++)
                {
                    if (xValues[segment] < x)
                    {
                        while (segment + 2 < count && xValues[segment + 1] < x)
                            segment++;
                    }

                    deltaX = x - xValues[segment];
                    // Below the first source X the first Y is held flat. Example with points (1,5)
                    // and (3,9), slopes 2 and 2: x = 0.5 gives 5, x = 2 gives 7, and x = 4 gives 5
                    // + 2 × 3 = 11.
                    if (segment == 0 && xValues[0] > x)
                        y = yValues[0];
                    else
                        y = yValues[segment] + slopes[segment] * deltaX;

                    Points.Add(new CurvePoint(x, y, pointNumber++));
                    x += step;
                }

                // Only the range matching Ranges[0], which is processed last, gets a closing point
                // at the x reached after its final step.
                if (range.Istart == curveDefinition.Points.Ranges[0].Istart)
                {
                    if (xValues[segment] < x)
                    {
                        while (segment + 2 < count && xValues[segment + 1] < x)
                            segment++;
                    }

                    deltaX = x - xValues[segment];
                    if (segment == 0 && xValues[0] > x)
                        y = yValues[0];
                    else
                        y = yValues[segment] + slopes[segment] * deltaX;

                    Points.Add(new CurvePoint(x, y, pointNumber++));
                }
            }

            // Points were added range by range from the last range backwards, and sorting puts
            // them into CurvePoint order.
            Points.Sort();
        }

        #endregion
    }
}

/*
 * Loads curve templates from XML files in a template folder and keeps them in memory for lookup.
 * ReadTemplatesFromTemplateDirectory finds the folder through GetTemplateDir (registry, then
 * common application data, then beside the executable). It deserializes each .xml file into an
 * XML_CurveTemplates object with ReadTemplateFromXmlFile and turns each template entry into a
 * Template with AddXmlStructureToTemplatesCollection. The load state lets a successful load happen
 * once; lookups by translated name or by id then scan the Templates list. Template keeps
 * per-language names and help texts and falls back to en-GB when the current language has no
 * entry.
 */
#region using

using System;
using System.Collections.Generic;
using System.Xml;
using System.Xml.Serialization;
using System.IO;
using System.Windows.Forms;
using UserCurveTool.Languages;

#endregion

namespace Studio.Tools.CCT.Data
{
    public class TemplateAdapter_MultiLang
    {
        #region Enums

        /// <summary>
        /// Errors are negative, warnings positive and Ok is zero, so callers can test the sign.
        /// </summary>
        public enum eErrors
        {
            Ok = 0,
            Errors = -100, // ABS(100)        
            errXmlToCollectionFailed = Errors + 1, //(-99)       
            errReadingFromXmlFailed = Errors + 2, //(-98)        
            errNoAnyTemplateIsDefined = Errors + 3, //(-97)     
            errDirectoryNotExists = Errors + 4, //(-96)       
            errGeneral = Errors + 5,    //(-95)
            
            Warnings = 100, // ABS(100)        
            wrnAlreadyInitialized = Warnings + 1, // (101)   
        }

        /// <summary>
        /// Becomes eTemplatesLoaded only after every file has been read and converted; nothing in
        /// this class sets it back.
        /// </summary>
        public enum eLoadState
        {
            eNotLoaded = 0,
            eTemplatesLoaded = 1
        };

        public enum eTemplateType
        {
            eReset = 0,
            eOperate = 1,
            eNone = 2
        };

        #endregion

        #region Fields

        eLoadState mLoadState;
        List<Template> mTemplates;

        #endregion

        #region Constants

        /// <summary>
        /// Folder name appended by the app-data and local lookups and used as the last segment of
        /// the registry key.
        /// </summary>
        public static string sTemplateFolder = "Templates";
        /// <summary>
        /// Compared with Path.GetExtension by case-sensitive string equality, so a file ending in
        /// ".XML" is skipped.
        /// </summary>
        public static string sTemplateFileExtention = ".xml";

        #endregion

        #region Properties

        /// <summary>
        /// Set with a localized text on each error path of ReadTemplatesFromTemplateDirectory; a
        /// later successful load does not clear it.
        /// </summary>
        public string ErrorMessage
        {
            get;
            protected set;
        }

        public List<Template> Templates
        {
            get
            {
                return mTemplates;
            }
        }

        #endregion

        #region Methods

        public TemplateAdapter_MultiLang()
        {
            mTemplates = new List<Template>();
            mLoadState = eLoadState.eNotLoaded;
        }

        /// <summary>
        /// Stops at the first file that fails and returns its error. The state stays not-loaded, so
        /// a later call empties the list and reads every file again.
        /// </summary>
        public eErrors ReadTemplatesFromTemplateDirectory()
        {
            if (mLoadState == eLoadState.eTemplatesLoaded)
            {
                return eErrors.wrnAlreadyInitialized;
            }

            mTemplates.Clear();

            string[] templatesFilePaths = null;

            string directoryInfo = string.Empty;

            // An empty string means none of the three candidate folders exists.
            directoryInfo = GetTemplateDir();

            if (string.IsNullOrEmpty(directoryInfo))
            {
                ErrorMessage = LanguageResources.GetString("TemplatesDirectoryDoesNotExist");
                return eErrors.errDirectoryNotExists;
            }

            string search_pattern = "*" + sTemplateFileExtention;

            // Runs outside the try below, so an exception from listing the folder reaches the
            // caller instead of becoming errGeneral. Only files directly in the folder are read.
            templatesFilePaths = Directory.GetFiles(directoryInfo, search_pattern, SearchOption.TopDirectoryOnly);

            if ((templatesFilePaths == null) || (templatesFilePaths.Length == 0))
            {
                ErrorMessage = string.Format(LanguageResources.GetString("ThereAreNoTemplatesIn"), directoryInfo);
                return eErrors.errNoAnyTemplateIsDefined;
            }

            try
            {
                foreach (string curvePath in templatesFilePaths)
                {
                    // On Windows a pattern with a three-letter extension such as "*.xml" can also
                    // match longer extensions, for example ".xmlx", so the exact extension is
                    // checked again here.
                    if (sTemplateFileExtention != Path.GetExtension(curvePath))
                    {
                        continue;
                    }

                    Studio.Tools.CCT.Data.Templates.XML_CurveTemplates xmlCurveTemplateSection = null;


                    xmlCurveTemplateSection = ReadTemplateFromXmlFile(curvePath);

                    // Every open, read or parse failure in ReadTemplateFromXmlFile arrives as
                    // null. Templates from files handled earlier in this loop remain in the list.
                    if (xmlCurveTemplateSection == null)
                    {
                        ErrorMessage = string.Format("{0}: {1} [{2}].", LanguageResources.GetString("InternalError"), LanguageResources.GetString("ProblemDuringReadingXmlTemplateFile"), Path.GetFileName(curvePath));
                        return eErrors.errReadingFromXmlFailed;
                    }

                    int err = 0;
                    try
                    {
                        err = AddXmlStructureToTemplatesCollection(xmlCurveTemplateSection);
                    }
                    catch (Exception)
                    {
                        err = -1;
                    }

                    // A negative result can come after some of this file's entries were already
                    // added to the list.
                    if (err < 0)
                    {
                        ErrorMessage = string.Format("{0}: {1} [{2}].", LanguageResources.GetString("InternalError"), LanguageResources.GetString("ProblemDuringReadingXmlTemplateFile"), Path.GetFileName(curvePath));
                        return eErrors.errXmlToCollectionFailed;
                    }
                }
            }
            catch (Exception e)
            {
                ErrorMessage = string.Format("{0}: {1}.\n{2}", LanguageResources.GetString("InternalError"), LanguageResources.GetString("ProblemDuringReadingXmlTemplateFile"), e.Message);
                return eErrors.errGeneral;
            }

            // Reached only when every file was read and converted; from here on further calls
            // return wrnAlreadyInitialized.
            mLoadState = eLoadState.eTemplatesLoaded;
            return eErrors.Ok;
        }

        /// <summary>
        /// Tries the candidates in a fixed order and returns the first that exists as a directory;
        /// a null or empty candidate fails Directory.Exists and the search goes on to the next.
        /// </summary>
        private string GetTemplateDir()
        {
            try
            {
                // 1. try read from registry
                string dir = GetTemplateDir_FromRegistry();
                if (Directory.Exists(dir))
                {
                    return dir;
                }

                dir = GetTemplateDir_FromAppData();
                if (Directory.Exists(dir))
                {
                    return dir;
                }

                dir = GetTemplateDir_FromLocal();
                if (Directory.Exists(dir))
                {
                    return dir;
                }
            }
            catch (Exception)
            {
            }

            return string.Empty;
        }

        /// <summary>
        /// Reads the InstallDir value from a key of the form
        /// HKEY_LOCAL_MACHINE\SOFTWARE\&lt;company&gt;\&lt;tool&gt;\Templates, with the company
        /// taken from ApplicationInfo.AssemblyCompany. Registry.GetValue gives null when the key is
        /// missing and the empty-string default when the value is missing; exceptions also give an
        /// empty string.
        /// </summary>
        private string GetTemplateDir_FromRegistry()
        {
            string val;

            try
            {
                string fOEMPath = "{0}\\SOFTWARE\\{1}\\{2}\\{3}";

                string regPath = string.Format(fOEMPath, Microsoft.Win32.Registry.LocalMachine.Name, Studio.Classes.ApplicationInfo.AssemblyCompany, "User Programmable Curve Tool", sTemplateFolder);

                val = (string)Microsoft.Win32.Registry.GetValue(regPath, "InstallDir", string.Empty);
            }
            catch (Exception)
            {
                val = string.Empty;
            }

            return val;
        }

        /// <summary>
        /// Drops the last segment of Application.CommonAppDataPath and appends the Templates
        /// folder: for ...\A\B\C the result is ...\A\B\Templates.
        /// </summary>
        private string GetTemplateDir_FromAppData()
        {
            string templatePath;
            try
            {
                int substringEndPos = Application.CommonAppDataPath.LastIndexOf(Path.DirectorySeparatorChar);
                string substr = Application.CommonAppDataPath.Substring(0, substringEndPos);

                templatePath = Path.Combine(substr, sTemplateFolder);
            }
            catch (Exception)
            {
                templatePath = string.Empty;
            }

            return templatePath;
        }

        /// <summary>
        /// It is last option in searching templates path
        /// </summary>
        /// <returns></returns>
        private string GetTemplateDir_FromLocal()
        {
            // The Templates folder next to the executable.
            try
            {
                return Path.Combine(Path.GetDirectoryName(Application.ExecutablePath), sTemplateFolder);
            }
            catch (Exception)
            {
                return string.Empty;
            }
        }

        /// <summary>
        /// For each template entry: copies its id, stores each language's name texts joined with
        /// spaces, attaches the curve definition with the same id (null if none), and stores each
        /// language's help texts joined with line breaks from the help box named by the entry's hlp
        /// attribute. A missing help box, a repeated language id or a translation with no texts
        /// throws and yields -2; entries added before the failure stay in Templates.
        /// </summary>
        private int AddXmlStructureToTemplatesCollection(Studio.Tools.CCT.Data.Templates.XML_CurveTemplates xmlCurveTemplateSection)
        {
            if (this.Templates == null)
            {
                return -1;
            }

            try
            {
                foreach (Studio.Tools.CCT.Data.Templates.XML_TemplateItem item in xmlCurveTemplateSection.TemplateNames)
                {
                    Template template = new Template();

                    template.Id = item.Id;

                    foreach (Studio.Tools.CCT.Data.Templates.XML_TranslationItem elTxt in item.NamesCollection)
                    {
                        AddElemToDictionary(template.Names, elTxt.Id/*language*/, elTxt.TextsAsString(" "));
                    }

                    Studio.Tools.CCT.Data.Templates.XML_CurveDefinitionItem curveDefItem = xmlCurveTemplateSection.CurveDefinitions.GetCurveDefinition(item.Id);
                    template.CurveDefinition = curveDefItem;

                    Studio.Tools.CCT.Data.Templates.XML_HelpBoxItem hlpItem = xmlCurveTemplateSection.HelpInfoBoxes.GetHelpBox(item.HelpBoxId);
                    foreach (Studio.Tools.CCT.Data.Templates.XML_TranslationItem elTxt in hlpItem.Translations)
                    {
                        AddElemToDictionary(template.HelpBoxes, elTxt.Id/*language*/, elTxt.TextsAsString(Environment.NewLine));
                    }

                    this.Templates.Add(template);
                }

            }
            catch (Exception)
            {
                return -2;
            }

            return 0;
        }

        /// <summary>
        /// Uses Add, so a second entry for the same language throws ArgumentException instead of
        /// overwriting the first.
        /// </summary>
        private void AddElemToDictionary(Dictionary<string, string> dictionary, string key, string value)
        {
            if (dictionary == null)
            {
                return;
            }

            dictionary.Add(key, value);
        }

        /// <summary>
        /// Returns null for a null or empty path and for any failure while opening, reading or
        /// deserializing the file.
        /// </summary>
        private Studio.Tools.CCT.Data.Templates.XML_CurveTemplates ReadTemplateFromXmlFile(string templateFilePath)
        {
            if (string.IsNullOrEmpty(templateFilePath))
            {
                return null;
            }

            Studio.Tools.CCT.Data.Templates.XML_CurveTemplates xmlEntity = null;

            try
            {
                XmlSerializer xmlSerializer = new XmlSerializer(typeof(Studio.Tools.CCT.Data.Templates.XML_CurveTemplates));

                // DOCTYPE declarations are skipped and no resolver is set, so the parser does not
                // fetch external resources named in the file.
                XmlReaderSettings readerSettings = new XmlReaderSettings();
                readerSettings.DtdProcessing = DtdProcessing.Ignore;
                readerSettings.XmlResolver = null;

                using (FileStream fileStream = new FileStream(templateFilePath, FileMode.Open, FileAccess.Read))
                using (XmlReader xmlReader = XmlReader.Create(fileStream, readerSettings))
                {
                    xmlEntity = xmlSerializer.Deserialize(xmlReader) as Studio.Tools.CCT.Data.Templates.XML_CurveTemplates;
                }
            }
            catch (Exception)
            {
                xmlEntity = null;
            }

            return xmlEntity;
        }

        /// <summary>
        /// Compares with each template's Name in the current language (or its en-GB fallback) using
        /// case-sensitive ordinal Equals; returns the first match or null.
        /// </summary>
        internal Template GetTemplateByName(string model)
        {
            foreach (Template template in this.Templates)
            {
                if (template.Name.Equals(model))
                {
                    return template;
                }
            }

            return null;
        }

        /// <summary>
        /// Matches Id exactly and returns the first match or null. A template with a null Id throws
        /// inside the loop; the exception is caught and the search ends with null.
        /// </summary>
        internal Template GetTemplateByVersion(string version)
        {
            try
            {
                foreach (Template template in this.Templates)
                {
                    if (template.Id.Equals(version))
                    {
                        return template;
                    }
                }
            }
            catch (Exception)
            {

            }

            return null;
        }

        #endregion
    }

    /// <summary>
    /// One template: translated names and help texts keyed by language id, plus the curve
    /// definition that shares its id.
    /// </summary>
    public class Template
    {
        #region Fields

        public const string DefaultLanguage = "en-GB";

        Dictionary<string, string> mNames;
        Studio.Tools.CCT.Data.Templates.XML_CurveDefinitionItem mCurveDefinition;
        Dictionary<string, string> mHelpBoxes;

        #endregion
        #region Properties

        public Dictionary<string, string> Names
        {
            get
            {
                return mNames;
            }
            set
            {
                mNames = value;
            }
        }
        public Studio.Tools.CCT.Data.Templates.XML_CurveDefinitionItem CurveDefinition
        {
            get
            {
                return mCurveDefinition;
            }
            set
            {
                mCurveDefinition = value;
            }
        }

        public Dictionary<string, string> HelpBoxes
        {
            get
            {
                return mHelpBoxes;
            }
            set
            {
                mHelpBoxes = value;
            }
        }

        /// <summary>
        /// A range whose start lies above its end is reported as reset, any other range (equal ends
        /// included) as operate, and no definition as unknown. Example: start 10, end 1 gives
        /// reset.
        /// </summary>
        public eCurveCharacteristicType CurveCharacteristicType
        {
            get
            {
                if (mCurveDefinition == null)
                {
                    return eCurveCharacteristicType.eUnknown;
                }

                double currentStart = mCurveDefinition.CurrentRange.Start;
                double currentEnd = mCurveDefinition.CurrentRange.End;

                if (currentStart > currentEnd)
                {
                    return eCurveCharacteristicType.eReset;
                }

                return eCurveCharacteristicType.eOperate;
            }
        }

        #endregion

        public Template()
        {
            mNames = new Dictionary<string, string>();
            mHelpBoxes = new Dictionary<string, string>();
        }

        /// <summary>
        /// Follows the current language, so the same template can report a different name after a
        /// language change; GetTemplateByName relies on this.
        /// </summary>
        public string Name
        {
            get
            {
                return GetTemplateName(UserCurveTool.Languages.LanguageResources.Language);
            }
        }


        public string HelpBox
        {
            get
            {
                return GetHelpBox(UserCurveTool.Languages.LanguageResources.Language);
            }
        }

        private string GetTemplateName(string lang)
        {
            return GetValueFromDictionary(Names, lang);
        }

        private string GetHelpBox(string lang)
        {
            return GetValueFromDictionary(mHelpBoxes, lang);
        }

        /// <summary>
        /// Tries the requested language, then en-GB, then returns an empty string; a null
        /// dictionary also gives an empty string.
        /// </summary>
        private string GetValueFromDictionary(Dictionary<string, string> dict, string lang)
        {
            if (dict == null)
            {
                return string.Empty;
            }

            string result = string.Empty;

            if (dict.TryGetValue(lang, out result))
            {
                return result;
            }

            if (dict.TryGetValue(DefaultLanguage, out result))
            {
                return result;
            }

            return string.Empty;
        }

        string mId;

        public string Id
        {
            get
            {
                return mId;
            }
            set
            {
                mId = value;
            }
        }
    }
}

/*
 * Holds the application's current language and the resource manager that serves translated
 * strings. The static constructor scans the startup folder for culture subfolders with satellite
 * assemblies and records each usable one. The Manager property builds the resource manager lazily,
 * defaulting to en-GB. SetupLanguage falls back to an available language when the chosen one has
 * no pack. Setting Language rebuilds the manager at once, under the same lock that guards lazy
 * creation.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Reflection;
using System.Resources;
using System.Threading;
using System.Windows.Forms;

namespace UserCurveTool.Languages
{
    public static class LanguageResources
    {
        /// <summary>
        /// Maps a culture folder name such as en-GB to the language's native name, read from its
        /// LanguageNameNative resource.
        /// </summary>
        private static readonly Dictionary<string, string> mAvailableLanguages = new Dictionary<string, string>();
        private static readonly object lockRM;
        private static string mLanguage = string.Empty;
        private static CultureInfo mCultureInfo;
        private static StudioResourceManager mResourceManager = null;

        static LanguageResources()
        {
            lockRM = typeof(LanguageResources);
            CheckAvailableLanguages();
        }

        public static Dictionary<string, string> AvailableLanguages => mAvailableLanguages;

        /// <summary>
        /// Created on first read; later reads return the manager from the last SetupLanguage call,
        /// which stays null if setup failed before any manager was built.
        /// </summary>
        public static StudioResourceManager Manager
        {
            get
            {
                lock (lockRM)
                {
                    if (mResourceManager == null)
                    {
                        if (string.IsNullOrEmpty(mLanguage))
                        {
                            mLanguage = "en-GB"; //default language
                        }

                        SetupLanguage();
                    }
                }

                return mResourceManager;
            }
        }

        public static string Language
        {
            get => mLanguage;
            set => SetLanguage(value);
        }

        /// <summary>
        /// Assigning this only replaces the stored culture; it neither rebuilds the resource
        /// manager nor changes the thread culture.
        /// </summary>
        public static CultureInfo LanguageInfo
        {
            get => mCultureInfo;
            set => mCultureInfo = value;
        }

        /// <summary>
        /// When no manager could be built, returns an error text containing the key instead of
        /// throwing.
        /// </summary>
        public static string GetString(string name)
        {
            if (Manager == null)
            {
                return string.Format(CultureInfo.InvariantCulture, "Translation error: {0}", name);
            }

            return Manager.GetString(name);
        }

        /// <summary>
        /// Check language folders to see which languages are available
        /// </summary>
        private static void CheckAvailableLanguages()
        {
            mAvailableLanguages.Clear();

            var path = Application.StartupPath;

            var resBaseFileName = string.Format("{0}.resources.dll", Assembly.GetEntryAssembly().GetName().Name);
            var langPath = new DirectoryInfo(path);
            // Only subfolders whose names contain a hyphen are considered, and of those only the
            // ones holding the entry assembly's satellite DLL.
            var langPaths = langPath.GetDirectories("*-*");
            foreach (var dir in langPaths)
            {
                if (File.Exists(Path.Combine(dir.FullName, resBaseFileName)))
                {
                    // Add a language to our list of available languages.
                    ResourceManager rm = null;
                    // A folder name that is not a valid culture, or a satellite assembly that
                    // cannot be loaded, leaves rm null and the folder is skipped.
                    try
                    {
                        var cultInfo = new CultureInfo(dir.Name);
                        rm = new ResourceManager("language." + dir.Name, Assembly.GetEntryAssembly().GetSatelliteAssembly(cultInfo));
                    }
                    catch (Exception)
                    {
                    }

                    if (rm != null)
                    {
                        string defaultLangName;
                        try
                        {
                            // Reading one known key checks that the satellite holds this
                            // language's resource set.
                            defaultLangName = rm.GetString("LanguageNameNative");
                        }
                        catch (MissingManifestResourceException)
                        {
                            // The satellite assembly lacks the language's resources: no pack.
                            continue;
                        }
                        mAvailableLanguages.Add(dir.Name, defaultLangName);
                    }
                }
                else
                {
                    var message = string.Format("No language resources in {0} folder!", dir.Name);
                }
            }
        }


        private static void SetupLanguage()
        {
            try
            {
                // An unknown language falls back to the first key in the dictionary's enumeration
                // order; with no languages found, keys[0] throws and control ends in the error
                // branch below.
                if (!mAvailableLanguages.ContainsKey(mLanguage))
                {
                    var keys = new string[mAvailableLanguages.Keys.Count];
                    mAvailableLanguages.Keys.CopyTo(keys, 0);
                    mLanguage = keys[0];
                }

                mCultureInfo = new CultureInfo(mLanguage);
                if (mCultureInfo != null)
                {
                    // Sets the culture only on the calling thread, which affects number and date
                    // formatting there.
                    Thread.CurrentThread.CurrentCulture = mCultureInfo;
                    var assembly = Assembly.GetEntryAssembly();
                    if (assembly != null)
                    {
                        var resourcesAssembly = assembly.GetSatelliteAssembly(mCultureInfo);
                        mResourceManager = new StudioResourceManager("language." + mLanguage, resourcesAssembly);
                    }
                }
            }
            catch (Exception)
            {
                // Zero means no special options; right-to-left options are added only when the
                // current UI culture reads right to left.
                var messageOpt = (MessageBoxOptions)0;
                if (CultureInfo.CurrentUICulture.TextInfo.IsRightToLeft)
                {
                    messageOpt = MessageBoxOptions.RightAlign | MessageBoxOptions.RtlReading;
                }

                MessageBox.Show("Cannot setup language. Please reinstall application.", "Fatal Error", MessageBoxButtons.OK, MessageBoxIcon.Hand, MessageBoxDefaultButton.Button1, messageOpt);
                Application.Exit();
            }
        }

        /// <summary>
        /// Ignores null, empty or unchanged values; otherwise stores the value unchecked and
        /// rebuilds the manager, relying on SetupLanguage's fallback for names with no pack.
        /// </summary>
        private static void SetLanguage(string lang)
        {
            if (string.IsNullOrEmpty(lang))
            {
                return;
            }

            if (mLanguage.Equals(lang))
            {
                return;
            }

            lock (lockRM)
            {
                mLanguage = lang;
                SetupLanguage();
            }
        }
    }
}

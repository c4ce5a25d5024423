/*
 * One translated text block, a language id with its Text elements, used for both template names
 * and help boxes; TextsAsString joins the texts into one string.
 */
#region Using

using System.Collections.Generic;
using System.Xml.Serialization;

#endregion

namespace Studio.Tools.CCT.Data.Templates
{
    public class XML_TranslationsCollection : List<XML_TranslationItem>
    {
    }

    /// <summary>
    /// Language.
    /// </summary>
    public class XML_TranslationItem
    {
        #region Fields

        string mId;
        List<string> mTexts;

        #endregion

        #region Properties

        /// <summary>
        /// Becomes the dictionary key in Template, so it has to match the keys Template looks up,
        /// such as "en-GB".
        /// </summary>
        [XmlAttribute("id")]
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

        [XmlElement("Text")]
        public List<string> Texts
        {
            get
            {
                return mTexts;
            }
            set
            {
                mTexts = value;
            }
        }

        /// <summary>
        /// Joins Texts with the delimiter between items and none after the last; a null or empty
        /// delimiter joins them with no gap. Example: ["a","b","c"] with " " gives "a b c", and one
        /// item returns itself. An empty list makes Texts[Texts.Count - 1] throw
        /// ArgumentOutOfRangeException, and a null list throws NullReferenceException.
        /// </summary>
        public string TextsAsString(string delimiter)
        {
            if (string.IsNullOrEmpty(delimiter))
            {
                delimiter = string.Empty;
            }
            string result = string.Empty;
            for (int i = 0; i < Texts.Count - 1; i++)
            {
                result += string.Format("{0}{1}", Texts[i], delimiter);
            }
            result += Texts[Texts.Count - 1];

            return result;
        }

        #endregion
    }
}

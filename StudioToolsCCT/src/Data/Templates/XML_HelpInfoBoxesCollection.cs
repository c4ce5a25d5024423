/*
 * Help-box section of a template file: a list of help boxes, each with an id and per-language text
 * blocks, looked up through the hlp attribute of a template entry.
 */
#region Using

using System;
using System.Collections.Generic;
using System.Xml.Serialization;

#endregion

namespace Studio.Tools.CCT.Data.Templates
{
    public class XML_HelpInfoBoxesCollection : List<XML_HelpBoxItem>
    {
        /// <summary>
        /// Returns the first box whose id equals the given one, or null. A box without an id
        /// attribute makes Equals throw NullReferenceException.
        /// </summary>
        internal XML_HelpBoxItem GetHelpBox(string id)
        {
            foreach (XML_HelpBoxItem element in this)
            {
                if (element.HelpBoxId.Equals(id))
                {
                    return element;
                }
            }

            return null;
        }
    }

    public class XML_HelpBoxItem
    {
        #region Fields

        string mHelpBoxId;
        XML_TranslationsCollection mTranslations;

        #endregion

        #region Properties

        /// <summary>
        /// It corresponds with XML_TemplateItem.HelpBoxId
        /// </summary>
        [XmlAttribute("id")]
        public string HelpBoxId
        {
            get
            {
                return mHelpBoxId;
            }
            set
            {
                mHelpBoxId = value;
            }
        }

        /// <summary>
        /// Each lang element sits directly inside its Help_Box element.
        /// </summary>
        [XmlElement("lang")]
        public XML_TranslationsCollection Translations
        {
            get
            {
                return mTranslations;
            }
            set
            {
                mTranslations = value;
            }
        }

        #endregion
    }
}

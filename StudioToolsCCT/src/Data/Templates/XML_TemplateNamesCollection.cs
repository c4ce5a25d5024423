/*
 * Template-name section of a template file: each Template element has an id, a hlp reference to a
 * help box, and lang children holding the translated names. The collection class adds no members
 * to List.
 */
#region Using

using System.Collections.Generic;
using System.Xml.Serialization;

#endregion

namespace Studio.Tools.CCT.Data.Templates
{
    public class XML_TemplateNamesCollection : List<XML_TemplateItem>
    {
    }

    public class XML_TemplateItem
    {
        #region Fields

        string mId;
        string mHelpBoxId;
        XML_TranslationsCollection mNamesCollection;

        #endregion

        #region Properties

        /// <summary>
        /// It's is CombinedKey from Model and HWVersion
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


        /// <summary>
        /// Has to match a Help_Box id; when none matches, AddXmlStructureToTemplatesCollection
        /// fails the whole file.
        /// </summary>
        [XmlAttribute("hlp")]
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

        [XmlElement("lang")]
        public XML_TranslationsCollection NamesCollection
        {
            get
            {
                return mNamesCollection;
            }
            set
            {
                mNamesCollection = value;
            }
        }

        #endregion
    }
}

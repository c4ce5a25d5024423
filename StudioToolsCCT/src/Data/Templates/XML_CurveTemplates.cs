/*
 * Root object for one template file: a Curve_Templates element with three list sections,
 * Template_Names of Template items, CurveDefinitions of CurveDef items and Help_Info_Boxes of
 * Help_Box items. TemplateAdapter_MultiLang reads one such object per file and joins the three
 * lists by id.
 */
#region Using

using System.Xml.Serialization;

#endregion

namespace Studio.Tools.CCT.Data.Templates
{
    [XmlRoot("Curve_Templates")]
    public class XML_CurveTemplates
    {
        /// <summary>
        /// Creates all three collections up front, so a section absent from the file leaves an
        /// empty list instead of null.
        /// </summary>
        public XML_CurveTemplates()
        {
            mTemplateNames = new XML_TemplateNamesCollection();
            mCurveDefinitions = new XML_CurveDefinitionsCollection();
            mHelpInfoBoxes = new XML_HelpInfoBoxesCollection();
        }

        #region Properties

        XML_TemplateNamesCollection mTemplateNames;

        [XmlArray("Template_Names")]
        [XmlArrayItem("Template")]
        public XML_TemplateNamesCollection TemplateNames
        {
            get
            {
                return this.mTemplateNames;
            }
            set
            {
                this.mTemplateNames = value;
            }
        }

        XML_CurveDefinitionsCollection mCurveDefinitions;

        [XmlArrayItem("CurveDef")]
        [XmlArray("CurveDefinitions")]
        public XML_CurveDefinitionsCollection CurveDefinitions
        {
            get
            {
                return this.mCurveDefinitions;
            }
            set
            {
                this.mCurveDefinitions = value;
            }
        }

        XML_HelpInfoBoxesCollection mHelpInfoBoxes;

        [XmlArrayItem("Help_Box")]
        [XmlArray("Help_Info_Boxes")]
        public XML_HelpInfoBoxesCollection HelpInfoBoxes
        {
            get
            {
                return this.mHelpInfoBoxes;
            }
            set
            {
                this.mHelpInfoBoxes = value;
            }
        }

        #endregion
    }
}

/*
 * Classes that XmlSerializer fills from the CurveDefinitions section of a template file. Each
 * CurveDef element has an id, a Current_range element with start and end attributes, and a Points
 * element with a total_number attribute and repeated Range elements, each holding Istart and Iend
 * attributes and a numeric text value. TemplateAdapter_MultiLang finds a template's definition
 * through GetCurveDefinition, and Template compares the range ends to decide between reset and
 * operate.
 */
#region Using

using System;
using System.Collections.Generic;
using System.Xml.Serialization;

#endregion

namespace Studio.Tools.CCT.Data.Templates
{
    public class XML_CurveDefinitionsCollection : List<XML_CurveDefinitionItem>
    {
        /// <summary>
        /// Returns the first item whose Id equals templateId by ordinal string comparison, or null;
        /// later items with the same id are never returned.
        /// </summary>
        internal XML_CurveDefinitionItem GetCurveDefinition(string templateId)
        {
            foreach (XML_CurveDefinitionItem item in this)
            {
                if (item.Id == templateId)
                {
                    return item;
                }
            }

            return null;
        }
    }

    public class XML_CurveDefinitionItem
    {
        #region Fields

        XML_CurrentRangeItem mCurrentRange;
        /// <summary>
        /// Backs the Points property and holds the whole list of Range elements, not one range.
        /// </summary>
        Xml_PointsCollection mRanges;
        string mId;

        #endregion

        #region Properties

        /// <summary>
        /// It corresponds with Template.Id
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


        [XmlElement("Current_range")]
        public XML_CurrentRangeItem CurrentRange
        {
            get
            {
                return mCurrentRange;
            }
            set
            {
                mCurrentRange = value;
            }
        }

        /// <summary>
        /// Mandatory item
        /// </summary>
        [XmlElement("Points")]
        public Xml_PointsCollection Points
        {
            get
            {
                return mRanges;
            }
            set
            {
                mRanges = value;
            }
        }

        #endregion

        #region CTORS

        /// <summary>
        /// The parameterless constructor is the one XmlSerializer uses. It starts with a 0 to 0
        /// range, an empty points object and an empty id, so a CurveDef without Current_range keeps
        /// both ends at 0, which Template reports as operate.
        /// </summary>
        public XML_CurveDefinitionItem()
        {
            mCurrentRange = new XML_CurrentRangeItem();
            mRanges = new Xml_PointsCollection();
            mId = string.Empty;
        }

        /// <summary>
        /// Stores the given objects as they are; nothing here checks them for null.
        /// </summary>
        public XML_CurveDefinitionItem(XML_CurrentRangeItem range, Xml_PointsCollection pts, string Id)
        {
            mCurrentRange = range;
            mRanges = pts;
            mId = Id;
        }

        #endregion
    }

    public class XML_CurrentRangeItem
    {
        #region Fields

        double mStart;
        double mEnd;

        #endregion

        #region Properties

        [XmlAttribute("start")]
        public double Start
        {
            get
            {
                return mStart;
            }
            set
            {
                mStart = value;
            }
        }
        [XmlAttribute("end")]
        public double End
        {
            get
            {
                return mEnd;
            }
            set
            {
                mEnd = value;
            }
        }

        #endregion

        public XML_CurrentRangeItem(double start, double end)
        {
            mStart = start;
            mEnd = end;
        }

        /// <summary>
        /// Both ends default to 0 when the element leaves them out.
        /// </summary>
        public XML_CurrentRangeItem()
            : this(0, 0)
        { }
    }

    public class Xml_PointsCollection
    {
        #region Fields

        int mTotalNumberOfPoints;

        #endregion

        /// <summary>
        /// Range elements sit directly inside Points, with no wrapping list element.
        /// </summary>
        [XmlElement("Range")]
        public List<Xml_RangeItem> Ranges;

        #region Properties

        /// <summary>
        /// Read from the attribute; nothing shown compares it with the number of Range elements.
        /// </summary>
        [XmlAttribute("total_number")]
        public int TotalNumberOfPoints
        {
            get
            {
                return mTotalNumberOfPoints;
            }
            set
            {
                mTotalNumberOfPoints = value;
            }
        }

        #endregion
    }

    public class Xml_RangeItem
    {
        #region Fields

        double mIstart;
        double mIend;
        double mValue;

        #endregion

        #region Properties

        [XmlAttribute("Istart")]
        public double Istart
        {
            get
            {
                return mIstart;
            }
            set
            {
                mIstart = value;
            }
        }

        [XmlAttribute("Iend")]
        public double Iend
        {
            get
            {
                return mIend;
            }
            set
            {
                mIend = value;
            }
        }

        /// <summary>
        /// The element's text content is the value, parsed in XML number format with a dot as
        /// decimal mark, e.g. &lt;Range Istart="1" Iend="2"&gt;0.5&lt;/Range&gt;.
        /// </summary>
        [XmlText]
        public double Value
        {
            get
            {
                return mValue;
            }
            set
            {
                mValue = value;
            }
        }

        #endregion
    }
}

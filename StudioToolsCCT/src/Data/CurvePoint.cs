/*
 * A plot point with X, Y and a text tag, ordered by X and then by the tag read as an integer.
 * CurveDocument gives generated points their running index as tag and sorts them with this
 * ordering, so points with equal X keep their generation order.
 */
using System;

namespace Studio.Tools.CCT.Data
{
    public class CurvePoint
        : IComparable<CurvePoint>
    {
        #region attributes
        private double mX;
        private double mY;
        private string mTag;
        #endregion

        #region constructors
        public CurvePoint(double x, double y, string tag)
        {
            X = x;
            Y = y;
            Tag = tag;
        }

        /// <summary>
        /// Stores the integer as its decimal text, which CompareIndexTo parses back.
        /// </summary>
        public CurvePoint(double x, double y, int tag)
            : this(x, y, tag.ToString())
        {
            
        }

        #endregion

        #region properties
        public double X
        {
            get
            {
                return mX;
            }
            set
            {
                mX = value;
            }
        }

        public double Y
        {
            get
            {
                return mY;
            }
            set
            {
                mY = value;
            }
        }

        public string Tag
        {
            get
            {
                return mTag;
            }
            set
            {
                mTag = value;
            }
        }

        #endregion

        #region methods
        /// <summary>
        /// If either X is NaN, neither test holds and 1 is returned. Ties on X go to the tags, so
        /// (2.0, "10") sorts after (2.0, "9"), unlike a plain string order.
        /// </summary>
        public int CompareTo(CurvePoint Cp)
        {
            if (this.X < Cp.X)
            {
                return -1;
            }
            else if (this.X == Cp.X)
            {
                return CompareIndexTo(Cp.Tag);
            }
            else
            {
                return 1;
            }
        }

        private int CompareIndexTo(string indexAsString)
        {
            int thisIdx=0;
            int cpIdx=0;

            // A tag that is not integer text makes any tie on X throw, which aborts the sort. A
            // null tag reads as 0.
            try
            {
                thisIdx = Convert.ToInt32(Tag);
                cpIdx = Convert.ToInt32(indexAsString);
            }
            catch(Exception)
            {
                throw new Exception(String.Format("Invalid this or Cp object index format. "
                                                  +"Conversion failed.\nthis.Tag = '{0}'\nCp.Tag = '{1}'",
                                                  Tag,
                                                  indexAsString));    
            }

            if (thisIdx < cpIdx)
            {
                return -1;
            }
            else if (thisIdx > cpIdx)
            {
                return 1;
            }

            return 0;
        }
        #endregion
    }
}

/*
 * Event data naming a curve and a point index, with a lookup that resolves the index against the
 * curve's current points.
 */
using System;
using System.Linq;

namespace Studio.Tools.CCT.Data
{
    public class CurvePointDoubleClickedEventArgs : EventArgs
    {
        private Curve mCurve;
        private int mPointIdx;
        public CurvePointDoubleClickedEventArgs(Curve cv, int idx)
        {
            mCurve = cv;
            mPointIdx = idx;
        }

        public Curve CurveClicked
        {
            get
            {
                return mCurve;
            }
        }

        public int PointIdx
        {
            get
            {
                return mPointIdx;
            }
        }

        public CurvePoint PointClicked
        {
            get
            {
                // The range is checked when the property is read, so an index past the end, such
                // as 5 on a five-point curve, gives null instead of throwing.
                if (CurveClicked == null || mPointIdx < 0 || mPointIdx >= CurveClicked.Points.Count)
                {
                    return null;
                }
                return CurveClicked.Points[mPointIdx];
            }
        }
    }
}

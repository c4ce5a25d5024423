/*
 * Pairs a curve with an eCurveUpdateMode for the CurveUpdate event. CurveDocument.RaiseCurveUpdate
 * returns early on a null curve, so every instance it builds holds a curve.
 */
using System;

namespace Studio.Tools.CCT.Data
{
    public class CurveUpdateEventArgs : EventArgs
    {
        private Curve mUpdateCurve;
        private eCurveUpdateMode mMode;
        public CurveUpdateEventArgs(Curve updateCurve, eCurveUpdateMode updateMode)
        {
            mUpdateCurve = updateCurve;
            mMode = updateMode;
        }

        public Curve UpdateCurve
        {
            get
            {
                return this.mUpdateCurve;
            }
        }
        public eCurveUpdateMode Mode
        {
            get
            {
                return this.mMode;
            }
        }
    }
}

/*
 * Data of CurveListChange: the curve involved and the kind of change, given as eAdd, eRemove,
 * eModify, eShowPoints, eShowView or eCurveColorChanged. For eRemove, the curve has already left
 * CurvesList.
 */
using System;

namespace Studio.Tools.CCT.Data
{
    public class CurvesListChangedEventArgs : EventArgs
    {
        private Curve mChangedCurve;
        private eChangeMode mMode;
        public CurvesListChangedEventArgs(Curve changedCurve, eChangeMode changeMode)
        {
            mChangedCurve = changedCurve;
            mMode = changeMode;
        }

        public Curve ChangedCurve
        {
            get
            {
                return this.mChangedCurve;
            }
        }
	
        public eChangeMode ChangedMode
        {
            get
            {
                return this.mMode;
            }
        }
    }
}

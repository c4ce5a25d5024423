/*
 * Holds one curve as the data of an event; it is set at construction and read through
 * ChangedCurve.
 */
using System;

namespace Studio.Tools.CCT.Data
{
    public class CurveShowingChangedEventArgs : EventArgs
    {
        private Curve mChangedCurve;
        public CurveShowingChangedEventArgs(Curve changedCurve)
        {
            mChangedCurve = changedCurve;
        }

        public Curve ChangedCurve
        {
            get
            {
                return mChangedCurve;
            }
        }
    }
}

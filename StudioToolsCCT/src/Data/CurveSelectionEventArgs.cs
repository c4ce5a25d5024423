/*
 * Carries the curve that CurveDocument.CurrentSelection switched to; it is null when the selection
 * is cleared.
 */
using System;

namespace Studio.Tools.CCT.Data
{
    public class CurveSelectionEventArgs : EventArgs
    {
        private Curve mSelectedCurve;
        public CurveSelectionEventArgs(Curve selectedCurve)
        {
            mSelectedCurve = selectedCurve;
        }

        public Curve SelectedCurve
        {
            get
            {
                return this.mSelectedCurve;
            }
        }
    }
}

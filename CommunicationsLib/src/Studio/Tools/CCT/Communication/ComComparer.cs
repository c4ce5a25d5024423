/*
 * Orders objects by their ToString text, putting shorter text first and comparing equal-length
 * text as strings, so "COM2" sorts before "COM10". A null argument throws ArgumentNullException.
 */
using System;
using System.Collections;
using System.Collections.Generic;

namespace Studio.Tools.CCT.Communication
{
    public class ComComparer : IComparer
    {
        public int Compare(object x, object y)
        {
            if (x == null || y == null)
            {
                throw new ArgumentNullException();
            }
            else
            {
                string strX = x.ToString();
                string strY = y.ToString();

                if (strX.Length < strY.Length)
                    return -1;

                if (strX.Length > strY.Length)
                    return 1;

                return strX.CompareTo(strY);
            }
        }
    }
}

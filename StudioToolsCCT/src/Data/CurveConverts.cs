/*
 * Converts loosely typed values, such as DataRow cells, to double, and returns 0 for null or
 * DBNull. A static flag remembers which number format last worked. Every caller shares that flag,
 * so a failed parse also switches the format for later calls.
 */
using System;
using System.Globalization;

namespace Studio.Tools.CCT.Data
{
    public class CurveConverts
    {
        private static NumberFormatInfo dotProvider = new NumberFormatInfo();
        /// <summary>
        /// False reads with the current culture. True reads with dot decimals and space grouping.
        /// </summary>
        private static bool useDot = false;
        static CurveConverts()
        {
            dotProvider.NumberDecimalSeparator = ".";
            dotProvider.NumberGroupSeparator = " ";
            dotProvider.NumberGroupSizes = new int [] { 3 };
        }

        public static double ToDouble(Object value)
        {
            double ret = 0;
            
            if (value != null && value != DBNull.Value)
            {
                try
                {
                    if (useDot)
                    {
                        ret = Convert.ToDouble(value, dotProvider);
                    }
                    else
                    {
                        // Text is read without group separators, so a dot-decimal value is not
                        // taken as thousands where the culture groups with a dot.
                        ret = value is string ? double.Parse((string)value, NumberStyles.Float) : Convert.ToDouble(value);
                    }
                }
                catch
                {
                    // Retries once in the other format and keeps that format for later calls. If
                    // the retry also fails, the exception reaches the caller. For example, "1.5"
                    // under a comma-decimal culture fails, then reads as 1.5 and sets useDot.
                    if (useDot)
                    {
                        ret = Convert.ToDouble(value);
                        useDot = false;
                    }
                    else
                    {
                        ret = Convert.ToDouble(value, dotProvider);
                        useDot = true;
                    }
                }
            }
            
            return ret;
        }
    }
}

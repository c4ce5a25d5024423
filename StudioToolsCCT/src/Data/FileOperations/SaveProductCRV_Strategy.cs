/*
 * Writes a curve in two passes over the same file. First a text header of labelled lines, built
 * from the Abstracts.SaveCurveCSV constants, is written with a StreamWriter that overwrites the
 * file and ends with the CONTROL_Z marker. Then the file is reopened in append mode and a binary
 * block follows: the language version, the template and formula names as produced by
 * Curve.ConvertToByteArray, the point count, one 32-bit value per sorted point, and a 16-bit CRC.
 * Every binary byte written before the CRC is also collected in a list, so the CRC covers exactly
 * that data. Returns 0, -1 for missing input, or -2 on any failure.
 */
#region Using

using System;
using System.Collections.Generic;
using System.IO;
using System.Text;

#endregion

namespace Studio.Tools.CCT.Data.FileOperations
{
    public class SaveProductCRV_Strategy : Interfaces.ISaveCurveStrategy
    {
        #region Methods

        public int SaveCurve(Curve cv)
        {
            if (cv == null)
            {
                return -1;
            }

            string strFullPath = cv.FilePath;
            if (string.IsNullOrEmpty(strFullPath))
            {
                return -1;
            }

            BinaryWriter bw = null;
            FileStream fs = null;
            Encoding encodeUTF8 = Curve.Encoding_CrvFile;


            try
            {
                #region Save Header - enclosure

                // The using block closes this writer before the FileStream below opens the same
                // path, so the two never hold the file at once.
                using (StreamWriter sw = new StreamWriter(strFullPath, false /* do not append !!! */, encodeUTF8))
                {
                    // Line endings come from the shared constant instead of the platform default.
                    sw.NewLine = Abstracts.SaveCurveCSV.NEW_LINE;
                    sw.WriteLine(Abstracts.SaveCurveCSV.APP + cv.App);

                    string typeForSend = string.Empty;
                    // A curve created by sending stores TypeForSend on the TYPE line; any other
                    // curve stores Type.
                    if (cv.CreationMethod == Curve.CurveCreationMethod.BySend)
                    {
                        typeForSend = cv.TypeForSend;
                    }
                    else
                    {
                        typeForSend = cv.Type;
                    }

                    sw.WriteLine(Abstracts.SaveCurveCSV.TYPE + typeForSend);
                    sw.WriteLine(Abstracts.SaveCurveCSV.FORMAT + cv.Format);
                    sw.WriteLine(Abstracts.SaveCurveCSV.MODEL + cv.Model);
                    sw.WriteLine(Abstracts.SaveCurveCSV.VERSION + cv.Version);
                    sw.WriteLine(Abstracts.SaveCurveCSV.DOMAIN + cv.Domain);
                    sw.WriteLine(Abstracts.SaveCurveCSV.SUBDOMAIN + cv.SubDomain.ToString());

                    string curveName = string.Empty; // two modes - send case and load case;
                    // The same split applies to the reference line: a sent curve uses
                    // NameLowFormatedAsLowHigh, any other NameLowHighFormated.
                    if (cv.CreationMethod == Curve.CurveCreationMethod.BySend)
                    {
                        curveName = cv.NameLowFormatedAsLowHigh;
                    }
                    else
                    {
                        curveName = cv.NameLowHighFormated;
                    }
                    sw.WriteLine(Abstracts.SaveCurveCSV.REFERENCE + curveName);
                    sw.WriteLine(Abstracts.SaveCurveCSV.DESCRIPTION + cv.Description);
                    sw.WriteLine(Abstracts.SaveCurveCSV.BLANC_RECORD);
                    // Write, not WriteLine, so no line break follows the marker and the binary
                    // block starts right after it.
                    sw.Write(Abstracts.SaveCurveCSV.CONTROL_Z);

                }



                #endregion

                #region Save data - append mode!!!

                // Append mode places the binary block after the text header that was just written
                // and closed.
                fs = new FileStream(strFullPath, FileMode.Append, FileAccess.Write);
                bw = new BinaryWriter(fs, encodeUTF8);

                List<byte> byteArray = new List<byte>();

                byte[] byteArr = null;

                // BitConverter uses the host's byte order; on big-endian hosts the bytes pass
                // through ReverseByteTable before writing. The same step repeats for the count,
                // each point and the CRC.
                byteArr = BitConverter.GetBytes(Curve.LanguageVersion);

                if (BitConverter.IsLittleEndian == false)
                {
                    byteArr = CRC16Support.ReverseByteTable(byteArr);
                }

                bw.Write(byteArr);
                // Each write is paired with AddToByteArray so the CRC input matches what went into
                // the file.
                AddToByteArray(byteArr, byteArray);

                byte[] textArr = Curve.ConvertToByteArray(cv.TemplateNameFormated);
                bw.Write(textArr);
                AddToByteArray(textArr, byteArray);

                textArr = Curve.ConvertToByteArray(cv.FormulaName);
                bw.Write(textArr);
                AddToByteArray(textArr, byteArray);

                // Counted before sorting. A null Points list throws here and gives -2 after the
                // text header is already on disk.
                uint pointNum = (uint)cv.Points.Count;
                byteArr = BitConverter.GetBytes(pointNum);

                if (BitConverter.IsLittleEndian == false)
                {
                    byteArr = CRC16Support.ReverseByteTable(byteArr);
                }

                bw.Write(byteArr);
                AddToByteArray(byteArr, byteArray);

                // Numerator for each stored value: a point is saved as Int32.MaxValue divided by
                // Y·1000, rounded by Convert.ToUInt32 to the nearest integer with ties to even.
                // Example: Y = 2 gives 2147483647 / 2000 = 1073741.82, stored as 1073742.
                double yDouble = Int32.MaxValue;
                cv.Points.Sort();

                foreach (CurvePoint pt in cv.Points)
                {
                    double val = 0;
                    UInt32 yValue = 0;

                    try
                    {
                        val = pt.Y * 1000;
                    }
                    catch (Exception)
                    {
                        val = double.MaxValue;
                    }

                    // Infinite Y is stored as 0. A Y of zero, NaN, a positive Y below about 0.0005
                    // (quotient above UInt32.MaxValue) or a negative Y above about -4.3 million
                    // makes Convert.ToUInt32 throw, and the point is stored as UInt32.MaxValue; a
                    // Y beyond ±4.3 million rounds to 0.
                    if (pt.Y == double.PositiveInfinity || pt.Y == double.NegativeInfinity)
                    {
                        yValue = 0;
                    }
                    else
                    {
                        try
                        {
                            yValue = Convert.ToUInt32(yDouble / val);
                        }
                        catch (Exception)
                        {
                            yValue = UInt32.MaxValue;
                        }
                    }

                    byteArr = BitConverter.GetBytes(yValue);

                    if (BitConverter.IsLittleEndian == false)
                    {
                        byteArr = CRC16Support.ReverseByteTable(byteArr);
                    }

                    bw.Write(byteArr);
                    AddToByteArray(byteArr, byteArray);
                }

                // Computed over the collected bytes from the language version through the last
                // point; the CRC itself is not part of its input.
                UInt16 crc16 = CRC16Support.GenerateCRC(byteArray.ToArray());

                byte[] crc16Arr = BitConverter.GetBytes(crc16);

                if (BitConverter.IsLittleEndian == false)
                {
                    crc16Arr = CRC16Support.ReverseByteTable(crc16Arr);
                }

                bw.Write(crc16Arr);
                #endregion


            }
            catch (Exception)
            {
                return -2;
            }
            finally
            {
                // Closing the BinaryWriter also closes fs beneath it, so the later Close on fs has
                // nothing left to do.
                if (bw != null)
                {
                    bw.Close();
                }
                if (fs != null)
                {
                    fs.Close();
                }
            }

            return 0;
        }

        /// <summary>
        /// Appends bytes in order to the list that later feeds the CRC. An exception, for example
        /// from a null array, goes to PrintException and is not rethrown.
        /// </summary>
        private void AddToByteArray(byte[] dataAsByte, List<byte> byteArray)
        {
            try
            {
                foreach (byte elem in dataAsByte)
                {
                    byteArray.Add(elem);
                }
            }
            catch (Exception e)
            {
                PrintException(e);
            }
        }

        /// <summary>
        /// Encodes the string with the given encoding, then appends it through the byte-array
        /// overload.
        /// </summary>
        private void AddToByteArray(string dataAsString, List<byte> dataArray, Encoding encoding)
        {
            try
            {
                byte[] newArr = encoding.GetBytes(dataAsString);
                AddToByteArray(newArr, dataArray);
            }
            catch (Exception e)
            {
                PrintException(e);
            }
        }

        private static void PrintException(Exception e)
        {
        }

        #endregion
    }
}

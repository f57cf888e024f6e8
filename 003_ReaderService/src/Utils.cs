/*
 * Converts between hex text and byte arrays: HexStringToBin parses two characters per byte, and
 * BinToHexString formats a byte range back as uppercase hex.
 */
using System;
using System.Security.Cryptography;
using System.Net.Sockets;

namespace ReaderService
{
    class Utils
    {
        /// <summary>
        /// 将字符串转换成16进制
        /// </summary>
        /// <param name="strData">字符串</param>
        /// <returns>返回16进制数组</returns>
        public static Byte[] HexStringToBin(String strData)
        {
            if (string.IsNullOrEmpty(strData))
            {
                throw (new Exception("The string is null or an empty string."));
            }

            int len = strData.Length;
            // Each byte needs exactly two hex digits, so an odd length such as 5 is rejected
            // before the array is allocated.
            if ((len % 2) != 0)
            {
                throw new Exception("The length of string is incorrect.");
            }
            Byte[] data = new Byte[len / 2];

            for (int i = 0; i < data.Length; i++)
            {
                try
                {
                    // Byte i comes from characters 2i and 2i+1; for "0A1F", i=1 reads "1F", which
                    // gives 31. A non-hex character makes Convert.ToByte throw.
                    data[i] = Convert.ToByte(strData.Substring(i * 2, 2), 16);
                }
                catch (Exception ex)
                {
                    throw ex;
                }
            }
            return data;
        }

        /// <summary>
        /// 将16进制数组转化成字符串
        /// </summary>
        /// <param name="dataHex">16进制数组</param>
        /// <param name="start">起始位置</param>
        /// <param name="len">长度</param>
        /// <returns></returns>
        public static string BinToHexString(byte[] dataHex, int start, int len)
        {
            // A zero-length range that starts at the array end is still rejected, because start
            // must index an existing byte.
            if (start >= dataHex.Length || start + len > dataHex.Length)
            {
                throw (new Exception("The index or length position is not within string."));
            }

            String strData = "";
            for (int i = start; i < start + len; i++)
            {
                try
                {
                    // X2 pads each byte to two uppercase digits, so 10 becomes "0A" and the result
                    // has 2*len characters.
                    strData += dataHex[i].ToString("X2");
                }
                catch (Exception e)
                {
                    throw e;
                }
            }
            return strData;
        }
    }
}

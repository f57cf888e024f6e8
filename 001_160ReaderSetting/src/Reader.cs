/*
 * Declares P/Invoke entry points into the native hc_icrf32.dll and adds static helpers for error
 * text and hex conversion. The IntPtr that hc_init returns is the icdev argument the other device
 * calls take, and hc_exit accepts it to end the session. Int16 status codes from those calls can
 * be turned into text with GetErrMsg.
 */
using System;
using System.Text;
using System.Runtime.InteropServices;

namespace _160ReaderSetting
{
    class Reader
    {
        /// <summary>
        /// hc_icrf32.dll 路径
        /// </summary>
        public const string dllPath = @"hc_icrf32.dll";

        #region Dll导入

        [DllImport(dllPath)]
        private static extern UInt16 getErrMsg(Int16 st, Int16 lg, byte[] byMsg);
        [DllImport(dllPath)]
        public static extern IntPtr hc_init(Int16 port, UInt32 baud);
        [DllImport(dllPath)]
        public static extern Int16 hc_exit(IntPtr icdev);
        [DllImport(dllPath)]
        public static extern Int16 srd_ver(IntPtr icdev, Int16 len, byte[] data_buffer);
        [DllImport(dllPath)]
        public static extern Int16 dv_beep(IntPtr icdev, Int16 time);
        [DllImport(dllPath)]
        public static extern Int16 swr_eeprom(IntPtr icdev, Int16 offset, Int16 len, byte[] data_buffer);
        [DllImport(dllPath)]
        public static extern Int16 srd_eeprom(IntPtr icdev, Int16 offset, Int16 len, byte[] data_buffer);
        [DllImport(dllPath)]
        public static extern Int16 asc_hex(string asc, byte[] hex, int pair_len);
        [DllImport(dllPath)]
        public static extern Int16 hex_asc(byte[] hex, StringBuilder asc, int length);
        [DllImport(dllPath)]
        public static extern Int16 uhf_TAG_PaPower_Set(IntPtr icdev, UInt16 papower);
        [DllImport(dllPath)]
        public static extern Int16 dv_convert(IntPtr icdev, byte rw, out byte rap, byte wap);
        [DllImport(dllPath)]
        public static extern Int16 read_magnetic_card(IntPtr icdev, byte timeout, out byte track1_len, byte[] track1_data, out byte track2_len, byte[] track2_data, out byte track3_len, byte[] track3_data);

        #endregion

        #region 公用函数

        /// <summary>
        /// 命令执行错误码转成文脚
        /// </summary>
        /// <param name="lan">执行命令时使用的语言</param>
        /// <param name="st">错误码</param>
        public static String GetErrMsg(Int16 lan, Int16 st)
        {
            // The native call fills this 128-byte buffer and returns the message length, and only
            // that many bytes are decoded with the system default encoding. The native function
            // takes the code first and the language second.
            byte[] reStr = new byte[128];
            UInt16 msglen = getErrMsg(st, lan, reStr);
            return Encoding.Default.GetString(reStr, 0, msglen);
        }
        /// <summary>
        /// 将string转成byte[],仅限十六进制
        /// </summary>
        public static byte[] HexStringToBin(string Data)
        {
            // Each byte needs two hex digits, so an odd-length string such as "ABC" gives null.
            if (Data.Length % 2 != 0)
                return null;
            // For example, "0A1F" gives a 2-byte array holding 0x0A and 0x1F.
            int index = 0; byte[] Mydata = new byte[Data.Length / 2];
            while (Data.Length > 0)
            {
                // A pair that is not valid hex, such as "G1", makes Convert.ToByte throw, and the
                // method then returns null.
                try
                {
                    Mydata[index] = Convert.ToByte(Data.Substring(0, 2), 16);
                }
                catch (Exception)
                { return null; }
                Mydata[index] = Convert.ToByte(Data.Substring(0, 2), 16);
                // Drops the pair just parsed. The loop stops once the string is empty, so an empty
                // input returns an empty array.
                Data = Data.Substring(2, Data.Length - 2);
                index++;
            }
            return Mydata;
        }
        /// <summary>
        /// 将byte[]转成string
        /// </summary>
        public static string BinToHexString(byte[] DataHex, int len)
        {
            string tmp = "";
            for (int i = 0; i < len; i++)
            {
                // "X2" writes each byte as two uppercase hex digits, so 10 becomes "0A". If len is
                // larger than the array, indexing throws, and a len of 0 returns "".
                tmp += DataHex[i].ToString("X2");
            }
            return tmp;
        }

        #endregion
    }
}

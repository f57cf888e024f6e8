using System;
using System.Text;

namespace ReaderService
{
    /// <summary>
    /// One method per WebSocket command of ReaderService.ParseCmdData. Each takes the frame's parameters in str,
    /// calls the Reader function its name names and returns that call's status; a result goes back in rStr.
    /// Numbers are decimal and byte data hex text; str[0] is the reader handle that ConnectReader returned; a
    /// result of several values joins them with '|', so each becomes a field of the reply frame.
    /// </summary>
    static partial class SmartReader
    {
        private static IntPtr Handle(string[] str)
        {
            return (IntPtr)Int32.Parse(str[0]);
        }

        #region 读写器

        public static IntPtr ConnectReader(string[] str)
        {
            return Reader.hc_init(Int16.Parse(str[0]), UInt32.Parse(str[1]));
        }

        public static short DisconnectReader(string[] str)
        {
            return Reader.hc_exit(Handle(str));
        }

        public static short ReadHardwareVersion(out string rStr, string[] str)
        {
            byte[] buf = new byte[18];
            short st = Reader.srd_ver(Handle(str), 18, buf);
            rStr = Encoding.Default.GetString(buf).Trim();
            return st;
        }

        public static short ReadProductSerialNumber(out string rStr, string[] str)
        {
            byte[] buf = new byte[10];
            short st = Reader.srd_snr(Handle(str), 10, buf);
            rStr = Utils.BinToHexString(buf, 0, buf.Length);
            return st;
        }

        public static short ReaderBeep(string[] str)
        {
            return Reader.dv_beep(Handle(str), Int16.Parse(str[1]));
        }

        public static short SetBaudRate(string[] str)
        {
            return Reader.set_baud(Handle(str), UInt32.Parse(str[1]));
        }

        public static short GetReaderStatus(out string rStr, string[] str)
        {
            short state;
            short st = Reader.get_status(Handle(str), out state);
            rStr = state.ToString();
            return st;
        }

        public static short WriteEEPROM(string[] str)
        {
            byte[] data = Utils.HexStringToBin(str[2]);
            return Reader.swr_eeprom(Handle(str), Int16.Parse(str[1]), (short)data.Length, data);
        }

        public static short ReadEEPROM(out string rStr, string[] str)
        {
            short len = Int16.Parse(str[2]);
            byte[] buf = new byte[len];
            short st = Reader.srd_eeprom(Handle(str), Int16.Parse(str[1]), len, buf);
            rStr = Utils.BinToHexString(buf, 0, len);
            return st;
        }

        public static short SetUsbReaderNumber(string[] str)
        {
            return Reader.set_usb_number(Handle(str), Int32.Parse(str[1]));
        }

        public static short GetUsbReaderNumber(out string rStr, string[] str)
        {
            int number;
            short st = Reader.get_usb_number(Handle(str), out number);
            rStr = number.ToString();
            return st;
        }

        public static short TurnOn(string[] str)
        {
            return Reader.turn_on(Handle(str));
        }

        public static short TurnOff(string[] str)
        {
            return Reader.turn_off(Handle(str));
        }

        public static short RfReset(string[] str)
        {
            return Reader.rf_reset(Handle(str), UInt16.Parse(str[1]));
        }

        public static short SelectProtocol(string[] str)
        {
            return Reader.rf_select_protocal(Handle(str), Byte.Parse(str[1]));
        }

        #endregion
    }
}

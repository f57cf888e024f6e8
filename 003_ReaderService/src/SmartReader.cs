/*
 * Turns the string fields of a command into native Reader calls. Numbers are parsed to the exact
 * width each call takes, and byte data is hex-decoded. Output buffers are allocated at a fixed
 * size or at a length taken from the request, and the bytes the reader reports come back as hex,
 * decimal or text. Every public method except ConnectReader starts from Handle. rStr is always
 * assigned, even when the status is nonzero. A bad number or a missing field throws from Parse or
 * the array indexer, so the caller gets an exception instead of a reader status.
 */
using System;
using System.Linq;
using System.Text;

namespace ReaderService
{
    /// <summary>
    /// One method per WebSocket command of ReaderService.ParseCmdData. Each takes the frame's parameters in str,
    /// calls the Reader function its name names and returns that call's status; a result goes back in rStr.
    /// Numbers are decimal and byte data hex text; str[0] is the reader handle that ConnectReader returned; a
    /// result of several values joins them with '|', so each becomes a field of the reply frame.
    /// </summary>
    static class SmartReader
    {
        /// <summary>
        /// Parses str[0] as a 32-bit decimal and widens it to a pointer. Non-numeric or
        /// out-of-range text throws FormatException or OverflowException before any reader call is
        /// made.
        /// </summary>
        private static IntPtr Handle(string[] str)
        {
            return (IntPtr)Int32.Parse(str[0]);
        }

        #region 读写器

        /// <summary>
        /// The only command whose str[0] is not a handle. str[0] (Int16) and str[1] (UInt32) become
        /// hc_init's two arguments, and the caller gets the returned IntPtr itself instead of a
        /// status.
        /// </summary>
        public static IntPtr ConnectReader(string[] str)
        {
            return Reader.hc_init(Int16.Parse(str[0]), UInt32.Parse(str[1]));
        }

        public static short DisconnectReader(string[] str)
        {
            return Reader.hc_exit(Handle(str));
        }

        /// <summary>
        /// Asks for 18 bytes into an 18-byte buffer. Text strips the trailing NUL padding, so a
        /// shorter version string comes back without filler.
        /// </summary>
        public static short ReadHardwareVersion(out string rStr, string[] str)
        {
            byte[] buf = new byte[18];
            short st = Reader.srd_ver(Handle(str), 18, buf);
            rStr = Text(buf);
            return st;
        }

        /// <summary>
        /// The ten raw bytes become 20 hex digits. On failure, the buffer keeps whatever the call
        /// left in it, and all zeros if it was never touched.
        /// </summary>
        public static short ReadProductSerialNumber(out string rStr, string[] str)
        {
            byte[] buf = new byte[10];
            short st = Reader.srd_snr(Handle(str), 10, buf);
            rStr = Utils.BinToHexString(buf, 0, buf.Length);
            return st;
        }

        /// <summary>
        /// str[1] is parsed as Int16 and handed to dv_beep unchanged. The window passes 30 in the
        /// same place.
        /// </summary>
        public static short ReaderBeep(string[] str)
        {
            return Reader.dv_beep(Handle(str), Int16.Parse(str[1]));
        }

        /// <summary>
        /// Parsed as UInt32, so negative or non-numeric text throws before set_baud is called.
        /// </summary>
        public static short SetBaudRate(string[] str)
        {
            return Reader.set_baud(Handle(str), UInt32.Parse(str[1]));
        }

        /// <summary>
        /// The state value comes back as decimal text, so a state of 3 gives "3".
        /// </summary>
        public static short GetReaderStatus(out string rStr, string[] str)
        {
            short state;
            short st = Reader.get_status(Handle(str), out state);
            rStr = state.ToString();
            return st;
        }

        /// <summary>
        /// str[1] goes through as the Int16 first argument. The length is counted from the decoded
        /// data, so "00FF10" writes 3 bytes.
        /// </summary>
        public static short WriteEEPROM(string[] str)
        {
            byte[] data = Utils.HexStringToBin(str[2]);
            return Reader.swr_eeprom(Handle(str), Int16.Parse(str[1]), (short)data.Length, data);
        }

        /// <summary>
        /// str[2] sizes the buffer exactly and also limits the hex output, so a length of 4 gives 8
        /// hex digits.
        /// </summary>
        public static short ReadEEPROM(out string rStr, string[] str)
        {
            short len = Int16.Parse(str[2]);
            byte[] buf = new byte[len];
            short st = Reader.srd_eeprom(Handle(str), Int16.Parse(str[1]), len, buf);
            rStr = Utils.BinToHexString(buf, 0, len);
            return st;
        }

        /// <summary>
        /// str[1] is parsed as a 32-bit int, matching the int that GetUsbReaderNumber returns as
        /// decimal text.
        /// </summary>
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

        /// <summary>
        /// Parsed as UInt16, so only 0 to 65535 pass; anything else throws before rf_reset runs.
        /// </summary>
        public static short RfReset(string[] str)
        {
            return Reader.rf_reset(Handle(str), UInt16.Parse(str[1]));
        }

        /// <summary>
        /// Byte.Parse accepts 0 to 255.
        /// </summary>
        public static short SelectProtocol(string[] str)
        {
            return Reader.rf_select_protocal(Handle(str), Byte.Parse(str[1]));
        }

        #endregion

        #region 非接触卡

        /// <summary>
        /// str[1] is passed to rf_card as a byte. Only the 4-byte output comes back, as 8 hex
        /// digits.
        /// </summary>
        public static short RfCard(out string rStr, string[] str)
        {
            byte[] snr = new byte[4];
            short st = Reader.rf_card(Handle(str), Byte.Parse(str[1]), snr);
            rStr = Utils.BinToHexString(snr, 0, snr.Length);
            return st;
        }

        public static short RfHalt(string[] str)
        {
            return Reader.rf_halt(Handle(str));
        }

        /// <summary>
        /// Two byte fields go to rf_request_b. The 12-byte output comes back in full as 24 hex
        /// digits, whatever the reader actually filled.
        /// </summary>
        public static short RfCardB(out string rStr, string[] str)
        {
            byte[] atqb = new byte[12];
            short st = Reader.rf_request_b(Handle(str), Byte.Parse(str[1]), Byte.Parse(str[2]), atqb);
            rStr = Utils.BinToHexString(atqb, 0, atqb.Length);
            return st;
        }

        /// <summary>
        /// The decoded hex in str[1] is passed with no length argument, so its size is not checked
        /// here.
        /// </summary>
        public static short RfHaltB(string[] str)
        {
            return Reader.rf_haltb(Handle(str), Utils.HexStringToBin(str[1]));
        }

        /// <summary>
        /// str[1] and str[2] are bytes and str[3] is hex. The decoded array goes to the reader with
        /// no separate length.
        /// </summary>
        public static short MifareAuthKey(string[] str)
        {
            return Reader.rf_authentication_key(Handle(str), Byte.Parse(str[1]), Byte.Parse(str[2]), Utils.HexStringToBin(str[3]));
        }

        /// <summary>
        /// str[1] is a byte and str[2] is hex data, passed with no length argument.
        /// </summary>
        public static short MifareWrite(string[] str)
        {
            return Reader.rf_write(Handle(str), Byte.Parse(str[1]), Utils.HexStringToBin(str[2]));
        }

        /// <summary>
        /// A read always yields 16 bytes, 32 hex digits, whatever the byte in str[1] selects.
        /// </summary>
        public static short MifareRead(out string rStr, string[] str)
        {
            byte[] buf = new byte[16];
            short st = Reader.rf_read(Handle(str), Byte.Parse(str[1]), buf);
            rStr = Utils.BinToHexString(buf, 0, buf.Length);
            return st;
        }

        /// <summary>
        /// UInt32.Parse rejects negative text, so "-1" throws instead of wrapping to 4294967295.
        /// </summary>
        public static short MifareInitValue(string[] str)
        {
            return Reader.rf_initval(Handle(str), Byte.Parse(str[1]), UInt32.Parse(str[2]));
        }

        /// <summary>
        /// The value comes back as unsigned decimal text.
        /// </summary>
        public static short MifareReadValue(out string rStr, string[] str)
        {
            uint value;
            short st = Reader.rf_readval(Handle(str), Byte.Parse(str[1]), out value);
            rStr = value.ToString();
            return st;
        }

        /// <summary>
        /// Increment and decrement both take a byte in str[1] and a UInt32 amount in str[2].
        /// </summary>
        public static short MifareIncrementValue(string[] str)
        {
            return Reader.rf_increment(Handle(str), Byte.Parse(str[1]), UInt32.Parse(str[2]));
        }

        public static short MifareDecrementValue(string[] str)
        {
            return Reader.rf_decrement(Handle(str), Byte.Parse(str[1]), UInt32.Parse(str[2]));
        }

        #endregion

        #region 非接触CPU卡

        /// <summary>
        /// rlen is a byte, at most 255, so the 256-byte buffer covers any reported length, and only
        /// those rlen bytes are hexed.
        /// </summary>
        public static short MifareCpuReset(out string rStr, string[] str)
        {
            byte rlen;
            byte[] buf = new byte[256];
            short st = Reader.rf_pro_reset(Handle(str), out rlen, buf);
            rStr = Utils.BinToHexString(buf, 0, rlen);
            return st;
        }

        /// <summary>
        /// str[1] is hex and str[2] to str[4] are bytes, handed to rf_attrib in that order. Only
        /// the status comes back.
        /// </summary>
        public static short MifareCpuResetB(string[] str)
        {
            return Reader.rf_attrib(Handle(str), Utils.HexStringToBin(str[1]), Byte.Parse(str[2]), Byte.Parse(str[3]), Byte.Parse(str[4]));
        }

        /// <summary>
        /// The hex APDU in str[1] is sent with its decoded length. The reply is cut to rlen from a
        /// 300-byte buffer, so rlen 2 gives 4 hex digits.
        /// </summary>
        public static short MifareCpuTransmit(out string rStr, string[] str)
        {
            byte[] apdu = Utils.HexStringToBin(str[1]);
            uint rlen;
            byte[] buf = new byte[300];
            short st = Reader.rf_pro_trn(Handle(str), (uint)apdu.Length, apdu, out rlen, buf);
            rStr = Utils.BinToHexString(buf, 0, (int)rlen);
            return st;
        }

        #endregion

        #region Ultralight卡

        /// <summary>
        /// The key in str[1] is decoded and passed with no length argument.
        /// </summary>
        public static short UlcAuthenticationKey(string[] str)
        {
            return Reader.rf_authentication_ulc_key(Handle(str), Utils.HexStringToBin(str[1]));
        }

        public static short UlevAuthenticationKey(string[] str)
        {
            return Reader.rf_authentication_ulev_key(Handle(str), Utils.HexStringToBin(str[1]));
        }

        /// <summary>
        /// Always 16 bytes back, 32 hex digits, for the byte in str[1].
        /// </summary>
        public static short UlcRead(out string rStr, string[] str)
        {
            byte[] buf = new byte[16];
            short st = Reader.rf_read_ulc(Handle(str), Byte.Parse(str[1]), buf);
            rStr = Utils.BinToHexString(buf, 0, buf.Length);
            return st;
        }

        /// <summary>
        /// str[1] is the byte argument and str[2] is hex data, with no length argument.
        /// </summary>
        public static short UlcWrite(string[] str)
        {
            return Reader.rf_write_ulc(Handle(str), Byte.Parse(str[1]), Utils.HexStringToBin(str[2]));
        }

        /// <summary>
        /// The new key comes as hex in str[1], decoded and passed as is.
        /// </summary>
        public static short UlcChangeKey(string[] str)
        {
            return Reader.rf_changekey_ulc(Handle(str), Utils.HexStringToBin(str[1]));
        }

        #endregion

        #region NTAG卡

        /// <summary>
        /// The hex in str[1] is passed to rf_NTAG_Authention with no length argument.
        /// </summary>
        public static short NtagAuthenticationPwd(string[] str)
        {
            return Reader.rf_NTAG_Authention(Handle(str), Utils.HexStringToBin(str[1]));
        }

        /// <summary>
        /// Same shape as UlcRead: a byte in, 16 bytes out as 32 hex digits.
        /// </summary>
        public static short NtagRead(out string rStr, string[] str)
        {
            byte[] buf = new byte[16];
            short st = Reader.rf_NTAG_read(Handle(str), Byte.Parse(str[1]), buf);
            rStr = Utils.BinToHexString(buf, 0, buf.Length);
            return st;
        }

        public static short NtagWrite(string[] str)
        {
            return Reader.rf_NTAG_write(Handle(str), Byte.Parse(str[1]), Utils.HexStringToBin(str[2]));
        }

        /// <summary>
        /// Three bytes back, so the reply is always 6 hex digits.
        /// </summary>
        public static short NtagGetCounter(out string rStr, string[] str)
        {
            byte[] buf = new byte[3];
            short st = Reader.rf_NTAG_readCounter(Handle(str), Byte.Parse(str[1]), buf);
            rStr = Utils.BinToHexString(buf, 0, buf.Length);
            return st;
        }

        /// <summary>
        /// The reported len cuts the 32-byte buffer, so len 8 gives 16 hex digits.
        /// </summary>
        public static short NtagReadVersion(out string rStr, string[] str)
        {
            int len;
            byte[] buf = new byte[32];
            short st = Reader.rf_NTAG_getVersion(Handle(str), out len, buf);
            rStr = Utils.BinToHexString(buf, 0, len);
            return st;
        }

        /// <summary>
        /// No length comes back from rf_NTAG_readSIG, so all 32 bytes are returned as 64 hex
        /// digits.
        /// </summary>
        public static short NtagReadSIG(out string rStr, string[] str)
        {
            byte[] buf = new byte[32];
            short st = Reader.rf_NTAG_readSIG(Handle(str), buf);
            rStr = Utils.BinToHexString(buf, 0, buf.Length);
            return st;
        }

        #endregion

        #region NDEF

        /// <summary>
        /// Both fields are parsed as UInt16.
        /// </summary>
        public static short NdefSetConfig(string[] str)
        {
            return Reader.rf_Tag_SetConfigNdef(Handle(str), UInt16.Parse(str[1]), UInt16.Parse(str[2]));
        }

        /// <summary>
        /// str[1] picks what rf_Tag_GetConfigNdef reads, and the value comes back as decimal text.
        /// </summary>
        public static short NdefGetConfig(out string rStr, string[] str)
        {
            ushort value;
            short st = Reader.rf_Tag_GetConfigNdef(Handle(str), UInt16.Parse(str[1]), out value);
            rStr = value.ToString();
            return st;
        }

        /// <summary>
        /// The state byte comes back as decimal, so 1 gives "1".
        /// </summary>
        public static short NdefCheck(out string rStr, string[] str)
        {
            byte state;
            short st = Reader.rf_Tag_CheckNdef(Handle(str), out state);
            rStr = state.ToString();
            return st;
        }

        public static short NdefFormat(string[] str)
        {
            return Reader.rf_Tag_FormatNdef(Handle(str));
        }

        /// <summary>
        /// Up to 1024 bytes are buffered, and the reply is cut to the len the reader reports.
        /// </summary>
        public static short NdefRead(out string rStr, string[] str)
        {
            ushort len;
            byte[] buf = new byte[1024];
            short st = Reader.rf_Tag_ReadNdef(Handle(str), buf, out len);
            rStr = Utils.BinToHexString(buf, 0, len);
            return st;
        }

        /// <summary>
        /// The length is the decoded byte count, narrowed to ushort.
        /// </summary>
        public static short NdefWrite(string[] str)
        {
            byte[] data = Utils.HexStringToBin(str[1]);
            return Reader.rf_Tag_WriteNdef(Handle(str), data, (ushort)data.Length);
        }

        public static short NdefErase(string[] str)
        {
            return Reader.rf_Tag_EraseNdef(Handle(str));
        }

        public static short NdefReset(string[] str)
        {
            return Reader.rf_Tag_ResetNdef(Handle(str));
        }

        #endregion

        #region ICODE2卡

        /// <summary>
        /// Two byte fields, in the order rf_config_mode takes them.
        /// </summary>
        public static short Icode2SetMode(string[] str)
        {
            return Reader.rf_config_mode(Handle(str), Byte.Parse(str[1]), Byte.Parse(str[2]));
        }

        /// <summary>
        /// Three byte fields go in. The reply gives info[0] as a decimal number, then bytes 1 to 8
        /// as 16 hex digits, separated by "|".
        /// </summary>
        public static short Icode2Inventory(out string rStr, string[] str)
        {
            byte[] info = new byte[9];
            short st = Reader.rf_inventory(Handle(str), Byte.Parse(str[1]), Byte.Parse(str[2]), Byte.Parse(str[3]), info);
            rStr = info[0] + "|" + Utils.BinToHexString(info, 1, 8);
            return st;
        }

        /// <summary>
        /// str[1] is hex-decoded and passed with no length argument.
        /// </summary>
        public static short Icode2Select(string[] str)
        {
            return Reader.rf_select_uid(Handle(str), Utils.HexStringToBin(str[1]));
        }

        /// <summary>
        /// str[1] and str[2] are bytes and str[3] is hex.
        /// </summary>
        public static short Icode2Ready(string[] str)
        {
            return Reader.rf_reset_to_ready(Handle(str), Byte.Parse(str[1]), Byte.Parse(str[2]), Utils.HexStringToBin(str[3]));
        }

        public static short Icode2Quiet(string[] str)
        {
            return Reader.rf_stay_quiet(Handle(str), Utils.HexStringToBin(str[1]));
        }

        /// <summary>
        /// The block count comes from str[6] and fixes the buffer at count × 4 bytes, so 3 gives 12
        /// bytes, or 24 hex digits. str[1] to str[3] and str[5] are bytes, and str[4] is hex.
        /// </summary>
        public static short Icode2Read(out string rStr, string[] str)
        {
            byte num = Byte.Parse(str[6]);
            byte[] buf = new byte[num * 4];
            short st = Reader.rf_read_mulblock(Handle(str), Byte.Parse(str[1]), Byte.Parse(str[2]), Byte.Parse(str[3]),
                Utils.HexStringToBin(str[4]), Byte.Parse(str[5]), num, buf);
            rStr = Utils.BinToHexString(buf, 0, buf.Length);
            return st;
        }

        /// <summary>
        /// The block count is the decoded length divided by 4, rounded down, so 8 bytes give 2 and
        /// 10 bytes also give 2. All decoded bytes are still passed.
        /// </summary>
        public static short Icode2Write(string[] str)
        {
            byte[] data = Utils.HexStringToBin(str[5]);
            return Reader.rf_write_mulblock(Handle(str), Byte.Parse(str[1]), Byte.Parse(str[2]), Utils.HexStringToBin(str[3]),
                Byte.Parse(str[4]), (byte)(data.Length / 4), data);
        }

        /// <summary>
        /// Same field layout as Icode2WriteDSFID and Icode2Lock: bytes in str[1] and str[2], hex in
        /// str[3], and a byte in str[4].
        /// </summary>
        public static short Icode2WriteAFI(string[] str)
        {
            return Reader.rf_write_AFI(Handle(str), Byte.Parse(str[1]), Byte.Parse(str[2]), Utils.HexStringToBin(str[3]), Byte.Parse(str[4]));
        }

        public static short Icode2WriteDSFID(string[] str)
        {
            return Reader.rf_write_DSFID(Handle(str), Byte.Parse(str[1]), Byte.Parse(str[2]), Utils.HexStringToBin(str[3]), Byte.Parse(str[4]));
        }

        /// <summary>
        /// A single byte field after the handle. Icode2LockEAS takes the same field.
        /// </summary>
        public static short Icode2SetEAS(string[] str)
        {
            return Reader.rf_set_EAS(Handle(str), Byte.Parse(str[1]));
        }

        public static short Icode2Lock(string[] str)
        {
            return Reader.rf_lock_block(Handle(str), Byte.Parse(str[1]), Byte.Parse(str[2]), Utils.HexStringToBin(str[3]), Byte.Parse(str[4]));
        }

        /// <summary>
        /// Like Icode2WriteAFI without the final byte field. Icode2LockDSFID uses the same three
        /// fields.
        /// </summary>
        public static short Icode2LockAFI(string[] str)
        {
            return Reader.rf_lock_AFI(Handle(str), Byte.Parse(str[1]), Byte.Parse(str[2]), Utils.HexStringToBin(str[3]));
        }

        public static short Icode2LockDSFID(string[] str)
        {
            return Reader.rf_lock_DSFID(Handle(str), Byte.Parse(str[1]), Byte.Parse(str[2]), Utils.HexStringToBin(str[3]));
        }

        public static short Icode2LockEAS(string[] str)
        {
            return Reader.rf_lock_EAS(Handle(str), Byte.Parse(str[1]));
        }

        #endregion

        #region UHF卡

        /// <summary>
        /// The reply is PC, EPC cut to the reported len, and the signed RSSI in decimal, so RSSI
        /// -60 ends in "|-60". The EPC buffer holds up to 62 bytes.
        /// </summary>
        public static short UhfInventory(out string rStr, string[] str)
        {
            sbyte rssi;
            byte len;
            byte[] pc = new byte[2], epc = new byte[62], crc = new byte[2];
            short st = Reader.uhf_TAG_Inventory(Handle(str), out rssi, pc, epc, out len, crc);
            rStr = Utils.BinToHexString(pc, 0, 2) + "|" + Utils.BinToHexString(epc, 0, len) + "|" + rssi;
            return st;
        }

        /// <summary>
        /// A byte field.
        /// </summary>
        public static short UhfSetSelectMode(string[] str)
        {
            return Reader.uhf_TAG_Select_Mode(Handle(str), Byte.Parse(str[1]));
        }

        /// <summary>
        /// The EPC length is the decoded byte count, narrowed to byte.
        /// </summary>
        public static short UhfSelect(string[] str)
        {
            byte[] epc = Utils.HexStringToBin(str[1]);
            return Reader.uhf_TAG_Select_Set(Handle(str), epc, (byte)epc.Length);
        }

        /// <summary>
        /// str[4] is a word count, and the data buffer is twice that, so 4 words give 8 bytes or 16
        /// hex digits. str[1] is hex, str[2] a byte and str[3] an Int16.
        /// </summary>
        public static short UhfRead(out string rStr, string[] str)
        {
            byte len;
            short words = Int16.Parse(str[4]);
            byte[] data = new byte[words * 2], pc = new byte[2], epc = new byte[62];
            short st = Reader.uhf_TAG_Read(Handle(str), Utils.HexStringToBin(str[1]), Byte.Parse(str[2]), Int16.Parse(str[3]), words,
                data, pc, epc, out len);
            // The reply is data, PC and EPC, separated by "|". The EPC is cut to the reported len.
            rStr = Utils.BinToHexString(data, 0, data.Length) + "|" + Utils.BinToHexString(pc, 0, 2) + "|" + Utils.BinToHexString(epc, 0, len);
            return st;
        }

        /// <summary>
        /// The word count is the decoded data length divided by 2, so "AABBCCDD" is sent as 2
        /// words. The reply carries the tag's PC and EPC.
        /// </summary>
        public static short UhfWrite(out string rStr, string[] str)
        {
            byte len;
            byte[] data = Utils.HexStringToBin(str[4]), pc = new byte[2], epc = new byte[62];
            short st = Reader.uhf_TAG_Write(Handle(str), Utils.HexStringToBin(str[1]), Byte.Parse(str[2]), Int16.Parse(str[3]),
                (short)(data.Length / 2), data, pc, epc, out len);
            rStr = Utils.BinToHexString(pc, 0, 2) + "|" + Utils.BinToHexString(epc, 0, len);
            return st;
        }

        /// <summary>
        /// Both fields are hex, passed with no length arguments.
        /// </summary>
        public static short UhfSetLock(string[] str)
        {
            return Reader.uhf_TAG_Lock_Set(Handle(str), Utils.HexStringToBin(str[1]), Utils.HexStringToBin(str[2]));
        }

        /// <summary>
        /// The hex in str[1] is passed as is.
        /// </summary>
        public static short UhfKill(string[] str)
        {
            return Reader.uhf_TAG_Kill(Handle(str), Utils.HexStringToBin(str[1]));
        }

        /// <summary>
        /// Region and channel settings each take one byte.
        /// </summary>
        public static short UhfSetRegion(string[] str)
        {
            return Reader.uhf_TAG_Region_Set(Handle(str), Byte.Parse(str[1]));
        }

        public static short UhfSetChannel(string[] str)
        {
            return Reader.uhf_TAG_Channel_Set(Handle(str), Byte.Parse(str[1]));
        }

        /// <summary>
        /// The channel byte comes back as decimal.
        /// </summary>
        public static short UhfGetChannel(out string rStr, string[] str)
        {
            byte channel;
            short st = Reader.uhf_TAG_Channel_Get(Handle(str), out channel);
            rStr = channel.ToString();
            return st;
        }

        /// <summary>
        /// A byte field.
        /// </summary>
        public static short UhfSetHFSS(string[] str)
        {
            return Reader.uhf_TAG_HFSS_Set(Handle(str), Byte.Parse(str[1]));
        }

        /// <summary>
        /// Parsed as UInt16, the same width UhfGetPaPower returns as decimal.
        /// </summary>
        public static short UhfSetPaPower(string[] str)
        {
            return Reader.uhf_TAG_PaPower_Set(Handle(str), UInt16.Parse(str[1]));
        }

        public static short UhfGetPaPower(out string rStr, string[] str)
        {
            ushort power;
            short st = Reader.uhf_TAG_PaPower_Get(Handle(str), out power);
            rStr = power.ToString();
            return st;
        }

        /// <summary>
        /// A byte field.
        /// </summary>
        public static short UhfSetCW(string[] str)
        {
            return Reader.uhf_TAG_CW_Set(Handle(str), Byte.Parse(str[1]));
        }

        /// <summary>
        /// The hex in str[1] is passed with no length argument. UhfGetModem reads back 4 bytes.
        /// </summary>
        public static short UhfSetModem(string[] str)
        {
            return Reader.uhf_TAG_Modem_Set(Handle(str), Utils.HexStringToBin(str[1]));
        }

        /// <summary>
        /// The 4 bytes come back as 8 hex digits.
        /// </summary>
        public static short UhfGetModem(out string rStr, string[] str)
        {
            byte[] buf = new byte[4];
            short st = Reader.uhf_TAG_Modem_Get(Handle(str), buf);
            rStr = Utils.BinToHexString(buf, 0, buf.Length);
            return st;
        }

        #endregion

        #region 低频卡

        /// <summary>
        /// Parsed as Int16.
        /// </summary>
        public static short LfSetDatarate(string[] str)
        {
            return Reader.LF_Set_Datarate(Handle(str), Int16.Parse(str[1]));
        }

        /// <summary>
        /// Open and close take only the handle.
        /// </summary>
        public static short LfOpenMod(string[] str)
        {
            return Reader.Open_Mod(Handle(str));
        }

        public static short LfCloseMod(string[] str)
        {
            return Reader.Close_Mod(Handle(str));
        }

        /// <summary>
        /// Three Int16 fields, then hex data in str[4].
        /// </summary>
        public static short T5557WriteFree(string[] str)
        {
            return Reader.E5557_Write_Free(Handle(str), Int16.Parse(str[1]), Int16.Parse(str[2]), Int16.Parse(str[3]), Utils.HexStringToBin(str[4]));
        }

        /// <summary>
        /// Like T5557WriteFree, with a second hex field in str[5].
        /// </summary>
        public static short T5557WritePwd(string[] str)
        {
            return Reader.E5557_Write_Pwd(Handle(str), Int16.Parse(str[1]), Int16.Parse(str[2]), Int16.Parse(str[3]),
                Utils.HexStringToBin(str[4]), Utils.HexStringToBin(str[5]));
        }

        /// <summary>
        /// The same four leading fields as the writes, and 4 bytes back as 8 hex digits.
        /// </summary>
        public static short T5557ReadDirect(out string rStr, string[] str)
        {
            byte[] buf = new byte[4];
            short st = Reader.E5557_Direct_Read(Handle(str), Int16.Parse(str[1]), Int16.Parse(str[2]), Int16.Parse(str[3]),
                Utils.HexStringToBin(str[4]), buf);
            rStr = Utils.BinToHexString(buf, 0, buf.Length);
            return st;
        }

        /// <summary>
        /// The hex in str[1] is passed as is.
        /// </summary>
        public static short T5557Aor(string[] str)
        {
            return Reader.E5557_Aor(Handle(str), Utils.HexStringToBin(str[1]));
        }

        /// <summary>
        /// The hex in str[1] goes to Build_EM_Card. IdRestoreT5557 needs only the handle.
        /// </summary>
        public static short T5557toId(string[] str)
        {
            return Reader.Build_EM_Card(Handle(str), Utils.HexStringToBin(str[1]));
        }

        public static short IdRestoreT5557(string[] str)
        {
            return Reader.Reset_EM_Card(Handle(str));
        }

        /// <summary>
        /// Five bytes back, 10 hex digits.
        /// </summary>
        public static short Em4001Read(out string rStr, string[] str)
        {
            byte[] buf = new byte[5];
            short st = Reader.Read_EM_Card(Handle(str), buf);
            rStr = Utils.BinToHexString(buf, 0, buf.Length);
            return st;
        }

        /// <summary>
        /// A byte in str[1] and hex data in str[2].
        /// </summary>
        public static short EM4305Write(string[] str)
        {
            return Reader.EM4305_Write(Handle(str), Byte.Parse(str[1]), Utils.HexStringToBin(str[2]));
        }

        /// <summary>
        /// Both EM4305 reads take a byte and return 4 bytes as 8 hex digits, so they differ only in
        /// the Reader function they call.
        /// </summary>
        public static short EM4305ReadBiphase(out string rStr, string[] str)
        {
            byte[] buf = new byte[4];
            short st = Reader.EM4305_Read_Biphase(Handle(str), Byte.Parse(str[1]), buf);
            rStr = Utils.BinToHexString(buf, 0, buf.Length);
            return st;
        }

        public static short EM4305ReadManchester(out string rStr, string[] str)
        {
            byte[] buf = new byte[4];
            short st = Reader.EM4305_Read_Manchester(Handle(str), Byte.Parse(str[1]), buf);
            rStr = Utils.BinToHexString(buf, 0, buf.Length);
            return st;
        }

        /// <summary>
        /// The hex in str[1] is passed with no length argument.
        /// </summary>
        public static short EM4305Login(string[] str)
        {
            return Reader.EM4305_Login(Handle(str), Utils.HexStringToBin(str[1]));
        }

        /// <summary>
        /// Two byte fields.
        /// </summary>
        public static short EM4305Protect(string[] str)
        {
            return Reader.EM4305_Protect(Handle(str), Byte.Parse(str[1]), Byte.Parse(str[2]));
        }

        public static short EM4305Disable(string[] str)
        {
            return Reader.EM4305_Disable(Handle(str));
        }

        /// <summary>
        /// A byte field.
        /// </summary>
        public static short EM4305SetMode(string[] str)
        {
            return Reader.EM4305_SetCardMode(Handle(str), Byte.Parse(str[1]));
        }

        /// <summary>
        /// Hex in str[1], a byte in str[2] and hex in str[3].
        /// </summary>
        public static short EM4305ToId(string[] str)
        {
            return Reader.EM4305_WriteIDCard(Handle(str), Utils.HexStringToBin(str[1]), Byte.Parse(str[2]), Utils.HexStringToBin(str[3]));
        }

        #endregion

        /// <summary>Text the reader wrote NUL-terminated into buf.</summary>
        private static string Text(byte[] buf)
        {
            // TrimEnd drops only trailing NULs, so a NUL followed by other bytes stays in the
            // text. Encoding.Default depends on the runtime: the ANSI code page on .NET Framework
            // and UTF-8 on .NET Core and later.
            return Encoding.Default.GetString(buf).TrimEnd('\0');
        }

        #region 接触式CPU卡/SAM卡

        /// <summary>
        /// str[1] is passed as a byte. The reply is cut to the reported len from a 64-byte buffer.
        /// </summary>
        public static short CpuReset(out string rStr, string[] str)
        {
            uint len;
            byte[] buf = new byte[64];
            short st = Reader.sam_slt_reset(Handle(str), Byte.Parse(str[1]), out len, buf);
            rStr = Utils.BinToHexString(buf, 0, (int)len);
            return st;
        }

        /// <summary>
        /// The byte in str[1] and the APDU in str[2] go to sam_slt_protocol, and the reply is cut
        /// to len from 300 bytes.
        /// </summary>
        public static short CpuTransmit(out string rStr, string[] str)
        {
            uint len;
            byte[] apdu = Utils.HexStringToBin(str[2]);
            byte[] buf = new byte[300];
            short st = Reader.sam_slt_protocol(Handle(str), Byte.Parse(str[1]), (uint)apdu.Length, apdu, out len, buf);
            rStr = Utils.BinToHexString(buf, 0, (int)len);
            return st;
        }

        /// <summary>
        /// Two byte fields.
        /// </summary>
        public static short CpuSetBaud(string[] str)
        {
            return Reader.set_card_baud(Handle(str), Byte.Parse(str[1]), Byte.Parse(str[2]));
        }

        #endregion

        #region AT24C/AT45D041存储卡

        /// <summary>size is the chip's size in Kbit as its name gives it: 1 (24C01A), 2, 4 ... 1024 (24C1024).</summary>
        private static short AT24CWriteChip(IntPtr icdev, int size, int offset, byte[] data)
        {
            // Sizes up to 256 pass offset and length as short, while 512 and 1024 pass them as
            // int. An unmatched size returns before any reader call, so the card is never touched.
            switch (size)
            {
                case 1: return Reader.swr_24c01a(icdev, (short)offset, (short)data.Length, data);
                case 2: return Reader.swr_24c02(icdev, (short)offset, (short)data.Length, data);
                case 4: return Reader.swr_24c04(icdev, (short)offset, (short)data.Length, data);
                case 8: return Reader.swr_24c08(icdev, (short)offset, (short)data.Length, data);
                case 16: return Reader.swr_24c16(icdev, (short)offset, (short)data.Length, data);
                case 32: return Reader.swr_24c32(icdev, (short)offset, (short)data.Length, data);
                case 64: return Reader.swr_24c64(icdev, (short)offset, (short)data.Length, data);
                case 128: return Reader.swr_24c128(icdev, (short)offset, (short)data.Length, data);
                case 256: return Reader.swr_24c256(icdev, (short)offset, (short)data.Length, data);
                case 512: return Reader.swr_24c512(icdev, offset, data.Length, data);
                case 1024: return Reader.swr_24c1024(icdev, offset, data.Length, data);
                default: return -3; //参数错误：没有这种芯片
            }
        }

        private static short AT24CReadChip(IntPtr icdev, int size, int offset, byte[] buf)
        {
            // The read length is buf.Length, so the caller sets how much is read by how it sizes
            // buf.
            switch (size)
            {
                case 1: return Reader.srd_24c01a(icdev, (short)offset, (short)buf.Length, buf);
                case 2: return Reader.srd_24c02(icdev, (short)offset, (short)buf.Length, buf);
                case 4: return Reader.srd_24c04(icdev, (short)offset, (short)buf.Length, buf);
                case 8: return Reader.srd_24c08(icdev, (short)offset, (short)buf.Length, buf);
                case 16: return Reader.srd_24c16(icdev, (short)offset, (short)buf.Length, buf);
                case 32: return Reader.srd_24c32(icdev, (short)offset, (short)buf.Length, buf);
                case 64: return Reader.srd_24c64(icdev, (short)offset, (short)buf.Length, buf);
                case 128: return Reader.srd_24c128(icdev, (short)offset, (short)buf.Length, buf);
                case 256: return Reader.srd_24c256(icdev, (short)offset, (short)buf.Length, buf);
                case 512: return Reader.srd_24c512(icdev, offset, buf.Length, buf);
                case 1024: return Reader.srd_24c1024(icdev, offset, buf.Length, buf);
                default: return -3; //参数错误：没有这种芯片
            }
        }

        /// <summary>
        /// str[1] is the size the switch matches, str[2] the offset and str[3] hex data. For
        /// example, "32", "0" and "0102" write 2 bytes through swr_24c32.
        /// </summary>
        public static short AT24CWrite(string[] str)
        {
            return AT24CWriteChip(Handle(str), Int32.Parse(str[1]), Int32.Parse(str[2]), Utils.HexStringToBin(str[3]));
        }

        /// <summary>
        /// str[3] sizes the buffer. With size "3", no case matches, the status is -3 and rStr is
        /// all zeros, because the fresh buffer is never written.
        /// </summary>
        public static short AT24CRead(out string rStr, string[] str)
        {
            byte[] buf = new byte[Int32.Parse(str[3])];
            short st = AT24CReadChip(Handle(str), Int32.Parse(str[1]), Int32.Parse(str[2]), buf);
            rStr = Utils.BinToHexString(buf, 0, buf.Length);
            return st;
        }

        /// <summary>
        /// Two Int16 fields, then hex data whose decoded length is passed as ushort.
        /// </summary>
        public static short AT45D041Write(string[] str)
        {
            byte[] data = Utils.HexStringToBin(str[3]);
            return Reader.swr_45d041(Handle(str), Int16.Parse(str[1]), Int16.Parse(str[2]), (ushort)data.Length, data);
        }

        /// <summary>
        /// str[3] is parsed as UInt16, sizes the buffer and limits the hex output.
        /// </summary>
        public static short AT45D041Read(out string rStr, string[] str)
        {
            ushort len = UInt16.Parse(str[3]);
            byte[] buf = new byte[len];
            short st = Reader.srd_45d041(Handle(str), Int16.Parse(str[1]), Int16.Parse(str[2]), len, buf);
            rStr = Utils.BinToHexString(buf, 0, len);
            return st;
        }

        #endregion

        #region SLE4442卡

        /// <summary>
        /// str[1] is passed as Int16 and str[2] sets the length, so 16 gives 32 hex digits.
        /// </summary>
        public static short SLE4442Read(out string rStr, string[] str)
        {
            short len = Int16.Parse(str[2]);
            byte[] buf = new byte[len];
            short st = Reader.srd_4442(Handle(str), Int16.Parse(str[1]), len, buf);
            rStr = Utils.BinToHexString(buf, 0, len);
            return st;
        }

        /// <summary>
        /// The length is the decoded byte count, narrowed to short.
        /// </summary>
        public static short SLE4442Write(string[] str)
        {
            byte[] data = Utils.HexStringToBin(str[2]);
            return Reader.swr_4442(Handle(str), Int16.Parse(str[1]), (short)data.Length, data);
        }

        /// <summary>
        /// The code length comes from the decoded hex, so "FFFFFF" sends 3 bytes.
        /// </summary>
        public static short Sle4442VerifySC(string[] str)
        {
            byte[] code = Utils.HexStringToBin(str[1]);
            return Reader.csc_4442(Handle(str), (short)code.Length, code);
        }

        public static short Sle4442ChangeSC(string[] str)
        {
            byte[] code = Utils.HexStringToBin(str[1]);
            return Reader.wsc_4442(Handle(str), (short)code.Length, code);
        }

        /// <summary>
        /// Always 3 bytes, 6 hex digits.
        /// </summary>
        public static short Sle4442ReadSC(out string rStr, string[] str)
        {
            byte[] buf = new byte[3];
            short st = Reader.rsc_4442(Handle(str), 3, buf);
            rStr = Utils.BinToHexString(buf, 0, 3);
            return st;
        }

        /// <summary>
        /// The counter comes back as decimal text.
        /// </summary>
        public static short Sle4442ReadCounter(out string rStr, string[] str)
        {
            short counter;
            short st = Reader.rsct_4442(Handle(str), out counter);
            rStr = counter.ToString();
            return st;
        }

        /// <summary>
        /// Always 4 bytes, 8 hex digits.
        /// </summary>
        public static short Sle4442ReadProBit(out string rStr, string[] str)
        {
            byte[] buf = new byte[4];
            short st = Reader.prd_4442(Handle(str), 4, buf);
            rStr = Utils.BinToHexString(buf, 0, 4);
            return st;
        }

        /// <summary>
        /// An Int16 in str[1] and hex data in str[2], with the length taken from the decoded bytes.
        /// </summary>
        public static short Sle4442Protect(string[] str)
        {
            byte[] data = Utils.HexStringToBin(str[2]);
            return Reader.pwr_4442(Handle(str), Int16.Parse(str[1]), (short)data.Length, data);
        }

        #endregion

        #region SLE4428卡

        /// <summary>
        /// Same field layout as SLE4442Read.
        /// </summary>
        public static short Sle4428Read(out string rStr, string[] str)
        {
            short len = Int16.Parse(str[2]);
            byte[] buf = new byte[len];
            short st = Reader.srd_4428(Handle(str), Int16.Parse(str[1]), len, buf);
            rStr = Utils.BinToHexString(buf, 0, len);
            return st;
        }

        /// <summary>
        /// The length is the decoded byte count.
        /// </summary>
        public static short Sle4428Write(string[] str)
        {
            byte[] data = Utils.HexStringToBin(str[2]);
            return Reader.swr_4428(Handle(str), Int16.Parse(str[1]), (short)data.Length, data);
        }

        /// <summary>
        /// Same shape as the 4442 check, but the 4428 calls are used.
        /// </summary>
        public static short Sle4428VerifySC(string[] str)
        {
            byte[] code = Utils.HexStringToBin(str[1]);
            return Reader.csc_4428(Handle(str), (short)code.Length, code);
        }

        public static short Sle4428ChangeSC(string[] str)
        {
            byte[] code = Utils.HexStringToBin(str[1]);
            return Reader.wsc_4428(Handle(str), (short)code.Length, code);
        }

        /// <summary>
        /// Two bytes here, against three for the 4442.
        /// </summary>
        public static short Sle4428ReadSC(out string rStr, string[] str)
        {
            byte[] buf = new byte[2];
            short st = Reader.rsc_4428(Handle(str), 2, buf);
            rStr = Utils.BinToHexString(buf, 0, 2);
            return st;
        }

        public static short Sle4428ReadCounter(out string rStr, string[] str)
        {
            short counter;
            short st = Reader.rsct_4428(Handle(str), out counter);
            rStr = counter.ToString();
            return st;
        }

        /// <summary>The data, then one flag byte per data byte (01 protected, 00 not).</summary>
        public static short Sle4428ReadWithPro(out string rStr, string[] str)
        {
            // The buffer is twice the requested length: first the data, then the flags. With len
            // 2, the bytes AA BB 01 00 give "AABB|0100".
            short len = Int16.Parse(str[2]);
            byte[] buf = new byte[len * 2];
            short st = Reader.rdwpb_4428(Handle(str), Int16.Parse(str[1]), len, buf);
            rStr = Utils.BinToHexString(buf, 0, len) + "|" + Utils.BinToHexString(buf, len, len);
            return st;
        }

        /// <summary>
        /// Same layout as Sle4428Write and Sle4428Protect.
        /// </summary>
        public static short Sle4428WritePro(string[] str)
        {
            byte[] data = Utils.HexStringToBin(str[2]);
            return Reader.wrwpb_4428(Handle(str), Int16.Parse(str[1]), (short)data.Length, data);
        }

        public static short Sle4428Protect(string[] str)
        {
            byte[] data = Utils.HexStringToBin(str[2]);
            return Reader.pwr_4428(Handle(str), Int16.Parse(str[1]), (short)data.Length, data);
        }

        #endregion

        #region AT88SC102卡

        /// <summary>
        /// Two Int16 fields precede the length in str[3].
        /// </summary>
        public static short AT88SC102Read(out string rStr, string[] str)
        {
            short len = Int16.Parse(str[3]);
            byte[] buf = new byte[len];
            short st = Reader.srd_102(Handle(str), Int16.Parse(str[1]), Int16.Parse(str[2]), len, buf);
            rStr = Utils.BinToHexString(buf, 0, len);
            return st;
        }

        /// <summary>
        /// The length comes from the decoded data.
        /// </summary>
        public static short AT88SC102Write(string[] str)
        {
            byte[] data = Utils.HexStringToBin(str[3]);
            return Reader.swr_102(Handle(str), Int16.Parse(str[1]), Int16.Parse(str[2]), (short)data.Length, data);
        }

        /// <summary>
        /// Three Int16 fields, with no data.
        /// </summary>
        public static short AT88Sc102Erase(string[] str)
        {
            return Reader.ser_102(Handle(str), Int16.Parse(str[1]), Int16.Parse(str[2]), Int16.Parse(str[3]));
        }

        /// <summary>
        /// The code length comes from the decoded hex.
        /// </summary>
        public static short AT88SC102VerifySC(string[] str)
        {
            byte[] code = Utils.HexStringToBin(str[1]);
            return Reader.csc_102(Handle(str), (short)code.Length, code);
        }

        public static short AT88SC102ChangeSC(string[] str)
        {
            byte[] code = Utils.HexStringToBin(str[1]);
            return Reader.wsc_102(Handle(str), (short)code.Length, code);
        }

        /// <summary>
        /// Always 2 bytes, 4 hex digits.
        /// </summary>
        public static short AT88SC102ReadSC(out string rStr, string[] str)
        {
            byte[] buf = new byte[2];
            short st = Reader.rsc_102(Handle(str), 2, buf);
            rStr = Utils.BinToHexString(buf, 0, 2);
            return st;
        }

        /// <summary>
        /// The counter comes back as decimal text.
        /// </summary>
        public static short AT88SC102ReadCounter(out string rStr, string[] str)
        {
            short counter;
            short st = Reader.rsct_102(Handle(str), out counter);
            rStr = counter.ToString();
            return st;
        }

        /// <summary>
        /// str[1] is the same zone value that AT88SC102ReadEraseKey reads, and the key length comes
        /// from the decoded hex.
        /// </summary>
        public static short AT88SC102VerifyEraseKey(string[] str)
        {
            byte[] key = Utils.HexStringToBin(str[2]);
            return Reader.cesc_102(Handle(str), Int16.Parse(str[1]), (short)key.Length, key);
        }

        public static short AT88SC102ChangeEraseKey(string[] str)
        {
            byte[] key = Utils.HexStringToBin(str[2]);
            return Reader.wesc_102(Handle(str), Int16.Parse(str[1]), (short)key.Length, key);
        }

        /// <summary>Zone 1's erase key has 6 bytes, zone 2's 4.</summary>
        public static short AT88SC102ReadEraseKey(out string rStr, string[] str)
        {
            short zone = Int16.Parse(str[1]);
            // Any zone other than 1 gets 4 bytes, so zone 0 or 3 also reads 4.
            short len = (short)(zone == 1 ? 6 : 4);
            byte[] buf = new byte[len];
            short st = Reader.resc_102(Handle(str), zone, len, buf);
            rStr = Utils.BinToHexString(buf, 0, len);
            return st;
        }

        /// <summary>
        /// The str[1] zone value goes to resct_102, and the counter comes back as decimal.
        /// </summary>
        public static short AT88SC102ReadEraseCounter(out string rStr, string[] str)
        {
            short counter;
            short st = Reader.resct_102(Handle(str), Int16.Parse(str[1]), out counter);
            rStr = counter.ToString();
            return st;
        }

        public static short AT88SC102PrRdClear(string[] str)
        {
            // The second clear runs only after the first succeeds, so a failed first clear returns
            // its status and the second is never attempted.
            short st = Reader.clrpr_102(Handle(str), Int16.Parse(str[1]));
            if (st == 0)
                st = Reader.clrrd_102(Handle(str), Int16.Parse(str[1]));
            return st;
        }

        /// <summary>
        /// An Int16 field. AT88SC102Psnl takes only the handle.
        /// </summary>
        public static short AT88SC102SimulatePsnl(string[] str)
        {
            return Reader.fakefus_102(Handle(str), Int16.Parse(str[1]));
        }

        public static short AT88SC102Psnl(string[] str)
        {
            return Reader.psnl_102(Handle(str));
        }

        #endregion

        #region AT88SC1604卡

        /// <summary>
        /// Same layout as AT88SC102Read.
        /// </summary>
        public static short AT88SC1604Read(out string rStr, string[] str)
        {
            short len = Int16.Parse(str[3]);
            byte[] buf = new byte[len];
            short st = Reader.srd_1604(Handle(str), Int16.Parse(str[1]), Int16.Parse(str[2]), len, buf);
            rStr = Utils.BinToHexString(buf, 0, len);
            return st;
        }

        public static short AT88SC1604Write(string[] str)
        {
            byte[] data = Utils.HexStringToBin(str[3]);
            return Reader.swr_1604(Handle(str), Int16.Parse(str[1]), Int16.Parse(str[2]), (short)data.Length, data);
        }

        /// <summary>
        /// Three Int16 fields.
        /// </summary>
        public static short AT88SC1604Erase(string[] str)
        {
            return Reader.ser_1604(Handle(str), Int16.Parse(str[1]), Int16.Parse(str[2]), Int16.Parse(str[3]));
        }

        /// <summary>
        /// Unlike the 102 check, an Int16 in str[1] comes before the hex code in str[2].
        /// </summary>
        public static short AT88SC1604VerifySC(string[] str)
        {
            byte[] code = Utils.HexStringToBin(str[2]);
            return Reader.csc_1604(Handle(str), Int16.Parse(str[1]), (short)code.Length, code);
        }

        public static short AT88SC1604ChangeSC(string[] str)
        {
            byte[] code = Utils.HexStringToBin(str[2]);
            return Reader.wsc_1604(Handle(str), Int16.Parse(str[1]), (short)code.Length, code);
        }

        /// <summary>
        /// The Int16 in str[1] selects which code is read, and 2 bytes come back.
        /// </summary>
        public static short AT88SC1604ReadSC(out string rStr, string[] str)
        {
            byte[] buf = new byte[2];
            short st = Reader.rsc_1604(Handle(str), Int16.Parse(str[1]), 2, buf);
            rStr = Utils.BinToHexString(buf, 0, 2);
            return st;
        }

        /// <summary>
        /// The Int16 in str[1] goes to rsct_1604, and the counter comes back as decimal.
        /// </summary>
        public static short AT88SC1604ReadCounter(out string rStr, string[] str)
        {
            short counter;
            short st = Reader.rsct_1604(Handle(str), Int16.Parse(str[1]), out counter);
            rStr = counter.ToString();
            return st;
        }

        /// <summary>
        /// The Int16 in str[1] and the key length from str[2] go to cesc_1604.
        /// </summary>
        public static short AT88SC1604VerifyEraseKey(string[] str)
        {
            byte[] key = Utils.HexStringToBin(str[2]);
            return Reader.cesc_1604(Handle(str), Int16.Parse(str[1]), (short)key.Length, key);
        }

        public static short AT88SC1604ChangeEraseKey(string[] str)
        {
            byte[] key = Utils.HexStringToBin(str[2]);
            return Reader.wesc_1604(Handle(str), Int16.Parse(str[1]), (short)key.Length, key);
        }

        /// <summary>
        /// Always 2 bytes, whatever str[1] selects.
        /// </summary>
        public static short AT88SC1604ReadEraseKey(out string rStr, string[] str)
        {
            byte[] buf = new byte[2];
            short st = Reader.resc_1604(Handle(str), Int16.Parse(str[1]), 2, buf);
            rStr = Utils.BinToHexString(buf, 0, 2);
            return st;
        }

        public static short AT88SC1604ReadEraseKeyCounter(out string rStr, string[] str)
        {
            short counter;
            short st = Reader.resct_1604(Handle(str), Int16.Parse(str[1]), out counter);
            rStr = counter.ToString();
            return st;
        }

        public static short AT88SC1604PrRdClear(string[] str)
        {
            // Same order as AT88SC102PrRdClear: read-protect clear first, then the second clear
            // only on success.
            short st = Reader.clrpr_1604(Handle(str), Int16.Parse(str[1]));
            if (st == 0)
                st = Reader.clrrd_1604(Handle(str), Int16.Parse(str[1]));
            return st;
        }

        /// <summary>
        /// An Int16 field. AT88SC1604Psnl takes only the handle.
        /// </summary>
        public static short AT88SC1604SimulatePsnl(string[] str)
        {
            return Reader.fakefus_1604(Handle(str), Int16.Parse(str[1]));
        }

        public static short AT88SC1604Psnl(string[] str)
        {
            return Reader.psnl_1604(Handle(str));
        }

        #endregion

        #region AT88SC1608卡

        /// <summary>The answer to reset: the configuration zone's first 8 bytes.</summary>
        public static short AT88SC1608Reset(out string rStr, string[] str)
        {
            // 8 bytes give 16 hex digits.
            byte[] buf = new byte[8];
            short st = Reader.reset_1608(Handle(str), 8, buf);
            rStr = Utils.BinToHexString(buf, 0, 8);
            return st;
        }

        /// <summary>
        /// Two Int16 fields, then the length in str[3].
        /// </summary>
        public static short AT88SC1608ReadUser(out string rStr, string[] str)
        {
            short len = Int16.Parse(str[3]);
            byte[] buf = new byte[len];
            short st = Reader.srd_1608(Handle(str), Int16.Parse(str[1]), Int16.Parse(str[2]), len, buf);
            rStr = Utils.BinToHexString(buf, 0, len);
            return st;
        }

        public static short AT88SC1608WriteUser(string[] str)
        {
            byte[] data = Utils.HexStringToBin(str[3]);
            return Reader.swr_1608(Handle(str), Int16.Parse(str[1]), Int16.Parse(str[2]), (short)data.Length, data);
        }

        /// <summary>
        /// An Int16 in str[1] and a length in str[2].
        /// </summary>
        public static short AT88SC1608ReadConfig(out string rStr, string[] str)
        {
            short len = Int16.Parse(str[2]);
            byte[] buf = new byte[len];
            short st = Reader.srdconfig_1608(Handle(str), Int16.Parse(str[1]), len, buf);
            rStr = Utils.BinToHexString(buf, 0, len);
            return st;
        }

        public static short AT88SC1608WriteConfig(string[] str)
        {
            byte[] data = Utils.HexStringToBin(str[2]);
            return Reader.swrconfig_1608(Handle(str), Int16.Parse(str[1]), (short)data.Length, data);
        }

        /// <summary>
        /// Argument order: str[1], the pwd length, str[2], then pwd. The length sits between the
        /// two fields, unlike the 153 call.
        /// </summary>
        public static short AT88SC1608VerifyPwd(string[] str)
        {
            byte[] pwd = Utils.HexStringToBin(str[3]);
            return Reader.csc_1608(Handle(str), Int16.Parse(str[1]), (short)pwd.Length, Int16.Parse(str[2]), pwd);
        }

        public static short AT88SC1608ChangePwd(string[] str)
        {
            byte[] pwd = Utils.HexStringToBin(str[3]);
            return Reader.wsc_1608(Handle(str), Int16.Parse(str[1]), (short)pwd.Length, Int16.Parse(str[2]), pwd);
        }

        /// <summary>
        /// 3 bytes back, with the count passed between the two fields.
        /// </summary>
        public static short AT88SC1608ReadPwd(out string rStr, string[] str)
        {
            byte[] buf = new byte[3];
            short st = Reader.rsc_1608(Handle(str), Int16.Parse(str[1]), 3, Int16.Parse(str[2]), buf);
            rStr = Utils.BinToHexString(buf, 0, 3);
            return st;
        }

        /// <summary>
        /// One byte is requested, and the counter comes back as decimal, so 8 gives "8".
        /// </summary>
        public static short AT88SC1608ReadPwdCounter(out string rStr, string[] str)
        {
            byte counter;
            short st = Reader.rsct_1608(Handle(str), Int16.Parse(str[1]), 1, Int16.Parse(str[2]), out counter);
            rStr = counter.ToString();
            return st;
        }

        /// <summary>
        /// The AR byte comes back as two uppercase hex digits, so 15 gives "0F", unlike the
        /// counters, which are decimal.
        /// </summary>
        public static short AT88SC1608ReadAR(out string rStr, string[] str)
        {
            byte ar;
            short st = Reader.rac_1608(Handle(str), Int16.Parse(str[1]), 1, out ar);
            rStr = ar.ToString("X2");
            return st;
        }

        /// <summary>
        /// The length comes from the decoded hex.
        /// </summary>
        public static short AT88SC1608WriteAR(string[] str)
        {
            byte[] ar = Utils.HexStringToBin(str[2]);
            return Reader.wac_1608(Handle(str), Int16.Parse(str[1]), (short)ar.Length, ar);
        }

        /// <summary>
        /// The fuse byte is also two hex digits.
        /// </summary>
        public static short AT88SC1608ReadFuse(out string rStr, string[] str)
        {
            byte fuse;
            short st = Reader.srfus_1608(Handle(str), 1, out fuse);
            rStr = fuse.ToString("X2");
            return st;
        }

        public static short AT88SC1608Psnl(string[] str)
        {
            return Reader.psnl_1608(Handle(str));
        }

        #endregion

        #region AT88SC153卡

        /// <summary>The answer to reset: the configuration zone's first 8 bytes.</summary>
        public static short AT88SC153Reset(out string rStr, string[] str)
        {
            // 8 bytes give 16 hex digits.
            byte[] buf = new byte[8];
            short st = Reader.reset_153(Handle(str), 8, buf);
            rStr = Utils.BinToHexString(buf, 0, 8);
            return st;
        }

        /// <summary>
        /// Same layout as AT88SC1608ReadUser.
        /// </summary>
        public static short AT88SC153ReadUser(out string rStr, string[] str)
        {
            short len = Int16.Parse(str[3]);
            byte[] buf = new byte[len];
            short st = Reader.srd_153(Handle(str), Int16.Parse(str[1]), Int16.Parse(str[2]), len, buf);
            rStr = Utils.BinToHexString(buf, 0, len);
            return st;
        }

        public static short AT88SC153WriteUser(string[] str)
        {
            byte[] data = Utils.HexStringToBin(str[3]);
            return Reader.swr_153(Handle(str), Int16.Parse(str[1]), Int16.Parse(str[2]), (short)data.Length, data);
        }

        public static short AT88SC153ReadConfig(out string rStr, string[] str)
        {
            short len = Int16.Parse(str[2]);
            byte[] buf = new byte[len];
            short st = Reader.srdconfig_153(Handle(str), Int16.Parse(str[1]), len, buf);
            rStr = Utils.BinToHexString(buf, 0, len);
            return st;
        }

        public static short AT88SC153WriteConfig(string[] str)
        {
            byte[] data = Utils.HexStringToBin(str[2]);
            return Reader.swrconfig_153(Handle(str), Int16.Parse(str[1]), (short)data.Length, data);
        }

        /// <summary>
        /// The order differs from the 1608 call: str[1], str[2], the length, then pwd.
        /// </summary>
        public static short AT88SC153VerifyPwd(string[] str)
        {
            byte[] pwd = Utils.HexStringToBin(str[3]);
            return Reader.csc_153(Handle(str), Int16.Parse(str[1]), Int16.Parse(str[2]), (short)pwd.Length, pwd);
        }

        public static short AT88SC153ChangePwd(string[] str)
        {
            byte[] pwd = Utils.HexStringToBin(str[3]);
            return Reader.wsc_153(Handle(str), Int16.Parse(str[1]), Int16.Parse(str[2]), (short)pwd.Length, pwd);
        }

        /// <summary>
        /// 3 bytes back, with the count passed after both fields.
        /// </summary>
        public static short AT88SC153ReadPwd(out string rStr, string[] str)
        {
            byte[] buf = new byte[3];
            short st = Reader.rsc_153(Handle(str), Int16.Parse(str[1]), Int16.Parse(str[2]), 3, buf);
            rStr = Utils.BinToHexString(buf, 0, 3);
            return st;
        }

        /// <summary>
        /// One byte is requested and comes back as decimal.
        /// </summary>
        public static short AT88SC153ReadPwdCounter(out string rStr, string[] str)
        {
            byte counter;
            short st = Reader.rsct_153(Handle(str), Int16.Parse(str[1]), Int16.Parse(str[2]), 1, out counter);
            rStr = counter.ToString();
            return st;
        }

        /// <summary>
        /// The byte comes back as two hex digits.
        /// </summary>
        public static short AT88SC153ReadAR(out string rStr, string[] str)
        {
            byte ar;
            short st = Reader.rac_153(Handle(str), Int16.Parse(str[1]), 1, out ar);
            rStr = ar.ToString("X2");
            return st;
        }

        public static short AT88SC153WriteAR(string[] str)
        {
            byte[] ar = Utils.HexStringToBin(str[2]);
            return Reader.wac_153(Handle(str), Int16.Parse(str[1]), (short)ar.Length, ar);
        }

        /// <summary>
        /// The DCR byte comes back as two hex digits.
        /// </summary>
        public static short AT88SC153ReadDCR(out string rStr, string[] str)
        {
            byte dcr;
            short st = Reader.rdcr_153(Handle(str), 1, out dcr);
            rStr = dcr.ToString("X2");
            return st;
        }

        /// <summary>
        /// The length comes from the decoded hex.
        /// </summary>
        public static short AT88SC153WriteDCR(string[] str)
        {
            byte[] dcr = Utils.HexStringToBin(str[1]);
            return Reader.wdcr_153(Handle(str), (short)dcr.Length, dcr);
        }

        public static short AT88SC153ReadFuse(out string rStr, string[] str)
        {
            byte fuse;
            short st = Reader.srfus_153(Handle(str), 1, out fuse);
            rStr = fuse.ToString("X2");
            return st;
        }

        public static short AT88SC153WriteFuse(string[] str)
        {
            // Only the first decoded byte is passed, so "0FAA" sends 0x0F.
            return Reader.swfus_153(Handle(str), Utils.HexStringToBin(str[1])[0]);
        }

        public static short AT88SC153Psnl(string[] str)
        {
            return Reader.psnl_153(Handle(str));
        }

        #endregion

        #region 磁条卡

        /// <summary>The three tracks as text.</summary>
        public static short MagneticStripRead(out string rStr, string[] str)
        {
            // The byte in str[1] goes where the window passes 30. Each length is a byte, so
            // 256-byte buffers hold any track.
            byte len1, len2, len3;
            byte[] track1 = new byte[256], track2 = new byte[256], track3 = new byte[256];
            short st = Reader.read_magnetic_card(Handle(str), Byte.Parse(str[1]), out len1, track1, out len2, track2,
                out len3, track3);
            // Each track is decoded only up to its reported length, and the three are joined with
            // "|" as text, not hex.
            rStr = Encoding.Default.GetString(track1, 0, len1) + "|" + Encoding.Default.GetString(track2, 0, len2) + "|" +
                Encoding.Default.GetString(track3, 0, len3);
            return st;
        }

        #endregion

        #region 身份证

        /// <summary>
        /// Lets IdText call any hc_ID_Get* field reader passed as a method group. None of them
        /// takes a handle.
        /// </summary>
        private delegate short IdField(byte[] buf, out int len);

        /// <summary>Reads one field of the identity card while st is still 0.</summary>
        private static string IdText(IdField get, ref short st)
        {
            // Each field gets a 256-byte buffer, and len starts at 0, so a skipped field decodes
            // to an empty string.
            byte[] buf = new byte[256];
            int len = 0;
            // Once st is nonzero, later fields skip the reader and return "". The reply keeps one
            // slot per field, and st keeps the first failure.
            if (st == 0)
                st = get(buf, out len);
            return Encoding.Default.GetString(buf, 0, len);
        }

        /// <summary>Reads the card, then its fields; writes the photo as a BMP file to the path in str[1].</summary>
        public static short IdentityRead(out string rStr, string[] str)
        {
            // Arguments are evaluated left to right, so fields are read in the joined order, and a
            // failure stops the reads that follow.
            short st = Reader.hc_ID_Read(Handle(str));
            rStr = string.Join("|", IdText(Reader.hc_ID_GetName, ref st), IdText(Reader.hc_ID_GetSex, ref st),
                IdText(Reader.hc_ID_GetNation, ref st), IdText(Reader.hc_ID_GetBirthday, ref st),
                IdText(Reader.hc_ID_GetAddress, ref st), IdText(Reader.hc_ID_GetNumber, ref st),
                IdText(Reader.hc_ID_GetDepartment, ref st), IdText(Reader.hc_ID_GetExpiryDate, ref st));
            // The photo is written to the path in str[1] only when the card and all eight fields
            // were read without error.
            if (st == 0)
                st = Reader.hc_ID_GetPhoto_Bmp(str[1]);
            return st;
        }

        /// <summary>The identity card chip's own number (hc_ID_GetCardNumber), as hex.</summary>
        public static short GetCardAuthority(out string rStr, string[] str)
        {
            // Always 8 bytes, 16 hex digits.
            byte[] buf = new byte[8];
            short st = Reader.hc_ID_GetCardNumber(Handle(str), buf);
            rStr = Utils.BinToHexString(buf, 0, 8);
            return st;
        }

        #endregion

        #region 社保卡/健康卡/银行卡

        /// <summary>Card number, name, sex, nation, ID number and birthday.</summary>
        public static short SocialSecurityReadInfo(out string rStr, string[] str)
        {
            // Select creates a separate 64-byte array for each index, so the six outputs never
            // share a buffer.
            byte[][] fields = Enumerable.Range(0, 6).Select(i => new byte[64]).ToArray();
            short st = Reader.ReadSocialSecurityCardInfo(Handle(str), fields[0], fields[1], fields[2], fields[3],
                fields[4], fields[5]);
            // Each field is trimmed of trailing NULs by Text, and the six are joined in the order
            // they were passed.
            rStr = string.Join("|", fields.Select(Text));
            return st;
        }

        public static short HealthReadNumber(out string rStr, string[] str)
        {
            // Health and bank reads each fill one 64-byte buffer and return it through Text.
            byte[] buf = new byte[64];
            short st = Reader.ReadHealthCardInfo(Handle(str), buf);
            rStr = Text(buf);
            return st;
        }

        public static short BankReadNumber(out string rStr, string[] str)
        {
            byte[] buf = new byte[64];
            short st = Reader.hcReadBankCardNo(Handle(str), buf);
            rStr = Text(buf);
            return st;
        }

        #endregion
    }
}

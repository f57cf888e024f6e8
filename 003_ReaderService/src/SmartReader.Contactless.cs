using System;

namespace ReaderService
{
    static partial class SmartReader
    {
        #region 非接触卡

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

        public static short RfCardB(out string rStr, string[] str)
        {
            byte[] atqb = new byte[12];
            short st = Reader.rf_request_b(Handle(str), Byte.Parse(str[1]), Byte.Parse(str[2]), atqb);
            rStr = Utils.BinToHexString(atqb, 0, atqb.Length);
            return st;
        }

        public static short RfHaltB(string[] str)
        {
            return Reader.rf_haltb(Handle(str), Utils.HexStringToBin(str[1]));
        }

        public static short MifareAuthKey(string[] str)
        {
            return Reader.rf_authentication_key(Handle(str), Byte.Parse(str[1]), Byte.Parse(str[2]), Utils.HexStringToBin(str[3]));
        }

        public static short MifareWrite(string[] str)
        {
            return Reader.rf_write(Handle(str), Byte.Parse(str[1]), Utils.HexStringToBin(str[2]));
        }

        public static short MifareRead(out string rStr, string[] str)
        {
            byte[] buf = new byte[16];
            short st = Reader.rf_read(Handle(str), Byte.Parse(str[1]), buf);
            rStr = Utils.BinToHexString(buf, 0, buf.Length);
            return st;
        }

        public static short MifareInitValue(string[] str)
        {
            return Reader.rf_initval(Handle(str), Byte.Parse(str[1]), UInt32.Parse(str[2]));
        }

        public static short MifareReadValue(out string rStr, string[] str)
        {
            uint value;
            short st = Reader.rf_readval(Handle(str), Byte.Parse(str[1]), out value);
            rStr = value.ToString();
            return st;
        }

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

        public static short MifareCpuReset(out string rStr, string[] str)
        {
            byte rlen;
            byte[] buf = new byte[256];
            short st = Reader.rf_pro_reset(Handle(str), out rlen, buf);
            rStr = Utils.BinToHexString(buf, 0, rlen);
            return st;
        }

        public static short MifareCpuResetB(string[] str)
        {
            return Reader.rf_attrib(Handle(str), Utils.HexStringToBin(str[1]), Byte.Parse(str[2]), Byte.Parse(str[3]), Byte.Parse(str[4]));
        }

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

        public static short UlcAuthenticationKey(string[] str)
        {
            return Reader.rf_authentication_ulc_key(Handle(str), Utils.HexStringToBin(str[1]));
        }

        public static short UlevAuthenticationKey(string[] str)
        {
            return Reader.rf_authentication_ulev_key(Handle(str), Utils.HexStringToBin(str[1]));
        }

        public static short UlcRead(out string rStr, string[] str)
        {
            byte[] buf = new byte[16];
            short st = Reader.rf_read_ulc(Handle(str), Byte.Parse(str[1]), buf);
            rStr = Utils.BinToHexString(buf, 0, buf.Length);
            return st;
        }

        public static short UlcWrite(string[] str)
        {
            return Reader.rf_write_ulc(Handle(str), Byte.Parse(str[1]), Utils.HexStringToBin(str[2]));
        }

        public static short UlcChangeKey(string[] str)
        {
            return Reader.rf_changekey_ulc(Handle(str), Utils.HexStringToBin(str[1]));
        }

        #endregion

        #region NTAG卡

        public static short NtagAuthenticationPwd(string[] str)
        {
            return Reader.rf_NTAG_Authention(Handle(str), Utils.HexStringToBin(str[1]));
        }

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

        public static short NtagGetCounter(out string rStr, string[] str)
        {
            byte[] buf = new byte[3];
            short st = Reader.rf_NTAG_readCounter(Handle(str), Byte.Parse(str[1]), buf);
            rStr = Utils.BinToHexString(buf, 0, buf.Length);
            return st;
        }

        public static short NtagReadVersion(out string rStr, string[] str)
        {
            int len;
            byte[] buf = new byte[32];
            short st = Reader.rf_NTAG_getVersion(Handle(str), out len, buf);
            rStr = Utils.BinToHexString(buf, 0, len);
            return st;
        }

        public static short NtagReadSIG(out string rStr, string[] str)
        {
            byte[] buf = new byte[32];
            short st = Reader.rf_NTAG_readSIG(Handle(str), buf);
            rStr = Utils.BinToHexString(buf, 0, buf.Length);
            return st;
        }

        #endregion

        #region NDEF

        public static short NdefSetConfig(string[] str)
        {
            return Reader.rf_Tag_SetConfigNdef(Handle(str), UInt16.Parse(str[1]), UInt16.Parse(str[2]));
        }

        public static short NdefGetConfig(out string rStr, string[] str)
        {
            ushort value;
            short st = Reader.rf_Tag_GetConfigNdef(Handle(str), UInt16.Parse(str[1]), out value);
            rStr = value.ToString();
            return st;
        }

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

        public static short NdefRead(out string rStr, string[] str)
        {
            ushort len;
            byte[] buf = new byte[1024];
            short st = Reader.rf_Tag_ReadNdef(Handle(str), buf, out len);
            rStr = Utils.BinToHexString(buf, 0, len);
            return st;
        }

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

        public static short Icode2SetMode(string[] str)
        {
            return Reader.rf_config_mode(Handle(str), Byte.Parse(str[1]), Byte.Parse(str[2]));
        }

        public static short Icode2Inventory(out string rStr, string[] str)
        {
            byte[] info = new byte[9];
            short st = Reader.rf_inventory(Handle(str), Byte.Parse(str[1]), Byte.Parse(str[2]), Byte.Parse(str[3]), info);
            rStr = info[0] + "|" + Utils.BinToHexString(info, 1, 8);
            return st;
        }

        public static short Icode2Select(string[] str)
        {
            return Reader.rf_select_uid(Handle(str), Utils.HexStringToBin(str[1]));
        }

        public static short Icode2Ready(string[] str)
        {
            return Reader.rf_reset_to_ready(Handle(str), Byte.Parse(str[1]), Byte.Parse(str[2]), Utils.HexStringToBin(str[3]));
        }

        public static short Icode2Quiet(string[] str)
        {
            return Reader.rf_stay_quiet(Handle(str), Utils.HexStringToBin(str[1]));
        }

        public static short Icode2Read(out string rStr, string[] str)
        {
            byte num = Byte.Parse(str[6]);
            byte[] buf = new byte[num * 4];
            short st = Reader.rf_read_mulblock(Handle(str), Byte.Parse(str[1]), Byte.Parse(str[2]), Byte.Parse(str[3]),
                Utils.HexStringToBin(str[4]), Byte.Parse(str[5]), num, buf);
            rStr = Utils.BinToHexString(buf, 0, buf.Length);
            return st;
        }

        public static short Icode2Write(string[] str)
        {
            byte[] data = Utils.HexStringToBin(str[5]);
            return Reader.rf_write_mulblock(Handle(str), Byte.Parse(str[1]), Byte.Parse(str[2]), Utils.HexStringToBin(str[3]),
                Byte.Parse(str[4]), (byte)(data.Length / 4), data);
        }

        public static short Icode2WriteAFI(string[] str)
        {
            return Reader.rf_write_AFI(Handle(str), Byte.Parse(str[1]), Byte.Parse(str[2]), Utils.HexStringToBin(str[3]), Byte.Parse(str[4]));
        }

        public static short Icode2WriteDSFID(string[] str)
        {
            return Reader.rf_write_DSFID(Handle(str), Byte.Parse(str[1]), Byte.Parse(str[2]), Utils.HexStringToBin(str[3]), Byte.Parse(str[4]));
        }

        public static short Icode2SetEAS(string[] str)
        {
            return Reader.rf_set_EAS(Handle(str), Byte.Parse(str[1]));
        }

        public static short Icode2Lock(string[] str)
        {
            return Reader.rf_lock_block(Handle(str), Byte.Parse(str[1]), Byte.Parse(str[2]), Utils.HexStringToBin(str[3]), Byte.Parse(str[4]));
        }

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

        public static short UhfInventory(out string rStr, string[] str)
        {
            sbyte rssi;
            byte len;
            byte[] pc = new byte[2], epc = new byte[62], crc = new byte[2];
            short st = Reader.uhf_TAG_Inventory(Handle(str), out rssi, pc, epc, out len, crc);
            rStr = Utils.BinToHexString(pc, 0, 2) + "|" + Utils.BinToHexString(epc, 0, len) + "|" + rssi;
            return st;
        }

        public static short UhfSetSelectMode(string[] str)
        {
            return Reader.uhf_TAG_Select_Mode(Handle(str), Byte.Parse(str[1]));
        }

        public static short UhfSelect(string[] str)
        {
            byte[] epc = Utils.HexStringToBin(str[1]);
            return Reader.uhf_TAG_Select_Set(Handle(str), epc, (byte)epc.Length);
        }

        public static short UhfRead(out string rStr, string[] str)
        {
            byte len;
            short words = Int16.Parse(str[4]);
            byte[] data = new byte[words * 2], pc = new byte[2], epc = new byte[62];
            short st = Reader.uhf_TAG_Read(Handle(str), Utils.HexStringToBin(str[1]), Byte.Parse(str[2]), Int16.Parse(str[3]), words,
                data, pc, epc, out len);
            rStr = Utils.BinToHexString(data, 0, data.Length) + "|" + Utils.BinToHexString(pc, 0, 2) + "|" + Utils.BinToHexString(epc, 0, len);
            return st;
        }

        public static short UhfWrite(out string rStr, string[] str)
        {
            byte len;
            byte[] data = Utils.HexStringToBin(str[4]), pc = new byte[2], epc = new byte[62];
            short st = Reader.uhf_TAG_Write(Handle(str), Utils.HexStringToBin(str[1]), Byte.Parse(str[2]), Int16.Parse(str[3]),
                (short)(data.Length / 2), data, pc, epc, out len);
            rStr = Utils.BinToHexString(pc, 0, 2) + "|" + Utils.BinToHexString(epc, 0, len);
            return st;
        }

        public static short UhfSetLock(string[] str)
        {
            return Reader.uhf_TAG_Lock_Set(Handle(str), Utils.HexStringToBin(str[1]), Utils.HexStringToBin(str[2]));
        }

        public static short UhfKill(string[] str)
        {
            return Reader.uhf_TAG_Kill(Handle(str), Utils.HexStringToBin(str[1]));
        }

        public static short UhfSetRegion(string[] str)
        {
            return Reader.uhf_TAG_Region_Set(Handle(str), Byte.Parse(str[1]));
        }

        public static short UhfSetChannel(string[] str)
        {
            return Reader.uhf_TAG_Channel_Set(Handle(str), Byte.Parse(str[1]));
        }

        public static short UhfGetChannel(out string rStr, string[] str)
        {
            byte channel;
            short st = Reader.uhf_TAG_Channel_Get(Handle(str), out channel);
            rStr = channel.ToString();
            return st;
        }

        public static short UhfSetHFSS(string[] str)
        {
            return Reader.uhf_TAG_HFSS_Set(Handle(str), Byte.Parse(str[1]));
        }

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

        public static short UhfSetCW(string[] str)
        {
            return Reader.uhf_TAG_CW_Set(Handle(str), Byte.Parse(str[1]));
        }

        public static short UhfSetModem(string[] str)
        {
            return Reader.uhf_TAG_Modem_Set(Handle(str), Utils.HexStringToBin(str[1]));
        }

        public static short UhfGetModem(out string rStr, string[] str)
        {
            byte[] buf = new byte[4];
            short st = Reader.uhf_TAG_Modem_Get(Handle(str), buf);
            rStr = Utils.BinToHexString(buf, 0, buf.Length);
            return st;
        }

        #endregion

        #region 低频卡

        public static short LfSetDatarate(string[] str)
        {
            return Reader.LF_Set_Datarate(Handle(str), Int16.Parse(str[1]));
        }

        public static short LfOpenMod(string[] str)
        {
            return Reader.Open_Mod(Handle(str));
        }

        public static short LfCloseMod(string[] str)
        {
            return Reader.Close_Mod(Handle(str));
        }

        public static short T5557WriteFree(string[] str)
        {
            return Reader.E5557_Write_Free(Handle(str), Int16.Parse(str[1]), Int16.Parse(str[2]), Int16.Parse(str[3]), Utils.HexStringToBin(str[4]));
        }

        public static short T5557WritePwd(string[] str)
        {
            return Reader.E5557_Write_Pwd(Handle(str), Int16.Parse(str[1]), Int16.Parse(str[2]), Int16.Parse(str[3]),
                Utils.HexStringToBin(str[4]), Utils.HexStringToBin(str[5]));
        }

        public static short T5557ReadDirect(out string rStr, string[] str)
        {
            byte[] buf = new byte[4];
            short st = Reader.E5557_Direct_Read(Handle(str), Int16.Parse(str[1]), Int16.Parse(str[2]), Int16.Parse(str[3]),
                Utils.HexStringToBin(str[4]), buf);
            rStr = Utils.BinToHexString(buf, 0, buf.Length);
            return st;
        }

        public static short T5557Aor(string[] str)
        {
            return Reader.E5557_Aor(Handle(str), Utils.HexStringToBin(str[1]));
        }

        public static short T5557toId(string[] str)
        {
            return Reader.Build_EM_Card(Handle(str), Utils.HexStringToBin(str[1]));
        }

        public static short IdRestoreT5557(string[] str)
        {
            return Reader.Reset_EM_Card(Handle(str));
        }

        public static short Em4001Read(out string rStr, string[] str)
        {
            byte[] buf = new byte[5];
            short st = Reader.Read_EM_Card(Handle(str), buf);
            rStr = Utils.BinToHexString(buf, 0, buf.Length);
            return st;
        }

        public static short EM4305Write(string[] str)
        {
            return Reader.EM4305_Write(Handle(str), Byte.Parse(str[1]), Utils.HexStringToBin(str[2]));
        }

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

        public static short EM4305Login(string[] str)
        {
            return Reader.EM4305_Login(Handle(str), Utils.HexStringToBin(str[1]));
        }

        public static short EM4305Protect(string[] str)
        {
            return Reader.EM4305_Protect(Handle(str), Byte.Parse(str[1]), Byte.Parse(str[2]));
        }

        public static short EM4305Disable(string[] str)
        {
            return Reader.EM4305_Disable(Handle(str));
        }

        public static short EM4305SetMode(string[] str)
        {
            return Reader.EM4305_SetCardMode(Handle(str), Byte.Parse(str[1]));
        }

        public static short EM4305ToId(string[] str)
        {
            return Reader.EM4305_WriteIDCard(Handle(str), Utils.HexStringToBin(str[1]), Byte.Parse(str[2]), Utils.HexStringToBin(str[3]));
        }

        #endregion
    }
}

// Placeholder while issue work is in progress: not for main's final state.
using System;
namespace ReaderService
{
    static partial class SmartReader
    {
        public static short RfCard(out string rStr, string[] str) { throw new NotImplementedException(); }
        public static short RfHalt(string[] str) { throw new NotImplementedException(); }
        public static short RfCardB(out string rStr, string[] str) { throw new NotImplementedException(); }
        public static short RfHaltB(string[] str) { throw new NotImplementedException(); }
        public static short MifareAuthKey(string[] str) { throw new NotImplementedException(); }
        public static short MifareWrite(string[] str) { throw new NotImplementedException(); }
        public static short MifareRead(out string rStr, string[] str) { throw new NotImplementedException(); }
        public static short MifareInitValue(string[] str) { throw new NotImplementedException(); }
        public static short MifareReadValue(out string rStr, string[] str) { throw new NotImplementedException(); }
        public static short MifareIncrementValue(string[] str) { throw new NotImplementedException(); }
        public static short MifareDecrementValue(string[] str) { throw new NotImplementedException(); }
        public static short MifareCpuReset(out string rStr, string[] str) { throw new NotImplementedException(); }
        public static short MifareCpuResetB(string[] str) { throw new NotImplementedException(); }
        public static short MifareCpuTransmit(out string rStr, string[] str) { throw new NotImplementedException(); }
        public static short UlcAuthenticationKey(string[] str) { throw new NotImplementedException(); }
        public static short UlevAuthenticationKey(string[] str) { throw new NotImplementedException(); }
        public static short UlcRead(out string rStr, string[] str) { throw new NotImplementedException(); }
        public static short UlcWrite(string[] str) { throw new NotImplementedException(); }
        public static short UlcChangeKey(string[] str) { throw new NotImplementedException(); }
        public static short NtagAuthenticationPwd(string[] str) { throw new NotImplementedException(); }
        public static short NtagRead(out string rStr, string[] str) { throw new NotImplementedException(); }
        public static short NtagWrite(string[] str) { throw new NotImplementedException(); }
        public static short NtagGetCounter(out string rStr, string[] str) { throw new NotImplementedException(); }
        public static short NtagReadVersion(out string rStr, string[] str) { throw new NotImplementedException(); }
        public static short NtagReadSIG(out string rStr, string[] str) { throw new NotImplementedException(); }
        public static short NdefSetConfig(string[] str) { throw new NotImplementedException(); }
        public static short NdefGetConfig(out string rStr, string[] str) { throw new NotImplementedException(); }
        public static short NdefCheck(out string rStr, string[] str) { throw new NotImplementedException(); }
        public static short NdefFormat(string[] str) { throw new NotImplementedException(); }
        public static short NdefRead(out string rStr, string[] str) { throw new NotImplementedException(); }
        public static short NdefWrite(string[] str) { throw new NotImplementedException(); }
        public static short NdefErase(string[] str) { throw new NotImplementedException(); }
        public static short NdefReset(string[] str) { throw new NotImplementedException(); }
        public static short Icode2SetMode(string[] str) { throw new NotImplementedException(); }
        public static short Icode2Inventory(out string rStr, string[] str) { throw new NotImplementedException(); }
        public static short Icode2Select(string[] str) { throw new NotImplementedException(); }
        public static short Icode2Ready(string[] str) { throw new NotImplementedException(); }
        public static short Icode2Quiet(string[] str) { throw new NotImplementedException(); }
        public static short Icode2Read(out string rStr, string[] str) { throw new NotImplementedException(); }
        public static short Icode2Write(string[] str) { throw new NotImplementedException(); }
        public static short Icode2WriteAFI(string[] str) { throw new NotImplementedException(); }
        public static short Icode2WriteDSFID(string[] str) { throw new NotImplementedException(); }
        public static short Icode2SetEAS(string[] str) { throw new NotImplementedException(); }
        public static short Icode2Lock(string[] str) { throw new NotImplementedException(); }
        public static short Icode2LockAFI(string[] str) { throw new NotImplementedException(); }
        public static short Icode2LockDSFID(string[] str) { throw new NotImplementedException(); }
        public static short Icode2LockEAS(string[] str) { throw new NotImplementedException(); }
        public static short UhfInventory(out string rStr, string[] str) { throw new NotImplementedException(); }
        public static short UhfSetSelectMode(string[] str) { throw new NotImplementedException(); }
        public static short UhfSelect(string[] str) { throw new NotImplementedException(); }
        public static short UhfRead(out string rStr, string[] str) { throw new NotImplementedException(); }
        public static short UhfWrite(out string rStr, string[] str) { throw new NotImplementedException(); }
        public static short UhfSetLock(string[] str) { throw new NotImplementedException(); }
        public static short UhfKill(string[] str) { throw new NotImplementedException(); }
        public static short UhfSetRegion(string[] str) { throw new NotImplementedException(); }
        public static short UhfSetChannel(string[] str) { throw new NotImplementedException(); }
        public static short UhfGetChannel(out string rStr, string[] str) { throw new NotImplementedException(); }
        public static short UhfSetHFSS(string[] str) { throw new NotImplementedException(); }
        public static short UhfSetPaPower(string[] str) { throw new NotImplementedException(); }
        public static short UhfGetPaPower(out string rStr, string[] str) { throw new NotImplementedException(); }
        public static short UhfSetCW(string[] str) { throw new NotImplementedException(); }
        public static short UhfSetModem(string[] str) { throw new NotImplementedException(); }
        public static short UhfGetModem(out string rStr, string[] str) { throw new NotImplementedException(); }
        public static short LfSetDatarate(string[] str) { throw new NotImplementedException(); }
        public static short LfOpenMod(string[] str) { throw new NotImplementedException(); }
        public static short LfCloseMod(string[] str) { throw new NotImplementedException(); }
        public static short T5557WriteFree(string[] str) { throw new NotImplementedException(); }
        public static short T5557WritePwd(string[] str) { throw new NotImplementedException(); }
        public static short T5557ReadDirect(out string rStr, string[] str) { throw new NotImplementedException(); }
        public static short T5557Aor(string[] str) { throw new NotImplementedException(); }
        public static short T5557toId(string[] str) { throw new NotImplementedException(); }
        public static short IdRestoreT5557(string[] str) { throw new NotImplementedException(); }
        public static short Em4001Read(out string rStr, string[] str) { throw new NotImplementedException(); }
        public static short EM4305Write(string[] str) { throw new NotImplementedException(); }
        public static short EM4305ReadBiphase(out string rStr, string[] str) { throw new NotImplementedException(); }
        public static short EM4305ReadManchester(out string rStr, string[] str) { throw new NotImplementedException(); }
        public static short EM4305Login(string[] str) { throw new NotImplementedException(); }
        public static short EM4305Protect(string[] str) { throw new NotImplementedException(); }
        public static short EM4305Disable(string[] str) { throw new NotImplementedException(); }
        public static short EM4305SetMode(string[] str) { throw new NotImplementedException(); }
        public static short EM4305ToId(string[] str) { throw new NotImplementedException(); }
    }
}

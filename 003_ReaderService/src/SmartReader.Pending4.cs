// Placeholder while issue work is in progress: not for main's final state.
using System;
namespace ReaderService
{
    static partial class SmartReader
    {
        public static short CpuReset(out string rStr, string[] str) { throw new NotImplementedException(); }
        public static short CpuTransmit(out string rStr, string[] str) { throw new NotImplementedException(); }
        public static short CpuSetBaud(string[] str) { throw new NotImplementedException(); }
        public static short AT24CWrite(string[] str) { throw new NotImplementedException(); }
        public static short AT24CRead(out string rStr, string[] str) { throw new NotImplementedException(); }
        public static short AT45D041Write(string[] str) { throw new NotImplementedException(); }
        public static short AT45D041Read(out string rStr, string[] str) { throw new NotImplementedException(); }
        public static short SLE4442Read(out string rStr, string[] str) { throw new NotImplementedException(); }
        public static short SLE4442Write(string[] str) { throw new NotImplementedException(); }
        public static short Sle4442VerifySC(string[] str) { throw new NotImplementedException(); }
        public static short Sle4442ChangeSC(string[] str) { throw new NotImplementedException(); }
        public static short Sle4442ReadSC(out string rStr, string[] str) { throw new NotImplementedException(); }
        public static short Sle4442ReadCounter(out string rStr, string[] str) { throw new NotImplementedException(); }
        public static short Sle4442ReadProBit(out string rStr, string[] str) { throw new NotImplementedException(); }
        public static short Sle4442Protect(string[] str) { throw new NotImplementedException(); }
        public static short Sle4428Read(out string rStr, string[] str) { throw new NotImplementedException(); }
        public static short Sle4428Write(string[] str) { throw new NotImplementedException(); }
        public static short Sle4428VerifySC(string[] str) { throw new NotImplementedException(); }
        public static short Sle4428ChangeSC(string[] str) { throw new NotImplementedException(); }
        public static short Sle4428ReadSC(out string rStr, string[] str) { throw new NotImplementedException(); }
        public static short Sle4428ReadCounter(out string rStr, string[] str) { throw new NotImplementedException(); }
        public static short Sle4428ReadWithPro(out string rStr, string[] str) { throw new NotImplementedException(); }
        public static short Sle4428WritePro(string[] str) { throw new NotImplementedException(); }
        public static short Sle4428Portect(string[] str) { throw new NotImplementedException(); }
        public static short AT88SC102Read(out string rStr, string[] str) { throw new NotImplementedException(); }
        public static short AT88SC102Write(string[] str) { throw new NotImplementedException(); }
        public static short AT88Sc102Erase(string[] str) { throw new NotImplementedException(); }
        public static short AT88SC102VerifySC(string[] str) { throw new NotImplementedException(); }
        public static short AT88SC102ChangeSC(string[] str) { throw new NotImplementedException(); }
        public static short AT88SC102ReadSC(out string rStr, string[] str) { throw new NotImplementedException(); }
        public static short AT88SC102ReadCounter(out string rStr, string[] str) { throw new NotImplementedException(); }
        public static short AT88SC102VerifyEraseKey(string[] str) { throw new NotImplementedException(); }
        public static short AT88SC102ChangeEraseKey(string[] str) { throw new NotImplementedException(); }
        public static short AT88SC102ReadEraseKey(out string rStr, string[] str) { throw new NotImplementedException(); }
        public static short AT88SC102ReadEraseCounter(out string rStr, string[] str) { throw new NotImplementedException(); }
        public static short AT88SC102PrRdClear(string[] str) { throw new NotImplementedException(); }
        public static short AT88SC102SimulatePsnl(string[] str) { throw new NotImplementedException(); }
        public static short AT88SC102Psnl(string[] str) { throw new NotImplementedException(); }
        public static short AT88SC1604Read(out string rStr, string[] str) { throw new NotImplementedException(); }
        public static short AT88SC1604Write(string[] str) { throw new NotImplementedException(); }
        public static short AT88SC1604Erase(string[] str) { throw new NotImplementedException(); }
        public static short AT88SC1604VerifySC(string[] str) { throw new NotImplementedException(); }
        public static short AT88SC1604ChangeSC(string[] str) { throw new NotImplementedException(); }
        public static short AT88SC1604ReadSC(out string rStr, string[] str) { throw new NotImplementedException(); }
        public static short AT88SC1604ReadCounter(out string rStr, string[] str) { throw new NotImplementedException(); }
        public static short AT88SC1604VerifyEraseKey(string[] str) { throw new NotImplementedException(); }
        public static short AT88SC1604ChangeEraseKey(string[] str) { throw new NotImplementedException(); }
        public static short AT88SC1604ReadEraseKey(out string rStr, string[] str) { throw new NotImplementedException(); }
        public static short AT88SC1604ReadEraseKeyCounter(out string rStr, string[] str) { throw new NotImplementedException(); }
        public static short AT88SC1604PrRdClear(string[] str) { throw new NotImplementedException(); }
        public static short AT88SC1604SimulatePsnl(string[] str) { throw new NotImplementedException(); }
        public static short AT88SC1604Psnl(string[] str) { throw new NotImplementedException(); }
        public static short AT88SC1608Reset(out string rStr, string[] str) { throw new NotImplementedException(); }
        public static short AT88SC1608ReadUser(out string rStr, string[] str) { throw new NotImplementedException(); }
        public static short AT88SC1608WriteUser(string[] str) { throw new NotImplementedException(); }
        public static short AT88SC1608ReadConfig(out string rStr, string[] str) { throw new NotImplementedException(); }
        public static short AT88SC1608WriteConfig(string[] str) { throw new NotImplementedException(); }
        public static short AT88SC1608VerifyPwd(string[] str) { throw new NotImplementedException(); }
        public static short AT88SC1608ChangePwd(string[] str) { throw new NotImplementedException(); }
        public static short AT88SC1608ReadPwd(out string rStr, string[] str) { throw new NotImplementedException(); }
        public static short AT88SC1608ReadPwdCounter(out string rStr, string[] str) { throw new NotImplementedException(); }
        public static short AT88SC1608ReadAR(out string rStr, string[] str) { throw new NotImplementedException(); }
        public static short AT88SC1608WriteAR(string[] str) { throw new NotImplementedException(); }
        public static short AT88SC1608ReadFuse(out string rStr, string[] str) { throw new NotImplementedException(); }
        public static short AT88SC1608Psnl(string[] str) { throw new NotImplementedException(); }
        public static short AT88SC153Reset(out string rStr, string[] str) { throw new NotImplementedException(); }
        public static short AT88SC153ReadUser(out string rStr, string[] str) { throw new NotImplementedException(); }
        public static short AT88SC153WriteUser(string[] str) { throw new NotImplementedException(); }
        public static short AT88SC153ReadConfig(out string rStr, string[] str) { throw new NotImplementedException(); }
        public static short AT88SC153WriteConfig(string[] str) { throw new NotImplementedException(); }
        public static short AT88SC153VerifyPwd(string[] str) { throw new NotImplementedException(); }
        public static short AT88SC153ChangePwd(string[] str) { throw new NotImplementedException(); }
        public static short AT88SC153ReadPwd(out string rStr, string[] str) { throw new NotImplementedException(); }
        public static short AT88SC153ReadPwdCounter(out string rStr, string[] str) { throw new NotImplementedException(); }
        public static short AT88SC153ReadAR(out string rStr, string[] str) { throw new NotImplementedException(); }
        public static short AT88SC153WriteAR(string[] str) { throw new NotImplementedException(); }
        public static short AT88SC153ReadDCR(out string rStr, string[] str) { throw new NotImplementedException(); }
        public static short AT88SC153WriteDCR(string[] str) { throw new NotImplementedException(); }
        public static short AT88SC153ReadFuse(out string rStr, string[] str) { throw new NotImplementedException(); }
        public static short AT88SC153WriteFuse(string[] str) { throw new NotImplementedException(); }
        public static short AT88SC153Psnl(string[] str) { throw new NotImplementedException(); }
        public static short MagneticStripRead(out string rStr, string[] str) { throw new NotImplementedException(); }
        public static short IdentityRead(out string rStr, string[] str) { throw new NotImplementedException(); }
        public static short SocialSecurityReadInfo(out string rStr, string[] str) { throw new NotImplementedException(); }
        public static short HealthReadNumber(out string rStr, string[] str) { throw new NotImplementedException(); }
        public static short BankReadNumber(out string rStr, string[] str) { throw new NotImplementedException(); }
        public static short GetCardAuthority(out string rStr, string[] str) { throw new NotImplementedException(); }
    }
}

/*
 * Drives the reader service's contactless, UHF and low-frequency tag commands through
 * ReaderClient, with one xUnit test per tag family. Every test opens a client and calls the shared
 * Connect helper, which configures one tag set for all tests and returns the handle passed to
 * every command. Ok is used where success is expected, and Call where a negative code and message
 * are expected. Each test ends with command 11.
 */
using System;
using Xunit;

namespace ReaderService.Tests
{
    public class ContactlessTests
    {
        /// <summary>
        /// The ICODE UID is both configured and expected back, so the tests compare against this
        /// one constant.
        /// </summary>
        private const string IcodeUid = "E004010012345678";

        /// <summary>
        /// UseCards runs after the client is built but before Connect, so the configuration is in
        /// place before a handle is requested.
        /// </summary>
        private static int Connect(ReaderClient client)
        {
            ReaderClient.UseCards("mifare_uid=A1B2C3D4", "typeb_atqb=5011223344000000000081C1", "cpu_ats=0D78F7B102",
                "ul_uid=04112233445566", "ntag_uid=04A1B2C3D4E5F6", "icode_uid=" + IcodeUid,
                "uhf_epc=300833B2DDD9014000000000", "uhf_rssi=-52", "em_id=0102030405", "t5557_pwd=01020304",
                "em4305_uid=11223344");
            return client.Connect();
        }

        [Fact]
        public void MifareBlocksAndValues()
        {
            using (ReaderClient client = new ReaderClient())
            {
                int icdev = Connect(client);
                // 50 with 1 returns the configured mifare_uid.
                Assert.Equal("A1B2C3D4", client.Ok(50, icdev, 1)[0]);
                // 54 with key FFFFFFFFFFFF for block 8 comes before the block write and read; the
                // last test shows a different key gives -5.
                client.Ok(54, icdev, 0, 8, "FFFFFFFFFFFF");
                client.Ok(55, icdev, 8, "00112233445566778899AABBCCDDEEFF");
                Assert.Equal("00112233445566778899AABBCCDDEEFF", client.Ok(56, icdev, 8)[0]);
                // Value block 9 is set to 100, 59 adds 20 and 60 takes 5, so 58 reads 100 + 20 - 5
                // = 115.
                client.Ok(57, icdev, 9, 100);
                client.Ok(59, icdev, 9, 20);
                client.Ok(60, icdev, 9, 5);
                Assert.Equal("115", client.Ok(58, icdev, 9)[0]);
                client.Ok(51, icdev);
                client.Ok(11, icdev);
            }
        }

        [Fact]
        public void TypeBAndCpuApdus()
        {
            using (ReaderClient client = new ReaderClient())
            {
                int icdev = Connect(client);
                Assert.Equal("0D78F7B102", client.Ok(65, icdev)[0]);
                // Substring(2, 8) skips the first hex byte of the ATQB and takes the next four;
                // with the configured 5011223344… it yields 11223344.
                string atqb = client.Ok(52, icdev, 0, 0)[0];
                client.Ok(66, icdev, atqb.Substring(2, 8), 0, 0, 0);
                string challenge = client.Ok(67, icdev, "0084000008")[0];
                Assert.Equal(20, challenge.Length);
                Assert.EndsWith("9000", challenge);
                Assert.Equal("6D00", client.Ok(67, icdev, "00A4040000")[0]);
                client.Ok(53, icdev, atqb.Substring(2, 8));
                // After 53 with that same identifier, 52 gets -4.
                Assert.Equal("-4", client.Call(52, icdev, 0, 0)[0]);
                client.Ok(11, icdev);
            }
        }

        [Fact]
        public void UltralightPagesAndKeys()
        {
            using (ReaderClient client = new ReaderClient())
            {
                int icdev = Connect(client);
                // 70 is called with one 16-byte key, 74 changes it, and a second 70 succeeds with
                // the new key.
                client.Ok(70, icdev, "49454D4B41455242214E4143554F5946");
                client.Ok(71, icdev, "FFFFFFFF");
                client.Ok(73, icdev, 8, "11223344");
                // Only the prefix is checked, since the read result may be longer than the one
                // page written.
                Assert.StartsWith("11223344", client.Ok(72, icdev, 8)[0]);
                client.Ok(74, icdev, "000102030405060708090A0B0C0D0E0F");
                client.Ok(70, icdev, "000102030405060708090A0B0C0D0E0F");
                client.Ok(11, icdev);
            }
        }

        [Fact]
        public void NtagPagesAndCounter()
        {
            using (ReaderClient client = new ReaderClient())
            {
                int icdev = Connect(client);
                client.Ok(80, icdev, "FFFFFFFF");
                client.Ok(82, icdev, 16, "A1A2A3A4");
                // The counter is captured before page 16 is read and must differ afterwards, so
                // the read between the two captures changes it.
                string counter = client.Ok(83, icdev, 2)[0];
                Assert.StartsWith("A1A2A3A4", client.Ok(81, icdev, 16)[0]);
                Assert.NotEqual(counter, client.Ok(83, icdev, 2)[0]);
                client.Ok(11, icdev);
            }
        }

        [Fact]
        public void NdefWrittenErasedAndReset()
        {
            using (ReaderClient client = new ReaderClient())
            {
                int icdev = Connect(client);
                // 93 comes before the NDEF write; 92 reports 2 after the write and 0 after 97.
                client.Ok(93, icdev);
                client.Ok(95, icdev, "D101055402656E4869");
                Assert.Equal("D101055402656E4869", client.Ok(94, icdev)[0]);
                Assert.Equal("2", client.Ok(92, icdev)[0]);
                client.Ok(96, icdev);
                // After 96 the message reads back as a single empty string.
                Assert.Equal(new[] { "" }, client.Ok(94, icdev));
                // The value 500 set with 90 for 3 is read back by 91 for 3.
                client.Ok(90, icdev, 3, 500);
                Assert.Equal("500", client.Ok(91, icdev, 3)[0]);
                client.Ok(97, icdev);
                Assert.Equal("0", client.Ok(92, icdev)[0]);
                client.Ok(11, icdev);
            }
        }

        [Fact]
        public void Icode2BlocksAfiAndDsfid()
        {
            using (ReaderClient client = new ReaderClient())
            {
                int icdev = Connect(client);
                // Index 1 of the 101 result holds the UID.
                Assert.Equal(IcodeUid, client.Ok(101, icdev, 0, 0, 0)[1]);
                client.Ok(102, icdev, IcodeUid);
                client.Ok(106, icdev, 1, 0, IcodeUid, 3, "0102030405060708");
                Assert.Equal("0102030405060708", client.Ok(105, icdev, 0, 1, 0, IcodeUid, 3, 2)[0]);
                client.Ok(107, icdev, 0, 1, IcodeUid, 7);
                client.Ok(108, icdev, 0, 1, IcodeUid, 9);
                // Passing 7, the value given to 107, finds the tag and returns 9, the value given
                // to 108, with the UID; passing 8 instead gives -4.
                Assert.Equal(new[] { "9", IcodeUid }, client.Ok(101, icdev, 1, 7, 0));
                Assert.Equal("-4", client.Call(101, icdev, 1, 8, 0)[0]);
                client.Ok(11, icdev);
            }
        }

        [Fact]
        public void UhfMemoryAndSettings()
        {
            using (ReaderClient client = new ReaderClient())
            {
                int icdev = Connect(client);
                // The three results are 3000, the configured EPC and the configured RSSI.
                Assert.Equal(new[] { "3000", "300833B2DDD9014000000000", "-52" }, client.Ok(120, icdev));
                client.Ok(124, icdev, "00000000", 3, 2, "CAFE0001");
                // The read repeats the write's first three arguments and adds a count.
                Assert.Equal("CAFE0001", client.Ok(123, icdev, "00000000", 3, 2, 2)[0]);
                client.Ok(127, icdev, 3);
                // Each setting is written and read back: 14 via 128/129, 2600 via 131/132 and
                // 01020304 via 134/135.
                client.Ok(128, icdev, 14);
                Assert.Equal("14", client.Ok(129, icdev)[0]);
                client.Ok(131, icdev, 2600);
                Assert.Equal("2600", client.Ok(132, icdev)[0]);
                client.Ok(134, icdev, "01020304");
                Assert.Equal("01020304", client.Ok(135, icdev)[0]);
                client.Ok(11, icdev);
            }
        }

        [Fact]
        public void LfT5557EmAndEm4305()
        {
            using (ReaderClient client = new ReaderClient())
            {
                int icdev = Connect(client);
                client.Ok(151, icdev);
                client.Ok(153, icdev, 0, 2, 0, "11223344");
                // The block written by 153 is read back by 155 with the same leading arguments.
                Assert.Equal("11223344", client.Ok(155, icdev, 0, 2, 0, "00000000")[0]);
                client.Ok(157, icdev, "0A0B0C0D0E");
                Assert.Equal("0A0B0C0D0E", client.Ok(159, icdev)[0]);
                // 157 replaced the ID that 159 reports, and after 158, 159 returns the configured
                // em_id again.
                client.Ok(158, icdev);
                Assert.Equal("0102030405", client.Ok(159, icdev)[0]);
                // 163 comes before the write to block 5 and its read-back.
                client.Ok(163, icdev, "00000000");
                client.Ok(160, icdev, 5, "55667788");
                Assert.Equal("55667788", client.Ok(162, icdev, 5)[0]);
                client.Ok(152, icdev);
                client.Ok(11, icdev);
            }
        }

        [Fact]
        public void WrongKeysAndLockedBlocksFail()
        {
            using (ReaderClient client = new ReaderClient())
            {
                int icdev = Connect(client);
                client.Ok(50, icdev, 1);
                // This key differs from the FFFFFFFFFFFF used in the block test and gives -5,
                // after which block 12 cannot be read (-9).
                Assert.Equal(new[] { "-5", "密钥认证失败" }, client.Call(54, icdev, 0, 12, "000000000000"));
                Assert.Equal(new[] { "-9", "未认证或未校验密码" }, client.Call(56, icdev, 12));
                Assert.Equal(new[] { "-6", "密码错误" }, client.Call(80, icdev, "00000000"));
                // 110 on block 20 makes the later write to that block fail with -7.
                client.Ok(110, icdev, 0, 1, IcodeUid, 20);
                Assert.Equal(new[] { "-7", "数据已锁定，不能写入" }, client.Call(106, icdev, 0, 1, IcodeUid, 20, "00000000"));
                client.Ok(11, icdev);
            }
        }
    }
}

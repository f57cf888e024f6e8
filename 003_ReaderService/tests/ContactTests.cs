/*
 * Drives the reader service's contact-card commands end to end through ReaderClient, with one
 * xUnit test per card family. Each test first passes ReaderClient.UseCards name=value strings that
 * describe the cards present. It then opens a client in a using block and takes the int handle
 * from Connect, which is the second argument of every numbered command. Ok is used where a call
 * must succeed, and its string results are checked by index; Call is used where a negative code,
 * sometimes with a message, is expected. Every test ends by sending command 11 with the handle.
 */
using System;
using System.IO;
using Xunit;

namespace ReaderService.Tests
{
    public class ContactTests
    {
        [Fact]
        public void CpuAndSamResetAndAnswer()
        {
            // The two ATR values configured here are exactly what command 200 must return for slot
            // 0 and slot 1 below.
            ReaderClient.UseCards("cpu_atr=3B020102", "sam1_atr=3B0203");
            using (ReaderClient client = new ReaderClient())
            {
                int icdev = client.Connect();
                Assert.Equal("3B020102", client.Ok(200, icdev, 0)[0]);
                Assert.Equal("3B0203", client.Ok(200, icdev, 1)[0]);
                string challenge = client.Ok(201, icdev, 0, "0084000008")[0];
                // The last byte of the APDU, 08, is the expected length: 8 bytes give 16 hex
                // digits, and the 9000 status adds 4, making 20 in total.
                Assert.Equal(20, challenge.Length);
                Assert.EndsWith("9000", challenge);
                Assert.Equal("6D00", client.Ok(201, icdev, 1, "00A4040000")[0]);
                client.Ok(202, icdev, 1, 3);
                // No card is configured for slot 2, so 200 on that slot is expected to give -4
                // rather than succeed.
                Assert.Equal("-4", client.Call(200, icdev, 2)[0]);
                client.Ok(11, icdev);
            }
        }

        [Fact]
        public void AT24CAndAT45D041WrittenThenReadBack()
        {
            // Empty values configure the memory cards with no preset data, so each read-back
            // checks only bytes the test itself wrote.
            ReaderClient.UseCards("at24c02=", "at24c1024=", "at45d041=");
            using (ReaderClient client = new ReaderClient())
            {
                int icdev = client.Connect();
                // The third argument selects the device (2, 1024, or 2047 with commands 207/208),
                // then comes an address; writes add hex data, and reads add a byte count, here 3
                // for the 3 bytes written.
                client.Ok(205, icdev, 2, 16, "A1B2C3");
                Assert.Equal("A1B2C3", client.Ok(206, icdev, 2, 16, 3)[0]);
                // Address 100000 is above 65535, so this pair checks that a large address reaches
                // the same place for the write and the read.
                client.Ok(205, icdev, 1024, 100000, "0D0E");
                Assert.Equal("0D0E", client.Ok(206, icdev, 1024, 100000, 2)[0]);
                client.Ok(207, icdev, 2047, 200, "0102");
                Assert.Equal("0102", client.Ok(208, icdev, 2047, 200, 2)[0]);
                client.Ok(11, icdev);
            }
        }

        [Fact]
        public void Sle4442CodeWriteAndProtection()
        {
            ReaderClient.UseCards("sle4442=");
            using (ReaderClient client = new ReaderClient())
            {
                int icdev = client.Connect();
                // Code FFFFFF is presented before any write; the last test shows that a write
                // without a correct code is refused with -9.
                client.Ok(212, icdev, "FFFFFF");
                client.Ok(211, icdev, 4, "5A5A");
                Assert.Equal("5A5A", client.Ok(210, icdev, 4, 2)[0]);
                // 217 at address 4 with the bytes already stored there; 216 then reports CFFFFFFF,
                // where 0xCF is 11001111 with bits 4 and 5 clear, matching addresses 4 and 5.
                client.Ok(217, icdev, 4, "5A5A");
                Assert.Equal("CFFFFFFF", client.Ok(216, icdev)[0]);
                // Address 5 is one of the two bytes just covered, so a write there fails with -7
                // and its message.
                Assert.Equal(new[] { "-7", "数据已锁定，不能写入" }, client.Call(211, icdev, 5, "00"));
                // 213 changes the code to 123456 and 214 reads it back; the counter from 215 stays
                // at 3 after correct presentations, and the final 213 sets the code back to
                // FFFFFF.
                client.Ok(213, icdev, "123456");
                Assert.Equal("123456", client.Ok(214, icdev)[0]);
                Assert.Equal("3", client.Ok(215, icdev)[0]);
                client.Ok(213, icdev, "FFFFFF");
                client.Ok(11, icdev);
            }
        }

        [Fact]
        public void Sle4428CodeWriteAndProtection()
        {
            ReaderClient.UseCards("sle4428=");
            using (ReaderClient client = new ReaderClient())
            {
                int icdev = client.Connect();
                // Follows the same steps as the SLE4442 test, but with a two-byte code FFFF, and
                // 225 reports 8 instead of 3.
                client.Ok(222, icdev, "FFFF");
                client.Ok(221, icdev, 100, "1122");
                Assert.Equal("1122", client.Ok(220, icdev, 100, 2)[0]);
                client.Ok(227, icdev, 200, "33");
                client.Ok(228, icdev, 101, "22");
                // 226 returns the data plus one flag per byte: after 228 at address 101, the flags
                // for addresses 100 and 101 read 00 and 01.
                Assert.Equal(new[] { "1122", "0001" }, client.Ok(226, icdev, 100, 2));
                // 227 at address 200 both stores 33 and sets its flag, so the later write of 44
                // there is refused with -7.
                Assert.Equal(new[] { "33", "01" }, client.Ok(226, icdev, 200, 1));
                Assert.Equal("-7", client.Call(221, icdev, 200, "44")[0]);
                client.Ok(223, icdev, "1234");
                Assert.Equal("1234", client.Ok(224, icdev)[0]);
                Assert.Equal("8", client.Ok(225, icdev)[0]);
                client.Ok(11, icdev);
            }
        }

        [Fact]
        public void AT88SC102And1604ZonesCodesAndEraseKeys()
        {
            ReaderClient.UseCards("at88sc102=", "at88sc1604=");
            using (ReaderClient client = new ReaderClient())
            {
                int icdev = client.Connect();
                // Commands in the 230s take no zone argument, and those in the 250s take 3 as an
                // extra leading argument; each block presents FFFF before its writes.
                client.Ok(233, icdev, "FFFF");
                client.Ok(232, icdev, 1, 0, 4);
                client.Ok(231, icdev, 1, 0, "12345678");
                Assert.Equal("12345678", client.Ok(230, icdev, 1, 0, 4)[0]);
                // 237 is given FFFFFFFF, then 238 stores new bytes that 239 reads back, and 240
                // then reports 8.
                client.Ok(237, icdev, 2, "FFFFFFFF");
                client.Ok(238, icdev, 2, "01020304");
                Assert.Equal("01020304", client.Ok(239, icdev, 2)[0]);
                Assert.Equal("8", client.Ok(240, icdev, 2)[0]);
                client.Ok(234, icdev, "ABCD");
                Assert.Equal("ABCD", client.Ok(235, icdev)[0]);
                Assert.Equal("4", client.Ok(236, icdev)[0]);

                client.Ok(253, icdev, 3, "FFFF");
                client.Ok(252, icdev, 3, 10, 2);
                client.Ok(251, icdev, 3, 10, "ABCD");
                Assert.Equal("ABCD", client.Ok(250, icdev, 3, 10, 2)[0]);
                client.Ok(254, icdev, 3, "5566");
                Assert.Equal("5566", client.Ok(255, icdev, 3)[0]);
                client.Ok(257, icdev, 3, "FFFF");
                client.Ok(258, icdev, 3, "7788");
                Assert.Equal("7788", client.Ok(259, icdev, 3)[0]);
                Assert.Equal("8", client.Ok(260, icdev, 3)[0]);
                // No code was presented for zone 4 as it was through 253 for zone 3, and reading
                // it gives -9.
                Assert.Equal("-9", client.Call(250, icdev, 4, 0, 1)[0]);
                client.Ok(11, icdev);
            }
        }

        [Fact]
        public void AT88SC1608And153ZonesPasswordsAndFuses()
        {
            // Distinct ATRs let 270 and 290 show which configured card each command family
            // reaches.
            ReaderClient.UseCards("at88sc1608=3BB2110010800001", "at88sc153=3BB2110010800002");
            using (ReaderClient client = new ReaderClient())
            {
                int icdev = client.Connect();
                Assert.Equal("3BB2110010800001", client.Ok(270, icdev)[0]);
                // 275 with FFFFFF comes before the zone 3 writes at offset 0; 276 stores a value
                // that 277 returns, and 278 gives 8.
                client.Ok(275, icdev, 3, 0, "FFFFFF");
                client.Ok(272, icdev, 3, 0, "C0FFEE");
                Assert.Equal("C0FFEE", client.Ok(271, icdev, 3, 0, 3)[0]);
                client.Ok(276, icdev, 3, 0, "010203");
                Assert.Equal("010203", client.Ok(277, icdev, 3, 0)[0]);
                Assert.Equal("8", client.Ok(278, icdev, 3, 0)[0]);
                client.Ok(274, icdev, 16, "AABB");
                Assert.Equal("AABB", client.Ok(273, icdev, 16, 2)[0]);
                client.Ok(280, icdev, 3, "5A");
                Assert.Equal("5A", client.Ok(279, icdev, 3)[0]);

                Assert.Equal("3BB2110010800002", client.Ok(290, icdev)[0]);
                client.Ok(295, icdev, 1, 0, "FFFFFF");
                client.Ok(292, icdev, 1, 5, "77");
                Assert.Equal("77", client.Ok(291, icdev, 1, 5, 1)[0]);
                // 302 writes A5, which 301 reads back; after 304 with 02 and then 305, 303 reports
                // 03, one more than the value written.
                client.Ok(302, icdev, "A5");
                Assert.Equal("A5", client.Ok(301, icdev)[0]);
                client.Ok(304, icdev, "02");
                client.Ok(305, icdev);
                Assert.Equal("03", client.Ok(303, icdev)[0]);
                // The write to zone 8 is refused with -7.
                Assert.Equal("-7", client.Call(294, icdev, 8, "00")[0]);
                client.Ok(11, icdev);
            }
        }

        [Fact]
        public void MagneticStripeTracks()
        {
            // Only two tracks are configured, so the third element of the 500 result is an empty
            // string.
            ReaderClient.UseCards("track1=%B123^TEST^25?", "track2=;123=25?");
            using (ReaderClient client = new ReaderClient())
            {
                int icdev = client.Connect();
                Assert.Equal(new[] { "%B123^TEST^25?", ";123=25?", "" }, client.Ok(500, icdev, 30));
                client.Ok(11, icdev);
            }
        }

        [Fact]
        public void IdentityCardFieldsPhotoAndNumber()
        {
            ReaderClient.UseCards("id_name=李四", "id_sex=女", "id_nation=汉", "id_birthday=19850203",
                "id_address=上海市1号", "id_number=310101198502030021", "id_department=上海市公安局",
                "id_expiry=20150101-20350101", "id_card_number=0102030405060708");
            // A GUID in the name keeps repeated runs from reusing a file, and the test reads and
            // deletes the file itself.
            string photo = Path.Combine(Path.GetTempPath(), "id-" + Guid.NewGuid() + ".bmp");
            using (ReaderClient client = new ReaderClient())
            {
                int icdev = client.Connect();
                // The argument has forward slashes turned into backslashes, while the test reads
                // the file at the unaltered path.
                Assert.Equal(new[] { "李四", "女", "汉", "19850203", "上海市1号", "310101198502030021", "上海市公安局",
                    "20150101-20350101" }, client.Ok(501, icdev, photo.Replace('/', '\\')));
                byte[] bmp = File.ReadAllBytes(photo);
                // A BMP starts with the bytes 0x42 0x4D, and the Int32 at offset 2 holds the whole
                // file size, so these two checks confirm a complete bitmap.
                Assert.Equal(new byte[] { 0x42, 0x4D }, new[] { bmp[0], bmp[1] });
                Assert.Equal(BitConverter.ToInt32(bmp, 2), bmp.Length);
                File.Delete(photo);
                // id_card_number is not among the eight fields returned by 501; it comes from 600.
                Assert.Equal("0102030405060708", client.Ok(600, icdev)[0]);
                client.Ok(11, icdev);
            }
        }

        [Fact]
        public void SocialSecurityHealthAndBankNumbers()
        {
            ReaderClient.UseCards("ss_card_no=S123", "ss_name=王五", "ss_sex=男", "ss_nation=回", "ss_id=X9",
                "ss_birthday=20000101", "health_card_no=H456", "bank_card_no=6222789");
            using (ReaderClient client = new ReaderClient())
            {
                int icdev = client.Connect();
                // The six fields come back in the order card number, name, sex, nation, id,
                // birthday; the health and bank numbers need their own commands.
                Assert.Equal(new[] { "S123", "王五", "男", "回", "X9", "20000101" }, client.Ok(502, icdev));
                Assert.Equal("H456", client.Ok(503, icdev)[0]);
                Assert.Equal("6222789", client.Ok(504, icdev)[0]);
                client.Ok(11, icdev);
            }
        }

        [Fact]
        public void WrongCodeAndAddressPastTheEndAreRefused()
        {
            ReaderClient.UseCards("sle4442=", "at24c02=");
            using (ReaderClient client = new ReaderClient())
            {
                int icdev = client.Connect();
                // A wrong code gives -6 and drops the counter from 3 to 2, and the later correct
                // code restores it to 3; in between, the write at 64 is refused with -9.
                Assert.Equal(new[] { "-6", "密码错误" }, client.Call(212, icdev, "000000"));
                Assert.Equal("2", client.Ok(215, icdev)[0]);
                Assert.Equal(new[] { "-9", "未认证或未校验密码" }, client.Call(211, icdev, 64, "01"));
                client.Ok(212, icdev, "FFFFFF");
                Assert.Equal("3", client.Ok(215, icdev)[0]);
                // Starting at 255, two bytes reach address 256, which the test name treats as past
                // the end of device 2, so -3 is expected.
                Assert.Equal(new[] { "-3", "参数错误" }, client.Call(205, icdev, 2, 255, "0102"));
                client.Ok(11, icdev);
            }
        }
    }
}

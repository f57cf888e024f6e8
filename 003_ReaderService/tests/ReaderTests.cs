/*
 * xUnit tests that drive one shared ReaderService through ReaderClient. Each test opens its own
 * WebSocket, gets a reader handle and checks the reply fields, where status "0" means success.
 * Parallel runs are disabled for the assembly, so the tests run one after another against the same
 * service, and the card file set by UseCards stays in the environment for later tests.
 */
using System;
using Xunit;

namespace ReaderService.Tests
{
    public class ReaderTests
    {
        [Fact]
        public void ConnectAndDisconnect()
        {
            using (ReaderClient client = new ReaderClient())
            {
                int icdev = client.Connect();
                Assert.True(icdev > 0);
                client.Ok(11, icdev);
                // After command 11 the same handle is rejected with status -2 and a message.
                Assert.Equal(new[] { "-2", "无效的设备句柄" }, client.Call(12, icdev));
            }
        }

        [Fact]
        public void PageOfAnOriginNotListedIsRefused()
        {
            using (ReaderClient client = new ReaderClient("http://localhost:8080"))
            {
                Assert.True(client.Connect() > 0);
            }
            using (ReaderClient client = new ReaderClient("http://example.com"))
            {
                // A page from an origin other than the accepted localhost one has its connection
                // closed by the service within five seconds.
                Assert.True(client.Closed());
            }
        }

        [Fact]
        public void IdentityAndState()
        {
            ReaderClient.UseCards("snr=0102030405060708090A");
            using (ReaderClient client = new ReaderClient())
            {
                int icdev = client.Connect();
                Assert.StartsWith("HC-STANDIN", client.Ok(12, icdev)[0]);
                Assert.Equal("0102030405060708090A", client.Ok(13, icdev)[0]);
                client.Ok(14, icdev, 10);
                client.Ok(22, icdev);
                Assert.Equal("0", client.Ok(16, icdev)[0]);
                client.Ok(21, icdev);
                Assert.Equal("1", client.Ok(16, icdev)[0]);
                client.Ok(19, icdev, 7);
                Assert.Equal("7", client.Ok(20, icdev)[0]);
                client.Ok(11, icdev);
            }
        }

        [Fact]
        public void EepromWrittenThenReadBack()
        {
            using (ReaderClient client = new ReaderClient())
            {
                int icdev = client.Connect();
                client.Ok(17, icdev, 16, "A1B2C3D4");
                // The four bytes read from offset 16 come back as the eight hex digits written.
                Assert.Equal("A1B2C3D4", client.Ok(18, icdev, 16, 4)[0]);
                // Offset 1020 with length 8 is refused with status -3.
                Assert.Equal("-3", client.Call(18, icdev, 1020, 8)[0]);
                client.Ok(11, icdev);
            }
        }

        [Fact]
        public void ErrorPaths()
        {
            using (ReaderClient client = new ReaderClient())
            {
                Assert.Equal(new[] { "-1", "端口打开失败" }, client.Call(10, 3, 115200));
                Assert.Equal(new[] { "-40", "不能识别的命令" }, client.Call(999, 1));
                // This frame lacks the 165 and 213 markers, so it is only echoed and gets no
                // reply, and Receive times out with null.
                client.SendRaw("1|12|1|2");
                Assert.Null(client.Receive());
            }
        }
    }
}

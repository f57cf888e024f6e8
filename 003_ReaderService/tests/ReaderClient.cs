using System;
using System.Collections.Concurrent;
using System.IO;
using System.Linq;
using System.Threading;
using WebSocketSharp;
using Xunit;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace ReaderService.Tests
{
    /// <summary>
    /// A web page's side of the service: starts one ReaderService (its OnStart) for the test run and talks to it
    /// over ws://127.0.0.1:8256/ReaderWebServer.
    /// </summary>
    public sealed class ReaderClient : IDisposable
    {
        private class StartedService : global::ReaderService.ReaderService
        {
            public StartedService()
            {
                OnStart(null);
            }
        }

        private static readonly Lazy<StartedService> service = new Lazy<StartedService>(() => new StartedService());
        private readonly WebSocket socket = new WebSocket("ws://127.0.0.1:8256/ReaderWebServer");
        private readonly BlockingCollection<string> messages = new BlockingCollection<string>();
        private readonly ManualResetEvent closed = new ManualResetEvent(false);

        /// <summary>Connects as a web page from origin would; null connects as a client that is no web page.</summary>
        public ReaderClient(string origin = null)
        {
            Assert.NotNull(service.Value);
            socket.Origin = origin;
            socket.OnMessage += (sender, e) => messages.Add(e.Data);
            socket.OnClose += (sender, e) => closed.Set();
            socket.Connect();
        }

        /// <summary>Whether the service closed the connection within 5 seconds.</summary>
        public bool Closed()
        {
            return closed.WaitOne(5000);
        }

        /// <summary>Points the reader stand-in at a card file holding these lines.</summary>
        public static void UseCards(params string[] lines)
        {
            string path = Path.Combine(Path.GetTempPath(), "reader-cards-" + Guid.NewGuid() + ".txt");
            File.WriteAllLines(path, lines);
            Environment.SetEnvironmentVariable("HC_ICRF32_CARDS", path);
        }

        public string Receive()
        {
            string message;
            return messages.TryTake(out message, 5000) ? message : null;
        }

        /// <summary>Sends a frame as text and checks its echo.</summary>
        public void SendRaw(string frame)
        {
            socket.Send(frame);
            Assert.EndsWith(" -- " + frame, Receive());
        }

        /// <summary>Sends 165|cmd|args|213 and returns the reply's fields between cmd and 213: the status first.</summary>
        public string[] Call(int cmd, params object[] args)
        {
            SendRaw(string.Join("|", new object[] { 165, cmd }.Concat(args).Concat(new object[] { 213 })));
            string[] fields = Receive().Split('|');
            Assert.Equal(new[] { "165", cmd.ToString() }, fields.Take(2));
            Assert.Equal("213", fields.Last());
            return fields.Skip(2).Take(fields.Length - 3).ToArray();
        }

        /// <summary>Calls cmd, asserts success and returns the result fields after the status.</summary>
        public string[] Ok(int cmd, params object[] args)
        {
            string[] reply = Call(cmd, args);
            Assert.True(reply[0] == "0", cmd + " failed: " + string.Join("|", reply));
            return reply.Skip(1).ToArray();
        }

        /// <summary>Connects the reader (command 10 on USB port 100) and returns its handle.</summary>
        public int Connect()
        {
            return Int32.Parse(Ok(10, 100, 115200)[0]);
        }

        public void Dispose()
        {
            socket.Close();
        }
    }
}

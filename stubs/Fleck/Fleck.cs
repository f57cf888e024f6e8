// Stand-in for the Fleck WebSocket library, which NuGet does not serve here. It holds only the members
// that ReaderService calls and hands the WebSocket protocol on to WebSocketSharp (WebSocketSharp-netstandard).
using System;
using WebSocketSharp;
using WebSocketSharp.Server;

namespace Fleck
{
    public enum LogLevel
    {
        Debug
    }

    public static class FleckLog
    {
        public static LogLevel Level;
    }

    public interface IWebSocketConnectionInfo
    {
        /// <summary>The handshake's Origin header; null when the client sent none.</summary>
        string Origin { get; }
    }

    public interface IWebSocketConnection
    {
        Action OnOpen { get; set; }
        Action OnClose { get; set; }
        Action<string> OnMessage { get; set; }
        IWebSocketConnectionInfo ConnectionInfo { get; }
        void Send(string message);
        void Close();
    }

    /// <summary>
    /// Listens on the location's host and port; each client on its path gets one IWebSocketConnection,
    /// which Start's action configures before the first message.
    /// </summary>
    public class WebSocketServer
    {
        private readonly WebSocketSharp.Server.WebSocketServer server;
        private readonly string path;

        public bool RestartAfterListenError { get; set; }

        public WebSocketServer(string location)
        {
            Uri uri = new Uri(location);
            server = new WebSocketSharp.Server.WebSocketServer(uri.GetLeftPart(UriPartial.Authority));
            path = uri.AbsolutePath;
        }

        public void Start(Action<IWebSocketConnection> config)
        {
            server.AddWebSocketService<Behavior>(path, behavior => config(behavior.Connection));
            server.Start();
        }

        private class Connection : IWebSocketConnection
        {
            public Behavior Owner;
            public Action OnOpen { get; set; } = () => { };
            public Action OnClose { get; set; } = () => { };
            public Action<string> OnMessage { get; set; } = message => { };

            public IWebSocketConnectionInfo ConnectionInfo
            {
                get { return Owner; }
            }

            public void Send(string message)
            {
                Owner.SendText(message);
            }

            public void Close()
            {
                Owner.Context.WebSocket.Close();
            }
        }

        private class Behavior : WebSocketBehavior, IWebSocketConnectionInfo
        {
            public readonly Connection Connection = new Connection();

            public Behavior()
            {
                // Browsers offer permessage-deflate, whose replies WebSocketSharp sends garbled to them.
                IgnoreExtensions = true;
                Connection.Owner = this;
            }

            public string Origin
            {
                get { return Context.Origin; }
            }

            public void SendText(string message)
            {
                Send(message);
            }

            protected override void OnOpen()
            {
                Connection.OnOpen();
            }

            protected override void OnClose(CloseEventArgs e)
            {
                Connection.OnClose();
            }

            protected override void OnMessage(MessageEventArgs e)
            {
                Connection.OnMessage(e.Data);
            }
        }
    }
}

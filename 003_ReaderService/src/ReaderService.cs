/*
 * Runs as a Windows service that relays numbered commands from local WebSocket clients to
 * SmartReader methods and sends each result back as a pipe-separated frame. OnStart writes a start
 * entry to a dated log in the temp folder, deletes older logs with the same prefix, and then
 * starts a Fleck server on the loopback address. For each incoming text message, the connection
 * callbacks log the text and echo it back with a timestamp, then hand it to ParseCmdData.
 * ParseCmdData checks the frame, picks one SmartReader call by command number and replies through
 * the SendResult overloads. Log writes from callbacks share one lock and one file path that is
 * fixed when the instance is built.
 */
#region 导入名称空间

using System;
using System.Threading;
using System.ComponentModel;
using System.Configuration;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.ServiceProcess;
using Fleck;

#endregion

namespace ReaderService
{
    #region 类

	/// <summary>
	/// Windows service whose work, apart from logging, is the WebSocket command relay. The service
	/// control manager calls OnStart and OnStop, and everything between them happens in
	/// per-connection callbacks. The values those callbacks share are the log path, the log lock
	/// and the origin list. All three are set when the instance is constructed and are not
	/// reassigned anywhere in this class.
	/// </summary>
	public class ReaderService : System.ServiceProcess.ServiceBase
	{

        #region 字段
            //必需的設計師變數。
            private System.ComponentModel.IContainer components;
            private IntPtr icdev = IntPtr.Zero;

            /// <summary>
            /// Temp folder of the account the service runs under, read once at construction;
            /// OnStart scans it for old log files. Path.GetTempPath returns the path with a
            /// trailing separator, which is why the file name on the next line can be appended
            /// directly without Path.Combine.
            /// </summary>
            private string temp = Path.GetTempPath();
            /// <summary>
            /// Log file path, built once when the object is created: the temp folder, the
            /// 17-character prefix ReaderServiceLog-, an eight-digit yyyyMMdd date and .txt. The
            /// date is taken at construction, so every entry for the life of this instance goes
            /// into the file named for that day, even after midnight. OnStart relies on the exact
            /// prefix length and cuts 17 characters to recover the date, so changing the prefix
            /// means changing those offsets too.
            /// </summary>
            private string readerLog = Path.GetTempPath()+ "ReaderServiceLog-" + DateTime.Now.ToString("yyyyMMdd") + ".txt";

            /// <summary>
            /// Shared 2048-byte buffer that ParseCmdData zeroes before every dispatched command.
            /// The Array.Clear call there passes the literal length 2048, so shrinking this array
            /// without changing that call makes Array.Clear throw ArgumentException on the first
            /// well-framed message. All connections are served by this one instance, so every
            /// connection's message callback works on the same buffer.
            /// </summary>
            private byte[] rst = new byte[2048];   
            // Connections log from their own threads; one write at a time keeps the file free for the next.
            private readonly object logLock = new object();
            // Origins (scheme://host[:port]) of the web pages that may use the reader, from the AllowedOrigins
            // setting (ReaderService.exe.config), separated by spaces.
            private string[] allowedOrigins = (ConfigurationManager.AppSettings["AllowedOrigins"] ?? "").Split(new char[] { ' ' }, StringSplitOptions.RemoveEmptyEntries);
        #endregion

		#region 构造器

        /// <summary>
        /// Field initializers run before this body, so the log path, temp folder and origin list
        /// already exist when InitializeComponent sets the service name. Nothing is opened or
        /// started here; the WebSocket server only comes up in OnStart.
        /// </summary>
        public ReaderService()
        {
            InitializeComponent();
        }

		#endregion

        #region 函数


        /// <summary>
        /// Start sequence: write the start entry, raise Fleck's log level, delete log files more
        /// than seven days older than today's, then start the WebSocket server. The server comes
        /// last, so no connection callback can write to the log while the start entry or the
        /// cleanup is still running. That is also why the first write here takes no lock.
        /// </summary>
        protected override void OnStart(string[] args)
        {
            // FileMode.Append creates the file if it does not exist and positions at its end. The
            // first start of a day therefore creates that day's log, and later starts on the same
            // day add to it. The nested using blocks flush and close the file before the next
            // step, so the log is not held open between entries.
            using (FileStream fs = new FileStream(readerLog, FileMode.Append))
            {
                using (StreamWriter sw = new StreamWriter(fs))
                {
                    // DateTime.Now is formatted with the current culture's default pattern, so the
                    // timestamp layout in the log follows the regional settings of the service
                    // account.
                    sw.WriteLine(string.Format("{0}, 服务启动！", DateTime.Now));

                }
            }

            // Sets the threshold of Fleck's own internal logging to Debug before the server is
            // created, so messages the library emits from Start onward are not filtered out. Where
            // those messages go is governed by FleckLog, not by this class's log file.
            Fleck.FleckLog.Level = Fleck.LogLevel.Debug;

            // Cleanup of older logs. The whole sweep sits in one try with an empty catch, so any
            // exception ends the sweep quietly and OnStart still goes on to start the server.
            // Examples are a name whose characters after the prefix are not a date, or a file that
            // cannot be deleted. Files left unchecked are looked at again on the next start.
            try
            {
                string s = Path.GetFileNameWithoutExtension(readerLog);
                // Strips the 17-character prefix ReaderServiceLog- from the name without
                // extension, leaving the eight-digit yyyyMMdd part of this instance's own file
                // name. "Today" is therefore the day the instance was constructed, not necessarily
                // the current day.
                s = s.Substring(17);
                // ParseExact with a null provider uses the current culture, which makes no
                // difference for an all-digit format. The result is a date at midnight, and it is
                // the reference every other log file's date is compared with.
                DateTime today = DateTime.ParseExact(s, "yyyyMMdd", null);
                DirectoryInfo di = new DirectoryInfo(temp);
                // Only .txt files directly in the temp folder are listed; subfolders are not
                // searched, so logs placed elsewhere are never touched by this loop.
                foreach (FileInfo fi in di.GetFiles("*.txt"))
                {
                    s = fi.Name;
                    // IndexOf matches the prefix anywhere in the name, but the date is then read
                    // from fixed positions 17 to 24. For a name that starts with the prefix, as in
                    // ReaderServiceLog-yyyyMMdd.txt, those positions are exactly the eight date
                    // digits.
                    if (s.IndexOf("ReaderServiceLog-") != -1)
                    {
                        // A matching name shorter than 25 characters makes Substring throw
                        // ArgumentOutOfRangeException, and non-digits there make ParseExact throw
                        // FormatException. Either one lands in the outer empty catch and ends the
                        // sweep at that file.
                        DateTime logDay = DateTime.ParseExact(s.Substring(17, 8), "yyyyMMdd", null);
                        // Both dates are midnights, so the difference is a whole number of days,
                        // and the test is strict. A file eight days older than today's is deleted,
                        // while one exactly seven days older is kept. Today's own file gives zero
                        // and stays, and a file dated after today gives a negative value and also
                        // stays.
                        if ((today - logDay).TotalDays > 7)
                        {
                            File.Delete(fi.FullName);
                        }
                    }
                }
            }
            catch { }

            // Started last; once it returns, all further work happens in the connection callbacks
            // registered there.
            SocketConnect();   
        }
        /// <summary>
        /// Waits one second, then appends the stop entry. Unlike the start entry, this write takes
        /// logLock, because connection callbacks can still be writing to the same file at the
        /// moment the service control manager asks the service to stop.
        /// </summary>
        protected override void OnStop()
        {
            Thread.Sleep(1000);

            lock (logLock)
            using (FileStream fs = new FileStream(readerLog, FileMode.Append))
            {
                using (StreamWriter sw = new StreamWriter(fs))
                {
                    sw.WriteLine(string.Format("{0}, 服务停止！", DateTime.Now));
                }
            }
        }

        private void SocketConnect()
        {           
            WebSocketServer webSocketServer = new WebSocketServer("ws://127.0.0.1:8256/ReaderWebServer")
            {
                RestartAfterListenError = true,
            };

            // Fleck calls this configuration action once for each new connection, before any of
            // its events fire. Every connection therefore gets its own OnOpen, OnClose and
            // OnMessage closures bound to its own socket, and replies sent from OnMessage go back
            // to the connection that sent the message.
            webSocketServer.Start(socket =>
            {
                socket.OnOpen = () =>
                {
                    // A browser names the page's origin; a client that names none is not a web page.
                    string origin = socket.ConnectionInfo.Origin;
                    if (!String.IsNullOrEmpty(origin) && !allowedOrigins.Contains(origin, StringComparer.OrdinalIgnoreCase))
                    {
                        // Returning right after Close means a refused connection gets no open
                        // entry in the log; only connections that pass the origin check are
                        // recorded as opened.
                        socket.Close();
                        return;
                    }
                    // The open entry is written under logLock because several connections can open
                    // at once, and each callback opens, appends to and closes the same file.
                    lock (logLock)
                    using (FileStream fs = new FileStream(readerLog, FileMode.Append))
                    {
                        using (StreamWriter sw = new StreamWriter(fs))
                        {
                            sw.WriteLine(string.Format("{0}, WebSocket Open！", DateTime.Now));
                        }
                    }
                };
                // Logs every close under the same lock as the other callbacks, so entries from
                // different connections are written one at a time into the shared file.
                socket.OnClose = () =>
                {
                    lock (logLock)
                    using (FileStream fs = new FileStream(readerLog, FileMode.Append))
                    {
                        using (StreamWriter sw = new StreamWriter(fs))
                        {
                            sw.WriteLine(string.Format("{0}, WebSocket Close！", DateTime.Now));
                        }
                    }
                };
                // Order per message: log the raw text, echo it back with a timestamp, then parse
                // and execute it. The echo is sent before the command runs, so for a well-framed
                // command the client receives two replies in turn: the echo, then the result
                // frame. A badly framed message gets only the echo. The log file is closed before
                // the reader call, so a slow command does not hold logLock.
                socket.OnMessage = message =>
                {
                    lock (logLock)
                    using (FileStream fs = new FileStream(readerLog, FileMode.Append))
                    {
                        using (StreamWriter sw = new StreamWriter(fs))
                        {
                            // The message is appended exactly as received after the timestamp and
                            // a comma, so a message containing line breaks spans several lines of
                            // the log.
                            sw.WriteLine(string.Format("{0}, ", DateTime.Now)+ message);
                        }
                    }
                    // Echo format is the current-culture DateTime text, the separator " -- " and
                    // the original message, for example <time> -- 165|14|213. This line does not
                    // start with the 165 head field, which is how a client can tell it apart from
                    // a result frame.
                    socket.Send(DateTime.Now + " -- " + message);
                    // Runs on the callback's thread and sends its own reply through the same
                    // socket. Its bool result, false for a badly framed message, is not used here.
                    ParseCmdData(socket, message);
                };
            });
        }
        //返回值: STX ReadType | ErrorCode | STR ETX
        private void SendResult(IWebSocketConnection socket, Int32 cmd)
        {                       
            // Success reply with no data field: head, command number, error code 0 and tail. For
            // cmd 14 this sends 165|14|0|213.
            socket.Send(165 + "|" + cmd + "|0|" + 213);
        }
        /// <summary>
        /// Success reply carrying one data string between the error code and the tail: for cmd 12
        /// with strRet abc it sends 165|12|0|abc|213. strRet is inserted as is, so a value that
        /// itself contains a pipe shows up to the client as extra fields.
        /// </summary>
        private void SendResult(IWebSocketConnection socket, Int32 cmd, string strRet)
        {
            socket.Send(165 + "|" + cmd + "|0|" + strRet + "|" + 213);
        }
        private void SendResult(IWebSocketConnection socket, Int32 cmd, Int16 errcode)
        {
            // Error reply: the status code goes in the error-code field, and the text from
            // Reader.GetErrMsg for that code fills the data field, so every failure reply has five
            // fields. For the unknown-command code -40 and cmd 7, the frame is
            // 165|7|-40|<text>|213.
            socket.Send(165 + "|" + cmd + "|" + errcode + "|" + Reader.GetErrMsg(0, errcode) + "|" + 213);
        }
        private void SendResultFailed(IWebSocketConnection socket, Int32 cmd, string strErr)
        {
        }
        
        /// <summary>
        /// Parses one frame of the form 165|cmd|arg1|...|argN|213 and runs the matching SmartReader
        /// call. It returns false without sending anything when the first field is not 165 or the
        /// last is not 213. Otherwise it sends one result frame, unless a SmartReader call throws,
        /// and returns true whether or not the command was known or succeeded. Example:
        /// 165|56|4|213 gives four fields, passes both checks, cmd 56 and arguments {"4"}.
        /// </summary>
        private bool ParseCmdData(IWebSocketConnection socket, string strData)
        {
            // Split keeps empty entries, so consecutive pipes give empty strings and each argument
            // keeps its position: 165|56||x|213 yields the arguments {"", "x"}.
            string[] substr = strData.Split(new char[] { '|' });
            int count = substr.Length;
            int head, tail;
            // The head is checked before the tail is touched. A message with no pipe has a single
            // field that is both first and last, so 165 alone fails because it is not also 213.
            // Int32.TryParse with its default style allows leading and trailing white space and a
            // sign, so " 165" and "+213" still count as the markers.
            if (!Int32.TryParse(substr[0], out head) || head != 165 || !Int32.TryParse(substr[count - 1], out tail) || tail != 213)//检查包的包头和包尾
                return false;

            // Zeroes the shared buffer only after the frame has passed its checks, so a badly
            // framed message leaves it untouched.
            Array.Clear(rst, 0, 2048);
            int cmd;
            Int32.TryParse(substr[1], out cmd);//a command that is not a number stays 0, which no case knows
            // Status returned by each SmartReader call. In every case below, 0 means success and
            // selects a success reply; any other value is sent back as the error code.
            short st;

            //处理参数
            string[] str = substr.Skip(2).Take(count - 3).ToArray();//取得数组中的一部分 ：http://msdn.microsoft.com/zh-cn/library/bb548891.aspx 
            // The empty start satisfies definite assignment; each SmartReader method that takes
            // rStr as out must assign it before returning. The argument array str is the slice
            // between command and tail. For 165|56|a|b|213, count is 5: Skip(2) drops head and
            // command, and Take(2) stops before the tail, leaving {a, b}.
            string rStr = "";
            // Each case calls one SmartReader method with the same argument array and maps its
            // status onto a reply. Commands that produce data take an out string and send it on
            // success; commands that only act send the bare success frame. Case order does not
            // affect matching, and each number may appear only once, since a duplicate case label
            // does not compile.
            switch (cmd)
            {
                case 10: //exem //ConnectReader
                    // ConnectReader's result is converted to an int and handled unlike any other
                    // command: a positive value is itself the payload. For example, 3 gives
                    // 165|10|0|3|213. Zero or a negative value is narrowed to Int16 and sent as an
                    // error code, so -1 gives 165|10|-1|<text>|213. Zero gives
                    // 165|10|0|<text>|213, which differs from success by carrying the error text
                    // instead of a number.
                    int retint = SmartReader.ConnectReader(str).ToInt32();
                    if (retint > 0)
                    {
                        SendResult(socket, cmd, retint.ToString());
                    }
                    else
                    {
                        SendResult(socket, cmd, (Int16)retint);
                    }
                    break;
                case 11: //exem //DisconnectReader
                    // Template for commands that only act: a zero status sends 165|11|0|213, and
                    // anything else sends the status with its error text.
                    st = SmartReader.DisconnectReader(str);                    
                    if (st == 0)
                    {
                        SendResult(socket, cmd);
                    }
                    else
                    {
                        SendResult(socket, cmd, st);
                    }
                    break;
                case 12: //Exem //ReadHardwareVersion
                    // Template for commands that return data: on zero status, rStr is sent as the
                    // data field, as in 165|12|0|<rStr>|213. On failure, rStr is not sent; only
                    // the status and its text go back.
                    st = SmartReader.ReadHardwareVersion(out rStr, str);                    
                    if (st == 0)
                    {
                        SendResult(socket, cmd, rStr);
                    }
                    else
                    {
                        SendResult(socket, cmd, st);
                    }
                    break;

                case 14: //Exem //ReaderBeep
                    st = SmartReader.ReaderBeep(str);                    
                    if (st == 0)
                    {
                        SendResult(socket, cmd);
                    }
                    else
                    {
                        SendResult(socket, cmd, st);
                    }
                    break;

                // Case 13 sits after case 14 in the source; a switch matches on the value, not on
                // position, so this order has no effect.
                case 13://Exem //ReadProductSerialNumber
                    st = SmartReader.ReadProductSerialNumber(out rStr, str);
                    if (st == 0)
                    {
                        SendResult(socket, cmd, rStr);
                    }
                    else
                    {
                        SendResult(socket, cmd, st);
                    }
                    break;
                case 15://Exem //SetBaudRate
                    st = SmartReader.SetBaudRate(str);                    
                    if (st == 0)
                    {
                        SendResult(socket, cmd);
                    }
                    else
                    {
                        SendResult(socket, cmd, st);
                    }                       
                    break;
                case 16://Exem //GetReaderStatus
                    st = SmartReader.GetReaderStatus(out rStr, str);                    
                    if (st == 0)
                    {
                        SendResult(socket, cmd, rStr);
                    }
                    else
                    {
                        SendResult(socket, cmd, st);
                    }
                    break;
                case 17: //Exem //WriteEEPROM//6
                    st = SmartReader.WriteEEPROM(str);                    
                    if (st == 0)
                    {
                        SendResult(socket, cmd);
                    }
                    else
                    {
                        SendResult(socket, cmd, st);
                    }
                    break;
                case 18: //Exem //ReadEEPROM//7
                    st = SmartReader.ReadEEPROM(out rStr, str);
                    if (st == 0)
                    {
                        SendResult(socket, cmd, rStr);
                    }
                    else
                    {
                        SendResult(socket, cmd, st);
                    }
                    break;
                case 19:
                    // Commands 19 to 23 follow the same two templates: 20 returns data through
                    // rStr, and 19, 21, 22 and 23 reply with the bare success frame.
                    st = SmartReader.SetUsbReaderNumber(str);
                    if (st == 0)
                    {
                        SendResult(socket, cmd);
                    }
                    else
                    {
                        SendResult(socket, cmd, st);
                    }
                    break;
                case 20:
                    st = SmartReader.GetUsbReaderNumber(out rStr, str);
                    if (st == 0)
                    {
                        SendResult(socket, cmd, rStr);
                    }
                    else
                    {
                        SendResult(socket, cmd, st);
                    }
                    break;
                case 21:
                    st = SmartReader.TurnOn(str);
                    if (st == 0)
                    {
                        SendResult(socket, cmd);
                    }
                    else
                    {
                        SendResult(socket, cmd, st);
                    }
                    break;
                case 22:
                    st = SmartReader.TurnOff(str);
                    if (st == 0)
                    {
                        SendResult(socket, cmd);
                    }
                    else
                    {
                        SendResult(socket, cmd, st);
                    }
                    break;
                case 23:
                    st = SmartReader.RfReset(str);
                    if (st == 0)
                    {
                        SendResult(socket, cmd);
                    }
                    else
                    {
                        SendResult(socket, cmd, st);
                    }
                    break;
                case 24://Exem//////////////////
                    // Case 24 is the last number in its block. Numbers between 24 and 50, such as
                    // 25, have no case and reach the default error reply.
                    st = SmartReader.SelectProtocol(str);
                    if (st == 0)
                    {
                        SendResult(socket, cmd);
                    }
                    else
                    {
                        SendResult(socket, cmd, st);
                    }
                    break;
                case 50://Exem//////////////////
                    // Commands 50 to 60: 50, 52, 56 and 58 reply with data on success; 51, 53, 54,
                    // 55, 57, 59 and 60 reply with the bare success frame.
                    st = SmartReader.RfCard(out rStr, str);
                    if (st == 0)
                    {
                        SendResult(socket, cmd, rStr);
                    }
                    else
                    {
                        SendResult(socket, cmd, st);
                    }
                    break;

                case 51://Exem//////////////////
                    st = SmartReader.RfHalt(str);
                    if (st == 0)
                    {
                        SendResult(socket, cmd);
                    }
                    else
                    {
                        SendResult(socket, cmd, st);
                    }
                    break;
                case 52://Exem////////////////
                    st = SmartReader.RfCardB(out rStr, str);
                    if (st == 0)
                    {
                        SendResult(socket, cmd, rStr);
                    }
                    else
                    {
                        SendResult(socket, cmd, st);
                    }
                    break;
                case 53://Exem////////////////
                    st = SmartReader.RfHaltB(str);
                    if (st == 0)
                    {
                        SendResult(socket, cmd);
                    }
                    else
                    {
                        SendResult(socket, cmd, st);
                    }
                    break;
                case 54://Exem////////////////
                    st = SmartReader.MifareAuthKey(str);
                    if (st == 0)
                    {
                        SendResult(socket, cmd);
                    }
                    else
                    {
                        SendResult(socket, cmd, st);
                    }
                    break;
                case 55://Exem////////////////
                    st = SmartReader.MifareWrite(str);
                    if (st == 0)
                    {
                        SendResult(socket, cmd);
                    }
                    else
                    {
                        SendResult(socket, cmd, st);
                    }
                    break;
                case 56://Exem////////////////
                    st = SmartReader.MifareRead(out rStr, str);
                    if (st == 0)
                    {
                        SendResult(socket, cmd, rStr);
                    }
                    else
                    {
                        SendResult(socket, cmd, st);
                    }
                    break;
                case 57://Exem////////////////
                    st = SmartReader.MifareInitValue(str);
                    if (st == 0)
                    {
                        SendResult(socket, cmd);
                    }
                    else
                    {
                        SendResult(socket, cmd, st);
                    }
                    break;
                case 58://Exem////////////////
                    st = SmartReader.MifareReadValue(out rStr, str);
                    if (st == 0)
                    {
                        SendResult(socket, cmd, rStr);
                    }
                    else
                    {
                        SendResult(socket, cmd, st);
                    }
                    break;
                case 59://Exem////////////////
                    st = SmartReader.MifareIncrementValue(str);
                    if (st == 0)
                    {
                        SendResult(socket, cmd);
                    }
                    else
                    {
                        SendResult(socket, cmd, st);
                    }
                    break;
                case 60://Exem////////////////
                    st = SmartReader.MifareDecrementValue(str);
                    if (st == 0)
                    {
                        SendResult(socket, cmd);
                    }
                    else
                    {
                        SendResult(socket, cmd, st);
                    }
                    break;
                case 65://Exem////////////////
                    // Commands 65 to 67: 65 and 67 reply with data, and 66 does not. Numbers 61 to
                    // 64 have no case and go to the default error reply.
                    st = SmartReader.MifareCpuReset(out rStr, str);
                    if (st == 0)
                    {
                        SendResult(socket, cmd, rStr);
                    }
                    else
                    {
                        SendResult(socket, cmd, st);
                    }
                    break;
                case 66://Exem////////////////
                    st = SmartReader.MifareCpuResetB(str);
                    if (st == 0)
                    {
                        SendResult(socket, cmd);
                    }
                    else
                    {
                        SendResult(socket, cmd, st);
                    }
                    break;
                case 67://Exem////////////////
                    st = SmartReader.MifareCpuTransmit(out rStr, str);
                    if (st == 0)
                    {
                        SendResult(socket, cmd, rStr);
                    }
                    else
                    {
                        SendResult(socket, cmd, st);
                    }
                    break;
                case 70://Exem////////////////
                    // Commands 70 to 74: only 72 returns data; 70, 71, 73 and 74 reply with the
                    // bare success frame. Numbers 68 and 69 reach the default.
                    st = SmartReader.UlcAuthenticationKey(str);
                    if (st == 0)
                    {
                        SendResult(socket, cmd);
                    }
                    else
                    {
                        SendResult(socket, cmd, st);
                    }
                    break;
                case 71://Exem////////////////
                    st = SmartReader.UlevAuthenticationKey(str);
                    if (st == 0)
                    {
                        SendResult(socket, cmd);
                    }
                    else
                    {
                        SendResult(socket, cmd, st);
                    }
                    break;
                case 72://Exem////////////////
                    st = SmartReader.UlcRead(out rStr, str);
                    if (st == 0)
                    {
                        SendResult(socket, cmd, rStr);
                    }
                    else
                    {
                        SendResult(socket, cmd, st);
                    }
                    break;
                case 73://Exem////////////////
                    st = SmartReader.UlcWrite(str);
                    if (st == 0)
                    {
                        SendResult(socket, cmd);
                    }
                    else
                    {
                        SendResult(socket, cmd, st);
                    }
                    break;
                case 74://Exem////////////////
                    st = SmartReader.UlcChangeKey(str);
                    if (st == 0)
                    {
                        SendResult(socket, cmd);
                    }
                    else
                    {
                        SendResult(socket, cmd, st);
                    }
                    break;
                case 80://Exem////////////////
                    // Commands 80 to 85: 81, 83, 84 and 85 reply with data, while 80 and 82 reply
                    // with the bare success frame.
                    st = SmartReader.NtagAuthenticationPwd(str);
                    if (st == 0)
                    {
                        SendResult(socket, cmd);
                    }
                    else
                    {
                        SendResult(socket, cmd, st);
                    }
                    break;
                case 81://Exem////////////////
                    st = SmartReader.NtagRead(out rStr, str);
                    if (st == 0)
                    {
                        SendResult(socket, cmd, rStr);
                    }
                    else
                    {
                        SendResult(socket, cmd, st);
                    }
                    break;
                case 82://Exem////////////////
                    st = SmartReader.NtagWrite(str);
                    if (st == 0)
                    {
                        SendResult(socket, cmd);
                    }
                    else
                    {
                        SendResult(socket, cmd, st);
                    }
                    break;
                case 83://Exem////////////////
                    st = SmartReader.NtagGetCounter(out rStr, str);
                    if (st == 0)
                    {
                        SendResult(socket, cmd, rStr);
                    }
                    else
                    {
                        SendResult(socket, cmd, st);
                    }
                    break;
                case 84://Exem////////////////
                    st = SmartReader.NtagReadVersion(out rStr, str);
                    if (st == 0)
                    {
                        SendResult(socket, cmd, rStr);
                    }
                    else
                    {
                        SendResult(socket, cmd, st);
                    }
                    break;
                case 85://Exem////////////////
                    st = SmartReader.NtagReadSIG(out rStr, str);
                    if (st == 0)
                    {
                        SendResult(socket, cmd, rStr);
                    }
                    else
                    {
                        SendResult(socket, cmd, st);
                    }
                    break;
                case 90://Exem////////////////
                    // Commands 90 to 97: 91, 92 and 94 reply with data; 90, 93, 95, 96 and 97
                    // reply with the bare success frame.
                    st = SmartReader.NdefSetConfig(str);
                    if (st == 0)
                    {
                        SendResult(socket, cmd);
                    }
                    else
                    {
                        SendResult(socket, cmd, st);
                    }
                    break;
                case 91://Exem////////////////
                    st = SmartReader.NdefGetConfig(out rStr, str);
                    if (st == 0)
                    {
                        SendResult(socket, cmd, rStr);
                    }
                    else
                    {
                        SendResult(socket, cmd, st);
                    }
                    break;
                case 92://Exem////////////////
                    st = SmartReader.NdefCheck(out rStr, str);
                    if (st == 0)
                    {
                        SendResult(socket, cmd, rStr);
                    }
                    else
                    {
                        SendResult(socket, cmd, st);
                    }
                    break;
                case 93://Exem////////////////
                    st = SmartReader.NdefFormat(str);
                    if (st == 0)
                    {
                        SendResult(socket, cmd);
                    }
                    else
                    {
                        SendResult(socket, cmd, st);
                    }
                    break;
                case 94://Exem////////////////
                    st = SmartReader.NdefRead(out rStr, str);
                    if (st == 0)
                    {
                        SendResult(socket, cmd, rStr);
                    }
                    else
                    {
                        SendResult(socket, cmd, st);
                    }
                    break;
                case 95://Exem////////////////
                    st = SmartReader.NdefWrite(str);
                    if (st == 0)
                    {
                        SendResult(socket, cmd);
                    }
                    else
                    {
                        SendResult(socket, cmd, st);
                    }
                    break;
                case 96://Exem////////////////
                    st = SmartReader.NdefErase(str);
                    if (st == 0)
                    {
                        SendResult(socket, cmd);
                    }
                    else
                    {
                        SendResult(socket, cmd, st);
                    }
                    break;
                case 97://Exem////////////////
                    st = SmartReader.NdefReset(str);
                    if (st == 0)
                    {
                        SendResult(socket, cmd);
                    }
                    else
                    {
                        SendResult(socket, cmd, st);
                    }
                    break;
                case 100://Exem////////////////
                    // Commands 100 to 113: 101 and 105 reply with data, and the other twelve reply
                    // with the bare success frame.
                    st = SmartReader.Icode2SetMode(str);
                    if (st == 0)
                    {
                        SendResult(socket, cmd);
                    }
                    else
                    {
                        SendResult(socket, cmd, st);
                    }
                    break;
                case 101://Exem////////////////
                    st = SmartReader.Icode2Inventory(out rStr, str);
                    if (st == 0)
                    {
                        SendResult(socket, cmd, rStr);
                    }
                    else
                    {
                        SendResult(socket, cmd, st);
                    }
                    break;
                case 102://Exem////////////////
                    st = SmartReader.Icode2Select(str);
                    if (st == 0)
                    {
                        SendResult(socket, cmd);
                    }
                    else
                    {
                        SendResult(socket, cmd, st);
                    }
                    break;
                case 103://Exem////////////////
                    st = SmartReader.Icode2Ready(str);
                    if (st == 0)
                    {
                        SendResult(socket, cmd);
                    }
                    else
                    {
                        SendResult(socket, cmd, st);
                    }
                    break;
                case 104://Exem////////////////
                    st = SmartReader.Icode2Quiet(str);
                    if (st == 0)
                    {
                        SendResult(socket, cmd);
                    }
                    else
                    {
                        SendResult(socket, cmd, st);
                    }
                    break;
                case 105://Exem////////////////
                    st = SmartReader.Icode2Read(out rStr, str);
                    if (st == 0)
                    {
                        SendResult(socket, cmd, rStr);
                    }
                    else
                    {
                        SendResult(socket, cmd, st);
                    }
                    break;
                case 106://Exem////////////////
                    st = SmartReader.Icode2Write(str);
                    if (st == 0)
                    {
                        SendResult(socket, cmd);
                    }
                    else
                    {
                        SendResult(socket, cmd, st);
                    }
                    break;
                case 107://Exem////////////////
                    st = SmartReader.Icode2WriteAFI(str);
                    if (st == 0)
                    {
                        SendResult(socket, cmd);
                    }
                    else
                    {
                        SendResult(socket, cmd, st);
                    }
                    break;
                case 108://Exem////////////////
                    st = SmartReader.Icode2WriteDSFID(str);
                    if (st == 0)
                    {
                        SendResult(socket, cmd);
                    }
                    else
                    {
                        SendResult(socket, cmd, st);
                    }
                    break;
                case 109://Exem////////////////
                    st = SmartReader.Icode2SetEAS(str);
                    if (st == 0)
                    {
                        SendResult(socket, cmd);
                    }
                    else
                    {
                        SendResult(socket, cmd, st);
                    }
                    break;
                case 110://Exem////////////////
                    st = SmartReader.Icode2Lock(str);
                    if (st == 0)
                    {
                        SendResult(socket, cmd);
                    }
                    else
                    {
                        SendResult(socket, cmd, st);
                    }
                    break;
                case 111://Exem////////////////
                    st = SmartReader.Icode2LockAFI(str);
                    if (st == 0)
                    {
                        SendResult(socket, cmd);
                    }
                    else
                    {
                        SendResult(socket, cmd, st);
                    }
                    break;
                case 112://Exem////////////////
                    st = SmartReader.Icode2LockDSFID(str);
                    if (st == 0)
                    {
                        SendResult(socket, cmd);
                    }
                    else
                    {
                        SendResult(socket, cmd, st);
                    }
                    break;
                case 113://Exem////////////////
                    st = SmartReader.Icode2LockEAS(str);
                    if (st == 0)
                    {
                        SendResult(socket, cmd);
                    }
                    else
                    {
                        SendResult(socket, cmd, st);
                    }
                    break;
                case 120://Exem////////////////
                    // Commands 120 to 135: 120, 123, 124, 129, 132 and 135 reply with data; the
                    // other ten reply with the bare success frame.
                    st = SmartReader.UhfInventory(out rStr, str);
                    if (st == 0)
                    {
                        SendResult(socket, cmd, rStr);
                    }
                    else
                    {
                        SendResult(socket, cmd, st);
                    }
                    break;
                case 121://Exem////////////////
                    st = SmartReader.UhfSetSelectMode(str);
                    if (st == 0)
                    {
                        SendResult(socket, cmd);
                    }
                    else
                    {
                        SendResult(socket, cmd, st);
                    }
                    break;
                case 122://Exem////////////////
                    st = SmartReader.UhfSelect(str);
                    if (st == 0)
                    {
                        SendResult(socket, cmd);
                    }
                    else
                    {
                        SendResult(socket, cmd, st);
                    }
                    break;
                case 123://Exem////////////////
                    st = SmartReader.UhfRead(out rStr, str);
                    if (st == 0)
                    {
                        SendResult(socket, cmd, rStr);
                    }
                    else
                    {
                        SendResult(socket, cmd, st);
                    }
                    break;
                case 124://Exem////////////////
                    // UhfWrite takes rStr as out, so unlike the other commands named as writes, a
                    // successful 124 replies with a data field: 165|124|0|<rStr>|213.
                    st = SmartReader.UhfWrite(out rStr, str);
                    if (st == 0)
                    {
                        SendResult(socket, cmd, rStr);
                    }
                    else
                    {
                        SendResult(socket, cmd, st);
                    }
                    break;
                case 125://Exem////////////////
                    st = SmartReader.UhfSetLock(str);
                    if (st == 0)
                    {
                        SendResult(socket, cmd);
                    }
                    else
                    {
                        SendResult(socket, cmd, st);
                    }
                    break;
                case 126://Exem////////////////
                    st = SmartReader.UhfKill(str);
                    if (st == 0)
                    {
                        SendResult(socket, cmd);
                    }
                    else
                    {
                        SendResult(socket, cmd, st);
                    }                    
                    break;
                case 127://Exem////////////////
                    st = SmartReader.UhfSetRegion(str);
                    if (st == 0)
                    {
                        SendResult(socket, cmd);
                    }
                    else
                    {
                        SendResult(socket, cmd, st);
                    }
                    break;
                case 128://Exem////////////////
                    st = SmartReader.UhfSetChannel(str);
                    if (st == 0)
                    {
                        SendResult(socket, cmd);
                    }
                    else
                    {
                        SendResult(socket, cmd, st);
                    }
                    break;
                case 129://Exem////////////////
                    st = SmartReader.UhfGetChannel(out rStr, str);
                    if (st == 0)
                    {
                        SendResult(socket, cmd, rStr);
                    }
                    else
                    {
                        SendResult(socket, cmd, st);
                    }                   
                    break;
                case 130://Exem////////////////
                    st = SmartReader.UhfSetHFSS(str);
                    if (st == 0)
                    {
                        SendResult(socket, cmd);
                    }
                    else
                    {
                        SendResult(socket, cmd, st);
                    }
                    break;
                case 131://Exem////////////////
                    st = SmartReader.UhfSetPaPower(str);
                    if (st == 0)
                    {
                        SendResult(socket, cmd);
                    }
                    else
                    {
                        SendResult(socket, cmd, st);
                    }
                    break;
                case 132://Exem////////////////
                    st = SmartReader.UhfGetPaPower(out rStr, str);
                    if (st == 0)
                    {
                        SendResult(socket, cmd, rStr);
                    }
                    else
                    {
                        SendResult(socket, cmd, st);
                    }
                    break;
                case 133://Exem////////////////
                    st = SmartReader.UhfSetCW(str);
                    if (st == 0)
                    {
                        SendResult(socket, cmd);
                    }
                    else
                    {
                        SendResult(socket, cmd, st);
                    }
                    break;
                case 134://Exem////////////////
                    st = SmartReader.UhfSetModem(str);
                    if (st == 0)
                    {
                        SendResult(socket, cmd);
                    }
                    else
                    {
                        SendResult(socket, cmd, st);
                    }
                    break;
                case 135://Exem////////////////
                    st = SmartReader.UhfGetModem(out rStr, str);                   
                    if (st == 0)
                    {
                        SendResult(socket, cmd, rStr);
                    }
                    else
                    {
                        SendResult(socket, cmd, st);
                    }
                    break;
                case 150://Exem////////////////
                    // Commands 150 to 167: 155, 159, 161 and 162 reply with data; the rest of this
                    // block replies with the bare success frame.
                    st = SmartReader.LfSetDatarate(str);                  
                    if (st == 0)
                    {
                        SendResult(socket, cmd);
                    }
                    else
                    {
                        SendResult(socket, cmd, st);
                    }                
                    break;
                case 151://Exem////////////////
                    st = SmartReader.LfOpenMod(str);
                    if (st == 0)
                    {
                        SendResult(socket, cmd);
                    }
                    else
                    {
                        SendResult(socket, cmd, st);
                    }
                    break;
                case 152://Exem////////////////
                    st = SmartReader.LfCloseMod(str);
                    if (st == 0)
                    {
                        SendResult(socket, cmd);
                    }
                    else
                    {
                        SendResult(socket, cmd, st);
                    }
                    break;
                case 153://Exem////////////////
                    st = SmartReader.T5557WriteFree(str);
                    if (st == 0)
                    {
                        SendResult(socket, cmd);
                    }
                    else
                    {
                        SendResult(socket, cmd, st);
                    }
                    break;
                case 154://Exem////////////////
                    st = SmartReader.T5557WritePwd(str);
                    if (st == 0)
                    {
                        SendResult(socket, cmd);
                    }
                    else
                    {
                        SendResult(socket, cmd, st);
                    }
                    break;
                case 155://Exem////////////////
                    st = SmartReader.T5557ReadDirect(out rStr, str);
                    if (st == 0)
                    {
                        SendResult(socket, cmd, rStr);
                    }
                    else
                    {
                        SendResult(socket, cmd, st);
                    }
                    break;
                case 156://Exem////////////////
                    st = SmartReader.T5557Aor(str);
                    if (st == 0)
                    {
                        SendResult(socket, cmd);
                    }
                    else
                    {
                        SendResult(socket, cmd, st);
                    }
                    break;
                case 157://Exem////////////////
                    st = SmartReader.T5557toId(str);
                    if (st == 0)
                    {
                        SendResult(socket, cmd);
                    }
                    else
                    {
                        SendResult(socket, cmd, st);
                    }                  
                    break;
                case 158://Exem////////////////
                    st = SmartReader.IdRestoreT5557(str);
                    if (st == 0)
                    {
                        SendResult(socket, cmd);
                    }
                    else
                    {
                        SendResult(socket, cmd, st);
                    }
                    break;
                case 159://Exem////////////////
                    st = SmartReader.Em4001Read(out rStr, str);
                    if (st == 0)
                    {
                        SendResult(socket, cmd, rStr);
                    }
                    else
                    {
                        SendResult(socket, cmd, st);
                    }
                    break;
                case 160://Exem////////////////
                    st = SmartReader.EM4305Write(str);
                    if (st == 0)
                    {
                        SendResult(socket, cmd);
                    }
                    else
                    {
                        SendResult(socket, cmd, st);
                    }
                    break;
                case 161://Exem////////////////
                    st = SmartReader.EM4305ReadBiphase(out rStr, str);
                    if (st == 0)
                    {
                        SendResult(socket, cmd, rStr);
                    }
                    else
                    {
                        SendResult(socket, cmd, st);
                    }
                    break;
                case 162://Exem////////////////
                    st = SmartReader.EM4305ReadManchester(out rStr, str);
                    if (st == 0)
                    {
                        SendResult(socket, cmd, rStr);
                    }
                    else
                    {
                        SendResult(socket, cmd, st);
                    }
                    break;
                case 163://Exem////////////////
                    st = SmartReader.EM4305Login(str);
                    if (st == 0)
                    {
                        SendResult(socket, cmd);
                    }
                    else
                    {
                        SendResult(socket, cmd, st);
                    }
                    break;
                case 164://Exem////////////////
                    st = SmartReader.EM4305Protect(str);
                    if (st == 0)
                    {
                        SendResult(socket, cmd);
                    }
                    else
                    {
                        SendResult(socket, cmd, st);
                    }
                    break;
                // The command number 165 equals the head value, which causes no clash because only
                // the first and last fields are checked as markers. 165|165|213 is command 165
                // with an empty argument array.
                case 165://Exem////////////////
                    st = SmartReader.EM4305Disable(str);
                    if (st == 0)
                    {
                        SendResult(socket, cmd);
                    }
                    else
                    {
                        SendResult(socket, cmd, st);
                    }
                    break;
                case 166://Exem////////////////
                    st = SmartReader.EM4305SetMode(str);
                    if (st == 0)
                    {
                        SendResult(socket, cmd);
                    }
                    else
                    {
                        SendResult(socket, cmd, st);
                    }
                    break;
                case 167://Exem////////////////
                    st = SmartReader.EM4305ToId(str);
                    if (st == 0)
                    {
                        SendResult(socket, cmd);
                    }
                    else
                    {
                        SendResult(socket, cmd, st);
                    }
                    break;
                case 200://Exem////////////////
                    // Commands 200 to 202: 200 and 201 reply with data, and 202 does not. Numbers
                    // 203 and 204 reach the default.
                    st = SmartReader.CpuReset(out rStr, str);
                    if (st == 0)
                    {
                        SendResult(socket, cmd, rStr);
                    }
                    else
                    {
                        SendResult(socket, cmd, st);
                    }
                    break;
                case 201://Exem////////////////
                    st = SmartReader.CpuTransmit(out rStr, str);
                    if (st == 0)
                    {
                        SendResult(socket, cmd, rStr);
                    }
                    else
                    {
                        SendResult(socket, cmd, st);
                    }
                    break;
                case 202://Exem////////////////
                    st = SmartReader.CpuSetBaud(str);
                    if (st == 0)
                    {
                        SendResult(socket, cmd);
                    }
                    else
                    {
                        SendResult(socket, cmd, st);
                    }
                    break;
                case 205://Exem////////////////
                    // Commands 205 to 208: the reads 206 and 208 reply with data, and the writes
                    // 205 and 207 reply with the bare success frame.
                    st = SmartReader.AT24CWrite(str);
                    if (st == 0)
                    {
                        SendResult(socket, cmd);
                    }
                    else
                    {
                        SendResult(socket, cmd, st);
                    }
                    break;
                case 206://Exem////////////////
                    st = SmartReader.AT24CRead(out rStr, str);
                    if (st == 0)
                    {
                        SendResult(socket, cmd, rStr);
                    }
                    else
                    {
                        SendResult(socket, cmd, st);
                    }
                    break;
                case 207://Exem////////////////
                    st = SmartReader.AT45D041Write(str);
                    if (st == 0)
                    {
                        SendResult(socket, cmd);
                    }
                    else
                    {
                        SendResult(socket, cmd, st);
                    }
                    break;
                case 208://Exem////////////////
                    st = SmartReader.AT45D041Read(out rStr, str);
                    if (st == 0)
                    {
                        SendResult(socket, cmd, rStr);
                    }
                    else
                    {
                        SendResult(socket, cmd, st);
                    }
                    break;
                case 210://Exem////////////////
                    // Commands 210 to 217: 210 returns data through rStr, while 214, 215 and 216
                    // use strData as their out target; 211, 212, 213 and 217 reply with the bare
                    // success frame.
                    st = SmartReader.SLE4442Read(out rStr, str);
                    if (st == 0)
                    {
                        SendResult(socket, cmd, rStr);
                    }
                    else
                    {
                        SendResult(socket, cmd, st);
                    }
                    break;
                case 211://Exem////////////////
                    st = SmartReader.SLE4442Write(str);
                    if (st == 0)
                    {
                        SendResult(socket, cmd);
                    }
                    else
                    {
                        SendResult(socket, cmd, st);
                    }
                    break;
                case 212://Exem////////////////
                    st = SmartReader.Sle4442VerifySC(str);
                    if (st == 0)
                    {
                        SendResult(socket, cmd);
                    }
                    else
                    {
                        SendResult(socket, cmd, st);
                    }
                    break;
                // The command number 213 equals the tail value, with no clash for the same reason
                // as 165: 165|213|213 is command 213 with no arguments.
                case 213://Exem////////////////
                    st = SmartReader.Sle4442ChangeSC(str);
                    if (st == 0)
                    {
                        SendResult(socket, cmd);
                    }
                    else
                    {
                        SendResult(socket, cmd, st);
                    }
                    break;
                case 214://Exem////////////////
                    // Passing strData as out overwrites the method's parameter. From here on,
                    // ParseCmdData no longer holds the received message, which matters if code
                    // after the switch is meant to use strData. The same applies to cases 215,
                    // 216, 220, 224 to 226, 500 to 504 and 600.
                    st = SmartReader.Sle4442ReadSC(out strData, str);
                    if (st == 0)
                    {
                        SendResult(socket, cmd, strData);
                    }
                    else
                    {
                        SendResult(socket, cmd, st);
                    }
                    break;
                case 215://Exem////////////////
                    st = SmartReader.Sle4442ReadCounter(out strData, str);
                    if (st == 0)
                    {
                        SendResult(socket, cmd, strData);
                    }
                    else
                    {
                        SendResult(socket, cmd, st);
                    }
                    break;
                case 216://Exem////////////////
                    st = SmartReader.Sle4442ReadProBit(out strData, str);
                    if (st == 0)
                    {
                        SendResult(socket, cmd, strData);
                    }
                    else
                    {
                        SendResult(socket, cmd, st);
                    }
                    break;
                case 217://Exem////////////////
                    st = SmartReader.Sle4442Protect(str);
                    if (st == 0)
                    {
                        SendResult(socket, cmd);
                    }
                    else
                    {
                        SendResult(socket, cmd, st);
                    }
                    break;
                case 220://Exem////////////////
                    // Commands 220 to 228: 220, 224, 225 and 226 reply with data held in strData;
                    // 221, 222, 223, 227 and 228 reply with the bare success frame.
                    st = SmartReader.Sle4428Read(out strData, str);
                    if (st == 0)
                    {
                        SendResult(socket, cmd, strData);
                    }
                    else
                    {
                        SendResult(socket, cmd, st);
                    }
                    break;
                case 221://Exem////////////////
                    st = SmartReader.Sle4428Write(str);
                    if (st == 0)
                    {
                        SendResult(socket, cmd);
                    }
                    else
                    {
                        SendResult(socket, cmd, st);
                    }
                    break;
                case 222://Exem////////////////
                    st = SmartReader.Sle4428VerifySC(str);
                    if (st == 0)
                    {
                        SendResult(socket, cmd);
                    }
                    else
                    {
                        SendResult(socket, cmd, st);
                    }
                    break;
                case 223://Exem////////////////
                    st = SmartReader.Sle4428ChangeSC(str);
                    if (st == 0)
                    {
                        SendResult(socket, cmd);
                    }
                    else
                    {
                        SendResult(socket, cmd, st);
                    }
                    break;
                case 224://Exem////////////////
                    st = SmartReader.Sle4428ReadSC(out strData, str);
                    if (st == 0)
                    {
                        SendResult(socket, cmd, strData);
                    }
                    else
                    {
                        SendResult(socket, cmd, st);
                    }
                    break;
                case 225://Exem////////////////
                    st = SmartReader.Sle4428ReadCounter(out strData, str);
                    if (st == 0)
                    {
                        SendResult(socket, cmd, strData);
                    }
                    else
                    {
                        SendResult(socket, cmd, st);
                    }
                    break;
                case 226://Exem////////////////
                    st = SmartReader.Sle4428ReadWithPro(out strData, str);
                    if (st == 0)
                    {
                        SendResult(socket, cmd, strData);
                    }
                    else
                    {
                        SendResult(socket, cmd, st);
                    }
                    break;
                case 227://Exem////////////////
                    st = SmartReader.Sle4428WritePro(str);
                    if (st == 0)
                    {
                        SendResult(socket, cmd);
                    }
                    else
                    {
                        SendResult(socket, cmd, st);
                    }
                    break;
                case 228://Exem////////////////
                    st = SmartReader.Sle4428Protect(str);
                    if (st == 0)
                    {
                        SendResult(socket, cmd);
                    }
                    else
                    {
                        SendResult(socket, cmd, st);
                    }
                    break;
                case 230://Exem////////////////
                    // Commands 230 to 243: 230, 235, 236, 239 and 240 reply with data; the other
                    // nine reply with the bare success frame.
                    st = SmartReader.AT88SC102Read(out rStr, str);
                    if (st == 0)
                    {
                        SendResult(socket, cmd, rStr);
                    }
                    else
                    {
                        SendResult(socket, cmd, st);
                    }
                    break;
                case 231://Exem////////////////
                    st = SmartReader.AT88SC102Write(str);
                    if (st == 0)
                    {
                        SendResult(socket, cmd);
                    }
                    else
                    {
                        SendResult(socket, cmd, st);
                    }
                    break;
                case 232://Exem////////////////
                    st = SmartReader.AT88Sc102Erase(str);
                    if (st == 0)
                    {
                        SendResult(socket, cmd);
                    }
                    else
                    {
                        SendResult(socket, cmd, st);
                    }
                    break;
                case 233://Exem////////////////
                    st = SmartReader.AT88SC102VerifySC(str);
                    if (st == 0)
                    {
                        SendResult(socket, cmd);
                    }
                    else
                    {
                        SendResult(socket, cmd, st);
                    }
                    break;
                case 234://Exem////////////////
                    st = SmartReader.AT88SC102ChangeSC(str);
                    if (st == 0)
                    {
                        SendResult(socket, cmd);
                    }
                    else
                    {
                        SendResult(socket, cmd, st);
                    }
                    break;
                case 235://Exem////////////////
                    st = SmartReader.AT88SC102ReadSC(out rStr, str);
                    if (st == 0)
                    {
                        SendResult(socket, cmd, rStr);
                    }
                    else
                    {
                        SendResult(socket, cmd, st);
                    }
                    break;
                case 236://Exem////////////////
                    st = SmartReader.AT88SC102ReadCounter(out rStr, str);
                    if (st == 0)
                    {
                        SendResult(socket, cmd, rStr);
                    }
                    else
                    {
                        SendResult(socket, cmd, st);
                    }
                    break;
                case 237://Exem////////////////
                    st = SmartReader.AT88SC102VerifyEraseKey(str);
                    if (st == 0)
                    {
                        SendResult(socket, cmd);
                    }
                    else
                    {
                        SendResult(socket, cmd, st);
                    }
                    break;
                case 238://Exem////////////////
                    st = SmartReader.AT88SC102ChangeEraseKey(str);
                    if (st == 0)
                    {
                        SendResult(socket, cmd);
                    }
                    else
                    {
                        SendResult(socket, cmd, st);
                    }
                    break;
                case 239://Exem////////////////
                    st = SmartReader.AT88SC102ReadEraseKey(out rStr, str);
                    if (st == 0)
                    {
                        SendResult(socket, cmd, rStr);
                    }
                    else
                    {
                        SendResult(socket, cmd, st);
                    }
                    break;
                case 240://Exem////////////////
                    st = SmartReader.AT88SC102ReadEraseCounter(out rStr, str);
                    if (st == 0)
                    {
                        SendResult(socket, cmd, rStr);
                    }
                    else
                    {
                        SendResult(socket, cmd, st);
                    }
                    break;
                case 241://Exem////////////////
                    st = SmartReader.AT88SC102PrRdClear(str);
                    if (st == 0)
                    {
                        SendResult(socket, cmd);
                    }
                    else
                    {
                        SendResult(socket, cmd, st);
                    }
                    break;
                case 242://Exem////////////////
                    st = SmartReader.AT88SC102SimulatePsnl(str);
                    if (st == 0)
                    {
                        SendResult(socket, cmd);
                    }
                    else
                    {
                        SendResult(socket, cmd, st);
                    }
                    break;
                case 243://Exem////////////////
                    st = SmartReader.AT88SC102Psnl(str);
                    if (st == 0)
                    {
                        SendResult(socket, cmd);
                    }
                    else
                    {
                        SendResult(socket, cmd, st);
                    }
                    break;
                case 250://Exem////////////////
                    // Commands 250 to 263: 250, 255, 256, 259 and 260 reply with data; the other
                    // nine reply with the bare success frame.
                    st = SmartReader.AT88SC1604Read(out rStr, str);
                    if (st == 0)
                    {
                        SendResult(socket, cmd, rStr);
                    }
                    else
                    {
                        SendResult(socket, cmd, st);
                    }
                    break;
                case 251://Exem////////////////
                    st = SmartReader.AT88SC1604Write(str);
                    if (st == 0)
                    {
                        SendResult(socket, cmd);
                    }
                    else
                    {
                        SendResult(socket, cmd, st);
                    }
                    break;
                case 252://Exem////////////////
                    st = SmartReader.AT88SC1604Erase(str);
                    if (st == 0)
                    {
                        SendResult(socket, cmd);
                    }
                    else
                    {
                        SendResult(socket, cmd, st);
                    }
                    break;
                case 253://Exem////////////////
                    st = SmartReader.AT88SC1604VerifySC(str);
                    if (st == 0)
                    {
                        SendResult(socket, cmd);
                    }
                    else
                    {
                        SendResult(socket, cmd, st);
                    }
                    break;
                case 254://Exem////////////////
                    st = SmartReader.AT88SC1604ChangeSC(str);
                    if (st == 0)
                    {
                        SendResult(socket, cmd);
                    }
                    else
                    {
                        SendResult(socket, cmd, st);
                    }
                    break;
                case 255://Exem////////////////
                    st = SmartReader.AT88SC1604ReadSC(out rStr, str);
                    if (st == 0)
                    {
                        SendResult(socket, cmd, rStr);
                    }
                    else
                    {
                        SendResult(socket, cmd, st);
                    }
                    break;
                case 256://Exem////////////////
                    st = SmartReader.AT88SC1604ReadCounter(out rStr, str);
                    if (st == 0)
                    {
                        SendResult(socket, cmd, rStr);
                    }
                    else
                    {
                        SendResult(socket, cmd, st);
                    }
                    break;
                case 257://Exem////////////////
                    st = SmartReader.AT88SC1604VerifyEraseKey(str);
                    if (st == 0)
                    {
                        SendResult(socket, cmd);
                    }
                    else
                    {
                        SendResult(socket, cmd, st);
                    }
                    break;
                case 258://Exem////////////////
                    st = SmartReader.AT88SC1604ChangeEraseKey(str);
                    if (st == 0)
                    {
                        SendResult(socket, cmd);
                    }
                    else
                    {
                        SendResult(socket, cmd, st);
                    }
                    break;
                case 259://Exem////////////////
                    st = SmartReader.AT88SC1604ReadEraseKey(out rStr, str);
                    if (st == 0)
                    {
                        SendResult(socket, cmd, rStr);
                    }
                    else
                    {
                        SendResult(socket, cmd, st);
                    }
                    break;
                case 260://Exem////////////////
                    st = SmartReader.AT88SC1604ReadEraseKeyCounter(out rStr, str);
                    if (st == 0)
                    {
                        SendResult(socket, cmd, rStr);
                    }
                    else
                    {
                        SendResult(socket, cmd, st);
                    }
                    break;
                case 261://Exem////////////////
                    st = SmartReader.AT88SC1604PrRdClear(str);
                    if (st == 0)
                    {
                        SendResult(socket, cmd);
                    }
                    else
                    {
                        SendResult(socket, cmd, st);
                    }
                    break;
                case 262://Exem////////////////
                    st = SmartReader.AT88SC1604SimulatePsnl(str);
                    if (st == 0)
                    {
                        SendResult(socket, cmd);
                    }
                    else
                    {
                        SendResult(socket, cmd, st);
                    }
                    break;
                case 263://Exem////////////////
                    st = SmartReader.AT88SC1604Psnl(str);
                    if (st == 0)
                    {
                        SendResult(socket, cmd);
                    }
                    else
                    {
                        SendResult(socket, cmd, st);
                    }
                    break;
                case 270://Exem////////////////
                    // Commands 270 to 282: 270, 271, 273, 277, 278, 279 and 281 reply with data;
                    // 272, 274, 275, 276, 280 and 282 reply with the bare success frame.
                    st = SmartReader.AT88SC1608Reset(out rStr, str);
                    if (st == 0)
                    {
                        SendResult(socket, cmd, rStr);
                    }
                    else
                    {
                        SendResult(socket, cmd, st);
                    }
                    break;
                case 271://Exem////////////////
                    st = SmartReader.AT88SC1608ReadUser(out rStr, str);
                    if (st == 0)
                    {
                        SendResult(socket, cmd, rStr);
                    }
                    else
                    {
                        SendResult(socket, cmd, st);
                    }
                    break;
                case 272://Exem////////////////
                    st = SmartReader.AT88SC1608WriteUser(str);
                    if (st == 0)
                    {
                        SendResult(socket, cmd);
                    }
                    else
                    {
                        SendResult(socket, cmd, st);
                    }
                    break;
                case 273://Exem////////////////
                    st = SmartReader.AT88SC1608ReadConfig(out rStr, str);
                    if (st == 0)
                    {
                        SendResult(socket, cmd, rStr);
                    }
                    else
                    {
                        SendResult(socket, cmd, st);
                    }
                    break;
                case 274://Exem////////////////
                    st = SmartReader.AT88SC1608WriteConfig(str);
                    if (st == 0)
                    {
                        SendResult(socket, cmd);
                    }
                    else
                    {
                        SendResult(socket, cmd, st);
                    }
                    break;
                case 275://Exem////////////////
                    st = SmartReader.AT88SC1608VerifyPwd(str);
                    if (st == 0)
                    {
                        SendResult(socket, cmd);
                    }
                    else
                    {
                        SendResult(socket, cmd, st);
                    }
                    break;
                case 276://Exem////////////////
                    st = SmartReader.AT88SC1608ChangePwd(str);
                    if (st == 0)
                    {
                        SendResult(socket, cmd);
                    }
                    else
                    {
                        SendResult(socket, cmd, st);
                    }
                    break;
                case 277://Exem////////////////
                    st = SmartReader.AT88SC1608ReadPwd(out rStr, str);
                    if (st == 0)
                    {
                        SendResult(socket, cmd, rStr);
                    }
                    else
                    {
                        SendResult(socket, cmd, st);
                    }
                    break;
                case 278://Exem////////////////
                    st = SmartReader.AT88SC1608ReadPwdCounter(out rStr, str);
                    if (st == 0)
                    {
                        SendResult(socket, cmd, rStr);
                    }
                    else
                    {
                        SendResult(socket, cmd, st);
                    }
                    break;
                case 279://Exem////////////////
                    st = SmartReader.AT88SC1608ReadAR(out rStr, str);
                    if (st == 0)
                    {
                        SendResult(socket, cmd, rStr);
                    }
                    else
                    {
                        SendResult(socket, cmd, st);
                    }
                    break;
                case 280://Exem////////////////
                    st = SmartReader.AT88SC1608WriteAR(str);
                    if (st == 0)
                    {
                        SendResult(socket, cmd);
                    }
                    else
                    {
                        SendResult(socket, cmd, st);
                    }
                    break;
                case 281://Exem////////////////
                    st = SmartReader.AT88SC1608ReadFuse(out rStr, str);
                    if (st == 0)
                    {
                        SendResult(socket, cmd, rStr);
                    }
                    else
                    {
                        SendResult(socket, cmd, st);
                    }
                    break;
                case 282://Exem////////////////
                    st = SmartReader.AT88SC1608Psnl(str);
                    if (st == 0)
                    {
                        SendResult(socket, cmd);
                    }
                    else
                    {
                        SendResult(socket, cmd, st);
                    }
                    break;
                case 290:
                    // Commands 290 to 305: 290, 291, 293, 297, 298, 299, 301 and 303 reply with
                    // data; the other eight reply with the bare success frame.
                    st = SmartReader.AT88SC153Reset(out rStr, str);
                    if (st == 0)
                    {
                        SendResult(socket, cmd, rStr);
                    }
                    else
                    {
                        SendResult(socket, cmd, st);
                    }
                    break;
                case 291:
                    st = SmartReader.AT88SC153ReadUser(out rStr, str);
                    if (st == 0)
                    {
                        SendResult(socket, cmd, rStr);
                    }
                    else
                    {
                        SendResult(socket, cmd, st);
                    }
                    break;
                case 292:
                    st = SmartReader.AT88SC153WriteUser(str);
                    if (st == 0)
                    {
                        SendResult(socket, cmd);
                    }
                    else
                    {
                        SendResult(socket, cmd, st);
                    }
                    break;
                case 293:
                    st = SmartReader.AT88SC153ReadConfig(out rStr, str);
                    if (st == 0)
                    {
                        SendResult(socket, cmd, rStr);
                    }
                    else
                    {
                        SendResult(socket, cmd, st);
                    }
                    break;
                case 294:
                    st = SmartReader.AT88SC153WriteConfig(str);
                    if (st == 0)
                    {
                        SendResult(socket, cmd);
                    }
                    else
                    {
                        SendResult(socket, cmd, st);
                    }
                    break;
                case 295:
                    st = SmartReader.AT88SC153VerifyPwd(str);
                    if (st == 0)
                    {
                        SendResult(socket, cmd);
                    }
                    else
                    {
                        SendResult(socket, cmd, st);
                    }
                    break;
                case 296:
                    st = SmartReader.AT88SC153ChangePwd(str);
                    if (st == 0)
                    {
                        SendResult(socket, cmd);
                    }
                    else
                    {
                        SendResult(socket, cmd, st);
                    }
                    break;
                case 297:
                    st = SmartReader.AT88SC153ReadPwd(out rStr, str);
                    if (st == 0)
                    {
                        SendResult(socket, cmd, rStr);
                    }
                    else
                    {
                        SendResult(socket, cmd, st);
                    }
                    break;
                case 298:
                    st = SmartReader.AT88SC153ReadPwdCounter(out rStr, str);
                    if (st == 0)
                    {
                        SendResult(socket, cmd, rStr);
                    }
                    else
                    {
                        SendResult(socket, cmd, st);
                    }
                    break;
                case 299:
                    st = SmartReader.AT88SC153ReadAR(out rStr, str);
                    if (st == 0)
                    {
                        SendResult(socket, cmd, rStr);
                    }
                    else
                    {
                        SendResult(socket, cmd, st);
                    }
                    break;
                case 300:
                    st = SmartReader.AT88SC153WriteAR(str);
                    if (st == 0)
                    {
                        SendResult(socket, cmd);
                    }
                    else
                    {
                        SendResult(socket, cmd, st);
                    }
                    break;
                case 301:
                    st = SmartReader.AT88SC153ReadDCR(out rStr, str);
                    if (st == 0)
                    {
                        SendResult(socket, cmd, rStr);
                    }
                    else
                    {
                        SendResult(socket, cmd, st);
                    }
                    break;
                case 302:
                    st = SmartReader.AT88SC153WriteDCR(str);
                    if (st == 0)
                    {
                        SendResult(socket, cmd);
                    }
                    else
                    {
                        SendResult(socket, cmd, st);
                    }
                    break;
                case 303:
                    st = SmartReader.AT88SC153ReadFuse(out rStr, str);
                    if (st == 0)
                    {
                        SendResult(socket, cmd, rStr);
                    }
                    else
                    {
                        SendResult(socket, cmd, st);
                    }
                    break;
                case 304:
                    st = SmartReader.AT88SC153WriteFuse(str);
                    if (st == 0)
                    {
                        SendResult(socket, cmd);
                    }
                    else
                    {
                        SendResult(socket, cmd, st);
                    }
                    break;
                case 305:
                    st = SmartReader.AT88SC153Psnl(str);
                    if (st == 0)
                    {
                        SendResult(socket, cmd);
                    }
                    else
                    {
                        SendResult(socket, cmd, st);
                    }
                    break;
                case 500://Exem////////////////
                    // Commands 500 to 504 all reply with data, and all receive it through strData
                    // rather than rStr.
                    st = SmartReader.MagneticStripRead(out strData, str);
                    if (st == 0)
                    {
                        SendResult(socket, cmd, strData);
                    }
                    else
                    {
                        SendResult(socket, cmd, st);
                    }
                    break;
                case 501://Exem////////////////
                    st = SmartReader.IdentityRead(out strData, str);
                    if (st == 0)
                    {
                        SendResult(socket, cmd, strData);
                    }
                    else
                    {
                        SendResult(socket, cmd, st);
                    }
                    break;
                case 502://Exem////////////////
                    st = SmartReader.SocialSecurityReadInfo(out strData, str);
                    if (st == 0)
                    {
                        SendResult(socket, cmd, strData);
                    }
                    else
                    {
                        SendResult(socket, cmd, st);
                    }
                    break;
                case 503://Exem////////////////
                    st = SmartReader.HealthReadNumber(out strData, str);
                    if (st == 0)
                    {
                        SendResult(socket, cmd, strData);
                    }
                    else
                    {
                        SendResult(socket, cmd, st);
                    }
                    break;
                case 504://Exem////////////////
                    st = SmartReader.BankReadNumber(out strData, str);
                    if (st == 0)
                    {
                        SendResult(socket, cmd, strData);
                    }
                    else
                    {
                        SendResult(socket, cmd, st);
                    }
                    break;
                case 600://Exem////////////////
                    // Command 600 replies with data through strData. No number above 600 has a
                    // case.
                    st = SmartReader.GetCardAuthority(out strData, str);
                    if (st == 0)
                    {
                        SendResult(socket, cmd, strData);
                    }
                    else
                    {
                        SendResult(socket, cmd, st);
                    }
                    break;
                default:
                    // Unknown numbers and non-numeric commands end here through the error
                    // overload. 165|abc|213 leaves cmd at 0, so the reply is 165|0|-40|<text>|213
                    // and shows 0, not the text that was sent.
                    SendResult(socket, cmd, (short)-40); //不能识别的命令，返回错误
                    break;
            }
            // Reached for every frame that passed the head and tail checks, including unknown
            // commands and failed reader calls; only a framing failure returns false.
            return true;

        }
        #endregion

        #region Windows服务设计器生成的代码

        /// <summary>
        /// With disposing true, the component container created in InitializeComponent is disposed
        /// when it exists. base.Dispose always runs, so ServiceBase releases its own resources on
        /// both paths.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing && components != null)
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// Creates the designer component container and sets ServiceName, the name under which
        /// ServiceBase identifies this service to the service control manager.
        /// </summary>
        private void InitializeComponent()
        {
            components = new System.ComponentModel.Container();
            this.ServiceName = "ReaderService";
        }

        #endregion
    }

    #endregion
}

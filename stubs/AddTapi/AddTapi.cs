// Stand-in for Traysoft AddTapi.NET (TAPI telephony), with the members that 016 WinTelefoniePlus calls. There is no
// telephone system here: the lines are named by ADDTAPI_LINES (";"-separated, default "Leitung 1"), and the calls
// come from the file named by ADDTAPI_FEED, read from Initialize on, one command a line as it is appended:
//   incoming;<line>;<caller number>    a call rings on the line (IncomingCall)
//   connected                          the current call is answered (CallConnected)
//   disconnected                       the current call ends (CallDisconnected)
// Dial starts an outgoing call (OutgoingCall) and writes "TAPI: dial <line> <number>" to standard error. The events
// are raised on the thread that called Initialize (its synchronization context), as a TAPI message window would.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Threading;

namespace Traysoft.AddTapi
{
    public enum TapiCallDirection { Incoming, Outgoing }

    public enum TapiMediaMode { Unknown, InteractiveVoice }

    public class TapiEventArgs : EventArgs
    {
        public TapiEventArgs(TapiCall call) { Call = call; }
        public TapiCall Call { get; }
        public TapiLine Line => Call.Line;
    }

    public class TapiErrorEventArgs : EventArgs
    {
        public TapiErrorEventArgs(string message) { Message = message; }
        public string Message { get; }
    }

    public static class TapiApp
    {
        static readonly List<TapiLine> lines = new List<TapiLine>();
        static SynchronizationContext context;
        static Timer timer;
        static long feedPosition;
        static int lastCallId;
        static TapiCall current;

        public static string SerialNumber { get; set; }
        public static List<TapiLine> Lines => lines;

        public static event EventHandler<TapiEventArgs> IncomingCall;
        public static event EventHandler<TapiEventArgs> OutgoingCall;
        public static event EventHandler<TapiEventArgs> CallConnected;
        public static event EventHandler<TapiEventArgs> CallDisconnected;
        public static event EventHandler<TapiErrorEventArgs> TapiError;

        public static void Initialize(string applicationName)
        {
            context = SynchronizationContext.Current;
            timer?.Dispose();
            lines.Clear();
            foreach (var name in (Environment.GetEnvironmentVariable("ADDTAPI_LINES") ?? "Leitung 1").Split(';'))
                lines.Add(new TapiLine(name));
            var feed = Environment.GetEnvironmentVariable("ADDTAPI_FEED");
            if (string.IsNullOrEmpty(feed)) return;
            lock (feedLock) { feedFile = feed; feedPosition = File.Exists(feed) ? new FileInfo(feed).Length : 0; }
            timer = new Timer(_ => ReadFeed(feed), null, 200, 200);
        }

        static readonly object feedLock = new object();
        static string feedFile;

        static void ReadFeed(string feed)
        {
            string text;
            // the timer's callbacks may overlap on a busy machine (or outlast a new Initialize): each line is read once
            lock (feedLock)
            {
                if (feed != feedFile || !File.Exists(feed) || new FileInfo(feed).Length <= feedPosition) return;
                using (var stream = new FileStream(feed, FileMode.Open, FileAccess.Read, FileShare.ReadWrite))
                {
                    stream.Position = feedPosition;
                    text = new StreamReader(stream).ReadToEnd();
                    // a line still being appended is left for the next tick
                    text = text.Substring(0, text.LastIndexOf('\n') + 1);
                    feedPosition += System.Text.Encoding.UTF8.GetByteCount(text);
                }
            }
            foreach (var command in text.Split('\n').Select(l => l.Trim()).Where(l => l.Length > 0))
                Raise(() => Execute(command.Split(';')));
        }

        static void Execute(string[] command)
        {
            switch (command[0].ToLowerInvariant())
            {
                case "incoming":
                    var line = lines.FirstOrDefault(l => l.Name == command[1]);
                    if (line == null || !line.IsOpen) { TapiError?.Invoke(null, new TapiErrorEventArgs("Line not open: " + command[1])); return; }
                    current = new TapiCall(line, TapiCallDirection.Incoming, command[2], "");
                    IncomingCall?.Invoke(null, new TapiEventArgs(current));
                    break;
                case "connected":
                    if (current != null) CallConnected?.Invoke(null, new TapiEventArgs(current));
                    break;
                case "disconnected":
                    current?.Disconnect();
                    break;
            }
        }

        internal static void Raise(Action action)
        {
            if (context != null) context.Post(_ => action(), null); else action();
        }

        internal static TapiCall Dial(TapiLine line, string number)
        {
            Console.Error.WriteLine("TAPI: dial " + line.Name + " " + number);
            current = new TapiCall(line, TapiCallDirection.Outgoing, "", number);
            OutgoingCall?.Invoke(null, new TapiEventArgs(current));
            return current;
        }

        internal static void Disconnected(TapiCall call) => CallDisconnected?.Invoke(null, new TapiEventArgs(call));

        internal static int NextCallId() => Interlocked.Increment(ref lastCallId);
    }

    public class TapiLine
    {
        internal TapiLine(string name) { Name = name; }
        public string Name { get; }
        public bool IsOpen { get; private set; }

        public void Open(bool owner, object callback, TapiMediaMode mediaMode = TapiMediaMode.Unknown) => IsOpen = true;

        public TapiCall Dial(string number) => TapiApp.Dial(this, number);

        public override string ToString() => Name;
    }

    public class TapiCall
    {
        internal TapiCall(TapiLine line, TapiCallDirection direction, string callerId, string calledId)
        {
            Line = line; Direction = direction; CallerID = callerId; CalledID = calledId;
            CallID = TapiApp.NextCallId();
        }

        public TapiLine Line { get; }
        public TapiCallDirection Direction { get; }
        public string CallerID { get; }
        public string CalledID { get; }
        public int CallID { get; }
        public Guid Guid { get; } = Guid.NewGuid();

        public void Disconnect() => TapiApp.Disconnected(this);
    }
}

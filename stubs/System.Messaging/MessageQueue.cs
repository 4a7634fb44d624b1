// Stand-in for MSMQ (System.Messaging) on this host, only the members the code calls. A private
// queue is a folder under the spool (MSMQ_SPOOL, default [temp]/msmq): a message is a file
// [LookupId].msg holding the formatter's body; a receive inside a transaction renames it to .rcv,
// Commit deletes it, Abort puts it back. The subqueue "q;poison" is the folder q/poison. Every
// machine name means this machine. Creating a queue is the administrator's job, as with MSMQ:
// mkdir -p "$MSMQ_SPOOL/<queue>".
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Runtime.InteropServices;
using System.Threading;

namespace System.Messaging
{
    public enum MessageQueueTransactionType { None = 0, Automatic = 1, Single = 3 }

    // The code calls none of these: Mono's System.ServiceModel (MsmqIntegration) names them in its fields, and a
    // web application's bin (013) gives it this stand-in, where WCF's client configuration reads every type.
    public enum AcknowledgeTypes { }
    public enum Acknowledgment { }
    public enum MessageType { }
    public enum MessagePriority { }

    public class MessageQueue
    {
        private readonly string mName;

        public MessageQueue(string path)
        {
            // ".\private$\q", "FormatName:DIRECT=OS:m\private$\q", "FormatName:DIRECT=http://h/msmq/private$/q"
            mName = path.Substring(path.LastIndexOfAny(new[] { '\\', '/' }) + 1);
            Formatter = new XmlMessageFormatter();
        }

        internal static string Spool =>
            Environment.GetEnvironmentVariable("MSMQ_SPOOL") is string s && s.Length > 0 ? s : Path.Combine(Path.GetTempPath(), "msmq");

        internal string Folder => Path.Combine(Spool, mName);

        public IMessageFormatter Formatter { get; set; }

        public string QueueName => @"private$\" + mName;

        public string FormatName => @"DIRECT=OS:.\private$\" + mName;

        public static MessageQueue[] GetPrivateQueuesByMachine(string machineName) =>
            Directory.Exists(Spool)
                ? Directory.GetDirectories(Spool).OrderBy(d => d).Select(d => new MessageQueue(@".\private$\" + Path.GetFileName(d))).ToArray()
                : new MessageQueue[0];

        public void Send(object obj, MessageQueueTransactionType transactionType)
        {
            if (!Directory.Exists(Folder)) throw new MessageQueueException("The queue does not exist: " + QueueName);
            var lMessage = obj as Message ?? new Message(obj);
            var lStream = new MemoryStream();
            (lMessage.Formatter ?? Formatter).Write(lStream, lMessage.Body);
            // Written aside, then renamed, so a receiver never sees half a message.
            var lTemp = Path.Combine(Folder, Guid.NewGuid().ToString("N") + ".tmp");
            File.WriteAllBytes(lTemp, lStream.ToArray());
            for (var lId = DateTime.UtcNow.Ticks; ; lId++)
            {
                try { File.Move(lTemp, MessagePath(Folder, lId, ".msg")); lMessage.LookupId = lId; return; }
                catch (IOException) when (File.Exists(MessagePath(Folder, lId, ".msg"))) { }
            }
        }

        public Message Receive(TimeSpan timeout, MessageQueueTransaction transaction)
        {
            var lEnd = DateTime.UtcNow + timeout;
            while (true)
            {
                foreach (var lFile in Directory.Exists(Folder) ? Directory.GetFiles(Folder, "*.msg").OrderBy(f => f) : Enumerable.Empty<string>())
                {
                    var lId = long.Parse(Path.GetFileNameWithoutExtension(lFile));
                    var lTaken = MessagePath(Folder, lId, ".rcv");
                    try { File.Move(lFile, lTaken); }
                    catch (IOException) { continue; } // another receiver took it
                    transaction.Received(lFile, lTaken);
                    return new Message { LookupId = lId, BodyStream = new MemoryStream(File.ReadAllBytes(lTaken)), Formatter = Formatter };
                }
                if (DateTime.UtcNow >= lEnd) throw new MessageQueueException("Timeout for the requested operation has expired.");
                Thread.Sleep(100);
            }
        }

        internal static string MessagePath(string aFolder, long aId, string aExtension) => Path.Combine(aFolder, aId.ToString("D19") + aExtension);
    }

    public class Message
    {
        private object mBody;

        public Message() { }

        public Message(object body) { mBody = body; }

        public object Body
        {
            get => mBody ?? (BodyStream == null ? null : mBody = Formatter.Read(BodyStream));
            set => mBody = value;
        }

        public Stream BodyStream { get; set; }

        public IMessageFormatter Formatter { get; set; }

        public long LookupId { get; internal set; }
    }

    public class MessageQueueTransaction : IDisposable
    {
        private readonly List<KeyValuePair<string, string>> mReceived = new List<KeyValuePair<string, string>>();

        public void Begin() => mReceived.Clear();

        internal void Received(string aFile, string aTaken) => mReceived.Add(new KeyValuePair<string, string>(aFile, aTaken));

        public void Commit()
        {
            foreach (var lTaken in mReceived) File.Delete(lTaken.Value);
            mReceived.Clear();
        }

        public void Abort()
        {
            foreach (var lTaken in mReceived) if (File.Exists(lTaken.Value)) File.Move(lTaken.Value, lTaken.Key);
            mReceived.Clear();
        }

        public void Dispose() => Abort();
    }

    public class MessageQueueException : ExternalException
    {
        internal MessageQueueException(string message) : base(message) { }
    }
}

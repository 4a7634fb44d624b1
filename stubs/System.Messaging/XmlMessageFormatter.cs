// Stand-in for MSMQ (System.Messaging): see MessageQueue.cs.
using System.IO;
using System.Linq;
using System.Xml;
using System.Xml.Serialization;

namespace System.Messaging
{
    /// <summary>
    /// Takes the body stream directly, unlike System.Messaging, whose IMessageFormatter reads from
    /// and writes to a Message.
    /// </summary>
    public interface IMessageFormatter
    {
        object Read(Stream body);

        void Write(Stream body, object obj);
    }

    public class XmlMessageFormatter : IMessageFormatter
    {
        private readonly Type[] mTargetTypes;

        public XmlMessageFormatter() : this(new Type[0]) { }

        public XmlMessageFormatter(Type[] targetTypes) { mTargetTypes = targetTypes; }

        public object Read(Stream body)
        {
            foreach (var lSerializer in mTargetTypes.Select(t => new XmlSerializer(t)))
            {
                body.Position = 0;
                using (var lReader = XmlReader.Create(body, new XmlReaderSettings { CloseInput = false }))
                {
                    if (lSerializer.CanDeserialize(lReader)) return lSerializer.Deserialize(lReader);
                }
            }
            throw new InvalidOperationException("Cannot deserialize the message passed as an argument. Cannot recognize the serialization format.");
        }

        public void Write(Stream body, object obj) => new XmlSerializer(obj.GetType()).Serialize(body, obj);
    }
}

/*
 * Plain IMessageInformation implementation holding message text, a message type and a JsFunction
 * name.
 */
namespace RnD.Common.Model
{
    using RnD.Common.Enums;

    public class MessageInformation : IMessageInformation
    {
        public string Message { get; set; }

        public MessageType MessageType { get; set; }

        public string JsFunction { get; set; }
    }
}

/*
 * A message with its text, its MessageType and a JsFunction string.
 */
namespace RnD.Common.Model
{
    using RnD.Common.Enums;

    public interface IMessageInformation
    {
        string Message { get; set; }
        MessageType MessageType { get; set; }
        string JsFunction { get; set; }
    }
}

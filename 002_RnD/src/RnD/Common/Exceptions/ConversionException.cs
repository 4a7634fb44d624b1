namespace RnD.Common.Exceptions
{
    using System;
    using System.Runtime.Serialization;

    /// <summary>
    /// Business error raised when a value cannot be converted.
    /// </summary>
    public class ConversionException : BusinessException
    {
        public ConversionException() : base()
        {
        }

        public ConversionException(string aMessage) : base(aMessage)
        {
        }

        public ConversionException(string aMessage, Exception aInnerException) : base(aMessage, aInnerException)
        {
        }

        // A constructor is needed for serialization when an
        // exception propagates from a remoting server to the client. 
        public ConversionException(SerializationInfo aSerializationInfo,
            StreamingContext aStreamingContext) : base(aSerializationInfo, aStreamingContext)
        {
        }

    }
}

/*
 * A BusinessException for time-zone failures that never sets a BusinessError, so Message is the
 * given text; the single-argument exception constructor reuses the inner exception's message.
 */
using System;
using RnD.Common.Exceptions;

namespace RnD.Common.TimeZone
{
    public class TimeZoneException : BusinessException
    {
        public TimeZoneException() : base() { }
        public TimeZoneException(string aMessage) : base(aMessage) { }
        public TimeZoneException(string aMessage, Exception aInnerException) : base(aMessage, aInnerException) { }
        public TimeZoneException(Exception aInnerException) : base(aInnerException.Message, aInnerException) { }
    }
}

/*
 * Exception type derived directly from Exception, with only the parameterless and message
 * constructors.
 */
namespace RnD.Common.Exceptions
{
    using System;

    public class ObsoleteException : Exception
    {
        public ObsoleteException() : base()
        {
        }

        public ObsoleteException(string aMessage) : base(aMessage)
        {
        }
    }
}

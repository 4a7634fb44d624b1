/*
 * An exception that may carry a BusinessError code and parameter strings; when a code is present,
 * Message returns that enum member's name in place of any text given to the constructor. The
 * serialization constructor and GetObjectData only defer to the base class, so neither the code
 * nor the parameters are part of the serialized state.
 */
using System;
using System.Runtime.Serialization;

namespace RnD.Common.Exceptions
{
    [Serializable]
    public class BusinessException : Exception
    {
        /// <summary>
        /// Null unless one of the two code-taking constructors ran; Message and Error both depend
        /// on it.
        /// </summary>
        private readonly BusinessError? mBusinessError;
        private readonly string[] mParameterValues;
        
        public BusinessException()
            : base()
        {
        }

        public BusinessException(BusinessError aBusinessError)
            : base() {
                mBusinessError = aBusinessError;
        }

        public BusinessException(string aMessage)
            : base(aMessage)
        {
        }

        public BusinessException(string aMessage, BusinessError aBusinessError, params String[] aParameterValues)
            : base(aMessage) {
            mBusinessError = aBusinessError;
            mParameterValues = aParameterValues;
        }

        public BusinessException(string aMessage, Exception aInnerException)
            : base(aMessage, aInnerException)
        {
        }

        protected BusinessException(SerializationInfo aInfo, StreamingContext aContext)
            : base(aInfo, aContext)
        {
        }

        public override void GetObjectData(SerializationInfo aInfo, StreamingContext aContext)
        {
            base.GetObjectData(aInfo, aContext);
        }
        

        public override string Message
        {
            get
            {
                if (!mBusinessError.HasValue)
                    return base.Message;
                
                // A value with no defined BusinessError member makes Enum.GetName return null.
                return Enum.GetName(typeof(BusinessError), mBusinessError.Value);
            }

        }

        public BusinessError? Error { get { return mBusinessError; } }
    }
}

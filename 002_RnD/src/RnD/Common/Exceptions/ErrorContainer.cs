namespace RnD.Common.Exceptions
{
    using RnD.Common.Enums;
    using System;

    /// <summary>
    /// Error container which is used to collect the errors that gets mapped to an AliasError
    /// </summary>
    public class ErrorContainer
    {
        /// <summary>
        /// This could be a technical exception or just an error message for the user.
        /// </summary>
        public string ErrorMessage;

        /// <summary>
        /// Set only by the authorization constructor. The other constructors set only ErrorMessage.
        /// </summary>
        public BusinessException BusinessException;

        public AuthorizationResult AuthorizationResult;

        /// <summary>
        /// Protected, so only subclasses create empty containers.
        /// </summary>
        protected ErrorContainer() { }

        /// <summary>
        /// Adding a constructor for Business Exceptions to just set the message
        /// </summary>
        /// <param name="aBusinessError"></param>
        private ErrorContainer(BusinessError aBusinessError)
        {
            // Uses the enum's ToString, so the message is the member name, not a user text.
            ErrorMessage = aBusinessError.ToString();
        }

        /// <summary>
        /// Adding constructor for system exceptions to just get the message
        /// </summary>
        /// <param name="aException"></param>
        private ErrorContainer(Exception aException)
        {
            // Keeps only the message; the stack trace and inner exceptions are dropped.
            ErrorMessage = aException.Message;
        }

        /// <summary>
        /// Adding constructor to add AuthorizationResult enum in case of errors regarding Authorization
        /// </summary>
        /// <param name="aAuthorizationResultMessage">Display message for the AuthorizationResult enum</param>
        /// <param name="aAuthorizationResult">AuthorizationResult enum recieved from the authorization service</param>
        public ErrorContainer(string aAuthorizationResultMessage, AuthorizationResult aAuthorizationResult)
        {
            AuthorizationResult = aAuthorizationResult;
            ErrorMessage = aAuthorizationResultMessage;
            // Wraps the same message in a BusinessException, so callers that check the exception
            // see the authorization failure.
            BusinessException = new BusinessException(aAuthorizationResultMessage);
        }

    }
}

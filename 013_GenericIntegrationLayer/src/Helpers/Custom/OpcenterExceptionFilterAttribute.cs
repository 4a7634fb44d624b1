/*
 * Web API exception filter that turns any exception escaping an action into a 500 response from
 * ResponseCreator.InternalServerError and then logs it. HandleException picks the message and
 * type. A BusinessException keeps its message and is marked handled. A TargetInvocationException
 * is unwrapped to its inner exception. An AggregateException yields its inner messages joined by
 * newlines, marked handled. Any other exception keeps its message and is marked unhandled, and a
 * null exception gets the fixed fallback text.
 */
namespace GenericIntegrationLayer.Helpers.Custom
{
    using System;
    using System.Net.Http;
    using System.Reflection;
    using System.Web.Http.Filters;
    using LorriVio.Logger;
    using RnD.Common.Exceptions;
    using System.Linq;
    using System.Collections.Generic;
    using RALSATO.Helpers;

    /// <summary>
    /// Represents RALSATO's exception filter attribute.
    /// </summary>
    internal class OpcenterExceptionFilterAttribute : ExceptionFilterAttribute
    {
        private const string unhandledExceptionMessage = "An unhandled exception occurred.";
        private static readonly ILog Log = LogManager.GetLogger(typeof(OpcenterExceptionFilterAttribute));

        public override void OnException(HttpActionExecutedContext context)
        {
            ExceptionResult result = HandleException(context.Exception);
            // The chosen message and type go to the client, while the log below records the
            // original exception, not the unwrapped or joined one.
            context.Response = ResponseCreator.InternalServerError(context.Request, result.Message, result.exType);
            Log.Error(context.Exception.Message, context.Exception);
        }

        private ExceptionResult HandleException(Exception exception)
        {
            if (exception is BusinessException)
            {
                return new ExceptionResult(exception.Message, ExceptionType.HandledException);
            }
            else if (exception is TargetInvocationException)
            {
                if (exception.InnerException != null)
                {
                    // Recurses through every level of wrapping, e.g. a TargetInvocationException
                    // around a BusinessException("bad input") gives ("bad input",
                    // HandledException).
                    return HandleException(exception.InnerException);
                }
                else
                {
                    return new ExceptionResult(exception.Message, ExceptionType.HandledException);
                }
            }
            else if (exception is AggregateException)
            {
                string messages = GetAggregateExceptionMessage(exception);
                return new ExceptionResult(messages, ExceptionType.HandledException);
            }
            else if (exception != null)
            {
                return new ExceptionResult(exception.Message, ExceptionType.UnhandledException);
            }
            else
            {
                return new ExceptionResult(unhandledExceptionMessage, ExceptionType.UnhandledException);
            }
        }

        private static string GetAggregateExceptionMessage(Exception exception)
        {
            AggregateException aggregateException = (AggregateException)exception;
            List<Exception> exceptions = aggregateException.InnerExceptions.ToList();
            // Only direct inner exceptions are read, e.g. inners "a" and "b" give "a\nb", and an
            // aggregate with no inners gives an empty string.
            return string.Join("\n", exceptions.Select(x => x.Message));
        }

        /// <summary>
        /// Carries the message and exception type from HandleException to the response builder.
        /// </summary>
        public class ExceptionResult
        {
            public string Message
            {
                get;
                set;
            }

            public ExceptionType exType
            {
                get;
                set;
            }

            public ExceptionResult(string message, ExceptionType exType)
            {
                Message = message;
                this.exType = exType;
            }
        }
    }
}

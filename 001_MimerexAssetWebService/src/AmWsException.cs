using System;

namespace Mimerex.AssetWebService
{
    /// <summary>
    /// The error a web method returns to its client. The message starts with the type's name, so the
    /// client reads the type from the SOAP fault.
    /// </summary>
    public class AmWsException : Exception
    {
        public enum Type
        {
            Unknown,
            ApiOperation,
            AuthenticationFailed,
            ComputerHidden,
            ComputerNotCreated,
            ComputerNotFound,
            ComputerScrapped,
            ConsoleConnectionIsDisabled,
            GetDataAsyncCanceled,
            InsufficentPermissionToLogIn,
            InvalidAADConfiguration,
            InvalidAADToken,
            InvalidExpiredRefreshToken,
            InvalidSession,
            MoreComputersFound,
            NoPendingDetection,
            SqlExecution
        }

        public Type ExceptionType { get; }

        public AmWsException(Type type) : this(type, null, null) { }

        public AmWsException(Type type, string message) : this(type, message, null) { }

        public AmWsException(Type type, Exception innerException) : this(type, innerException.Message, innerException) { }

        public AmWsException(Type type, string message, Exception innerException)
            : base(string.IsNullOrEmpty(message) ? type.ToString() : $"{type}: {message}", innerException)
        {
            ExceptionType = type;
        }
    }
}

/*
 * CmdLine.Parse throws this exception for unknown, repeated or unbound arguments; each constructor
 * only passes its message, inner exception or serialization data to Exception.
 */
using System;
using System.Runtime.Serialization;

namespace Mimerex
{
    public class CmdLineException : Exception
    {
        public CmdLineException(SerializationInfo info, StreamingContext context) : base(info, context)
        {
        }

        public CmdLineException(string message, Exception innerException) : base(message, innerException)
        {
        }

        public CmdLineException(string message) : base(message)
        {
        }

        public CmdLineException()
        {
        }
    }
}

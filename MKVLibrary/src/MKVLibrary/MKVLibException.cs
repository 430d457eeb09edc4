/*
 * Defines a library exception type that only carries a message, passed unchanged to
 * ApplicationException.
 */
using System;

namespace MKVLibrary
{
    public class MKVLibException : ApplicationException
    {
        public MKVLibException(String message)
            : base(message)
        {
        }
    }
}

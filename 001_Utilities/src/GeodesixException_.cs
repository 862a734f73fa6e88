using System;

namespace Utilities
{
    public static class GeodesixException_
    {
        /// <summary>
        /// An error the user can fix, shown as information rather than as a failure.
        /// </summary>
        public class GeodesixException : Exception
        {
            public GeodesixException(string message) : base(message) { }
        }
    }
}

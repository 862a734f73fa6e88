using System.Globalization;

namespace Utilities
{
    public static class Constants
    {
        /// <summary>
        /// The current culture's list separator, e.g. "," in English and ";" where the comma is
        /// the decimal separator.
        /// </summary>
        public static string LISTSEP
        {
            get { return CultureInfo.CurrentCulture.TextInfo.ListSeparator; }
        }

        public const string vbCRLF = "\r\n";
    }
}

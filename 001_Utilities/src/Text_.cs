using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;

namespace Utilities
{
    public static class IsNumeric_
    {
        public static bool IsNumeric(object value)
        {
            return value != null && double.TryParse(value.ToString(), out _);
        }
    }

    public static class TextSample_
    {
        /// <summary>
        /// The first 40 characters, with "..." when the text is longer.
        /// </summary>
        public static string TextSample(string text)
        {
            if (text == null || text.Length <= 40)
                return text;
            return text.Substring(0, 40) + "...";
        }
    }

    public static class ContainsInvariant_
    {
        public static bool ContainsInvariant(string text, string value)
        {
            return text != null && text.IndexOf(value, StringComparison.InvariantCultureIgnoreCase) >= 0;
        }
    }

    public static class AreEqual_
    {
        public static bool AreEqual(object a, object b)
        {
            return Equals(a, b);
        }
    }

    public static class SplitNumbers_
    {
        /// <summary>
        /// Numbers in the current culture separated by spaces, new lines, semicolons, the list
        /// separator, or commas where the comma is not the decimal separator.
        /// </summary>
        public static double[] SplitNumbers(string text)
        {
            var separators = new List<string> { " ", "\t", "\r", "\n", ";", Constants.LISTSEP };
            if (NumberFormatInfo.CurrentInfo.NumberDecimalSeparator != ",")
                separators.Add(",");
            return text.Split(separators.ToArray(), StringSplitOptions.RemoveEmptyEntries)
                .Select(s => double.Parse(s, NumberStyles.Float, CultureInfo.CurrentCulture))
                .ToArray();
        }
    }
}

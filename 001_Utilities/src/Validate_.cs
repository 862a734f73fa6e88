using System;
using System.Drawing;
using System.Globalization;
using System.Linq;

namespace Utilities
{
    /// <summary>
    /// Checks a worksheet function's argument and throws an ArgumentException that names it.
    /// </summary>
    public static class Validate_
    {
        public static void Validate(string name, object value, double min, double max)
        {
            if (value is bool || !double.TryParse(Convert.ToString(value, CultureInfo.CurrentCulture), out double number))
                throw new ArgumentException($"{name} must be a number: '{value}'");
            if (number < min || number > max)
                throw new ArgumentException($"{name} must be between {min} and {max}: {number}");
        }

        /// <summary>
        /// The value must be one of the allowed ones, texts compared ignoring case.
        /// </summary>
        public static void Validate(string name, object value, params object[] allowed)
        {
            var text = Convert.ToString(value, CultureInfo.InvariantCulture);
            if (!allowed.Any(a => string.Equals(Convert.ToString(a, CultureInfo.InvariantCulture), text, StringComparison.OrdinalIgnoreCase)))
                throw new ArgumentException($"{name} must be one of {string.Join(", ", allowed.Select(a => $"'{a}'"))}: '{value}'");
        }

        /// <summary>
        /// A colour is six hex digits, with or without "#", or a colour name; empty leaves the
        /// map's default.
        /// </summary>
        public static void ValidateColour(string name, object value)
        {
            var text = Convert.ToString(value, CultureInfo.InvariantCulture).Trim().TrimStart('#');
            if (text.Length == 0 || Color.FromName(text).IsKnownColor)
                return;
            if (text.Length != 6 || !int.TryParse(text, NumberStyles.HexNumber, CultureInfo.InvariantCulture, out _))
                throw new ArgumentException($"{name} must be a colour such as FF0000 or red: '{value}'");
        }
    }
}

using System;
using System.Drawing;
using System.Globalization;

namespace Utilities
{
    public static class HeatToColour_
    {
        /// <summary>
        /// Blue at min, through green, to red at max, at full saturation and value; values
        /// outside the range take the nearer end, and an empty range gives blue.
        /// </summary>
        public static Color HeatToColour(double value, double min, double max)
        {
            double fraction = max > min ? Clamp_.Clamp((value - min) / (max - min), 0d, 1d) : 0d;
            return RGBHSV.HSVToColour(new HSV((1 - fraction) * 2 / 3, 1, 1));
        }
    }

    public static class FormatColour_
    {
        /// <summary>
        /// Formats a colour given as six hex digits (with or without "#"): "hex" gives "FF8000",
        /// "html" "#FF8000", "rgb" "255,128,0", "hsv" the HSV text, and "excel" Excel's colour
        /// number, blue * 65536 + green * 256 + red.
        /// </summary>
        public static string FormatColour(string hex, string format)
        {
            var digits = hex.Trim().TrimStart('#');
            if (digits.Length != 6 || !int.TryParse(digits, NumberStyles.HexNumber, CultureInfo.InvariantCulture, out int rgb))
                throw new ArgumentException($"Invalid colour '{hex}'");
            var c = Color.FromArgb(rgb | unchecked((int)0xFF000000));
            switch (format.Trim().ToLowerInvariant())
            {
                case "hex":
                    return string.Format("{0:X2}{1:X2}{2:X2}", c.R, c.G, c.B);
                case "html":
                    return string.Format("#{0:X2}{1:X2}{2:X2}", c.R, c.G, c.B);
                case "rgb":
                    return string.Format("{0},{1},{2}", c.R, c.G, c.B);
                case "hsv":
                    return new HSV(c).ToString();
                case "excel":
                    return (c.B * 65536 + c.G * 256 + c.R).ToString();
                default:
                    throw new ArgumentException($"Invalid colour format '{format}'");
            }
        }
    }
}

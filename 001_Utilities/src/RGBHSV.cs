/*
 * Converts colors between System.Drawing's RGB Color and an HSV struct. ColorToHSV yields hue,
 * saturation and value each as a fraction from 0 to 1, with hue as a fraction of a full turn, and
 * the HSV(Color) constructor copies its result. HSVToColour goes back by choosing one of six
 * 60-degree hue sectors. HSV equality compares each component within a tolerance of 0.000001
 * rather than exactly.
 */
using System.Drawing;
using System;

namespace Utilities
{
    public struct HSV : IEquatable<HSV>
    {
        public double Hue;
        public double Saturation;
        public double Value;

        public HSV(Color color) : this()
        {
            var hsv = RGBHSV.ColorToHSV(color);
            Hue = hsv.Hue;
            Saturation = hsv.Saturation;
            Value = hsv.Value;
        }
        public HSV(double H, double S, double V) : this() { Hue = H; Saturation = S; Value = V; }

        #region Interface implementations

        /// <summary>
        /// Each component must differ by less than 0.000001, so values that went through
        /// floating-point arithmetic can still compare equal.
        /// </summary>
        public bool Equals(HSV other)
        {
            return (Math.Abs(Hue - other.Hue) < .000001)
                && (Math.Abs(Saturation - other.Saturation) < .000001)
                && (Math.Abs(Value - other.Value) < .000001);
        }

        public override bool Equals(object obj)
        {
            return obj is HSV && Equals((HSV)obj);
        }

        public static bool operator ==(HSV a, HSV b)
        {
            return a.Equals(b);
        }

        public static bool operator !=(HSV a, HSV b)
        {
            return !a.Equals(b);
        }

        public override string ToString()
        {
            // Scales the stored fractions for display, so Hue 0.5, Saturation 1, Value 0.25 prints
            // as 180°,100%,25%.
            return string.Format("{0}°,{1}%,{2}%", Hue * 360, Saturation * 100, Value * 100);
        }
        #endregion
    }

    public static class RGBHSV
    {
        /// <summary>
        /// Converts a color from RGB to HSV color model.
        /// </summary>
        /// <param name="color">The color to convert</param>
        /// <returns>Color in HSV format</returns>
        public static HSV ColorToHSV(Color color)
        {
            // Saturation is the gap between the largest and smallest channel relative to the
            // largest, and black (max 0) gets 0 to avoid dividing by zero. For example, R 200, G
            // 100, B 50 gives S = 1 - 50/200 = 0.75 and V = 200/255.
            var max = Math.Max(color.R, Math.Max(color.G, color.B));
            var min = Math.Min(color.R, Math.Min(color.G, color.B));

            return new HSV
            {
                Hue = color.GetHue() / 360,
                Saturation = (max == 0) ? 0 : 1d - (1d * min / max),
                Value = max / 255d
            };
        }

        /// <summary>
        /// Converts HSV values to a color.
        /// </summary>
        /// <param name="hsv">The HSV color values.</param> 
        /// <returns>A color with the desired color value.</returns>
        public static Color HSVToColour(HSV hsv)
        {
            Color out_color;
            double floorval, fraction;

            double hue = hsv.Hue * 360;
            // Splits the hue in degrees into a 60-degree sector index and the position within that
            // sector, so Hue 0.25 is 90°, sector 1, fraction 0.5.
            floorval = Convert.ToInt32(Math.Floor(hue / 60)) % 6;
            fraction = hue / 60 - Math.Floor(hue / 60);

            double brightness = (hsv.Value * 255);

            // v1 is the brightest level and v2 the darkest, while v3 falls and v4 rises across a
            // sector. Convert.ToInt32 rounds a .5 to the nearest even number.
            int v1 = Convert.ToInt32(brightness);
            int v2 = Convert.ToInt32(brightness * (1 - hsv.Saturation));
            int v3 = Convert.ToInt32(brightness * (1 - fraction * hsv.Saturation));
            int v4 = Convert.ToInt32(brightness * (1 - (1 - fraction) * hsv.Saturation));

            // Clamping keeps each channel in the 0 to 255 range that Color.FromArgb accepts, even
            // when the HSV fields lie outside 0 to 1.
            v1 = Clamp_.Clamp(v1, 0, 255);
            v2 = Clamp_.Clamp(v2, 0, 255);
            v3 = Clamp_.Clamp(v3, 0, 255);
            v4 = Clamp_.Clamp(v4, 0, 255);

            // Each sector assigns the levels to R, G and B. For example, sector 1 with V 1, S 1
            // and fraction 0.5 gives v3 = 128, because 127.5 rounds to even, so the color is (128,
            // 255, 0). Alpha is 255 in every branch.
            if (floorval == 0)
            {
                out_color = Color.FromArgb(255, v1, v4, v2);
            }
            else if (floorval == 1)
            {
                out_color = Color.FromArgb(255, v3, v1, v2);
            }
            else if (floorval == 2)
            {
                out_color = Color.FromArgb(255, v2, v1, v4);
            }
            else if (floorval == 3)
            {
                out_color = Color.FromArgb(255, v2, v3, v1);
            }
            else if (floorval == 4)
            {
                out_color = Color.FromArgb(255, v4, v2, v1);
            }
            else
            {
                out_color = Color.FromArgb(255, v1, v2, v3);
            }

            return out_color;
        }
    }
}

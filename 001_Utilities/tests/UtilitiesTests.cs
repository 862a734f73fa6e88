/*
 * xUnit tests for the Utilities helpers: HSV conversion both ways, the registry views, Shell, heat
 * and colour formatting, argument validation, and number splitting under two cultures. Each test
 * removes what it creates, such as the registry key, the temp file and the thread's culture.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.IO;
using System.Threading;
using Microsoft.Win32;
using Xunit;

namespace Utilities.Tests
{
    public class UtilitiesTests
    {
        [Fact]
        public void RGBHSVConvertsBothWays()
        {
            // For 64,255,255 the saturation is 1 - 64/255 = 0.749, the value is 1, and the hue is
            // 0.5 (cyan).
            var hsv = RGBHSV.ColorToHSV(Color.FromArgb(64, 255, 255));
            // Compared through HSVNear because the saturation is a fraction that is not exact.
            Assert.Equal(new HSV(0.5, 0.749, 1), hsv, new HSVNear());
            // The hue prints in degrees (0.5 gives 180°), and saturation and value as whole
            // percents.
            Assert.Equal("180°,75%,100%", new HSV(0.5, 0.75, 1).ToString());
            var back = RGBHSV.HSVToColour(hsv);
            Assert.Equal((64, 255, 255), (back.R, back.G, back.B));
            // Out-of-range values are clamped instead of throwing.
            Assert.Equal(255, RGBHSV.HSVToColour(new HSV(0, 0, 2)).R);
        }

        /// <summary>
        /// Matches within 0.001 per component; GetHashCode returns 0, so every pair reaches Equals.
        /// </summary>
        private class HSVNear : IEqualityComparer<HSV>
        {
            public bool Equals(HSV a, HSV b) => Math.Abs(a.Hue - b.Hue) < 0.001 && Math.Abs(a.Saturation - b.Saturation) < 0.001 && Math.Abs(a.Value - b.Value) < 0.001;
            public int GetHashCode(HSV h) => 0;
        }

        [Fact]
        public void RegistryViewsReadWhatWasWritten()
        {
            // The GUID makes the key name unique, so the test never touches an existing key.
            var name = "Software\\GeodesiXTest" + Guid.NewGuid().ToString("N");
            using (var key = Registry.HKEYCurrentUser().CreateSubKey(name))
                key.SetValue("v", "x");
            using (var key = Registry.HKEYCurrentUser().OpenSubKey(name))
                Assert.Equal("x", key.GetValue("v"));
            Registry.HKEYCurrentUser().DeleteSubKeyTree(name);
            Assert.NotNull(Registry.HKEYLocalMachine());
        }

        [Fact]
        public void ShellStartsAProgramWithItsArguments()
        {
            // GetTempFileName creates the file, so deleting it leaves a path that exists again
            // only if the started program creates it.
            var file = Path.GetTempFileName();
            File.Delete(file);
            // The path is quoted so a folder name with spaces stays one argument.
            Shell_.Shell("touch", "\"" + file + "\"", System.Diagnostics.ProcessWindowStyle.Minimized, true);
            Assert.True(File.Exists(file));
            File.Delete(file);
        }

        [Fact]
        public void HeatToColourRunsFromBlueThroughGreenToRed()
        {
            // Fraction 0 gives hue 2/3, which is pure blue; fraction 1 gives hue 0, which is red.
            // At 99 the fraction clamps to 1, which is also red.
            Assert.Equal(Color.FromArgb(255, 0, 0, 255), HeatToColour_.HeatToColour(0, 0, 10));
            Assert.Equal(Color.FromArgb(255, 255, 0, 0), HeatToColour_.HeatToColour(10, 0, 10));
            Assert.Equal(Color.FromArgb(255, 255, 0, 0), HeatToColour_.HeatToColour(99, 0, 10));
        }

        [Fact]
        public void FormatColourGivesEachFormat()
        {
            Assert.Equal("FF8000", FormatColour_.FormatColour("#ff8000", "hex"));
            Assert.Equal("#FF8000", FormatColour_.FormatColour("FF8000", "HTML"));
            Assert.Equal("180°,100%,100%", FormatColour_.FormatColour("00FFFF", "hsv"));
            // 0 * 65536 + 128 * 256 + 255 = 33023.
            Assert.Equal("33023", FormatColour_.FormatColour("FF8000", "excel"));
            // Four digits fail the length check; "cmyk" is not a known format.
            Assert.Throws<ArgumentException>(() => FormatColour_.FormatColour("FF80", "hex"));
            Assert.Throws<ArgumentException>(() => FormatColour_.FormatColour("FF8000", "cmyk"));
        }

        [Fact]
        public void ValidateRefusesWhatIsOutOfRangeOrNotAllowed()
        {
            // The string "3" parses to a number within 0..100.
            Validate_.Validate("lineweight", "3", 0, 100);
            Assert.Contains("lineweight", Assert.Throws<ArgumentException>(() => Validate_.Validate("lineweight", 101, 0, 100)).Message);
            Assert.Contains("radius", Assert.Throws<ArgumentException>(() => Validate_.Validate("radius", "wide", 1.0, double.MaxValue)).Message);
            Validate_.Validate("mode", "Walking", "walking", "driving");
            // true formats as "True", which matches "TRUE" when case is ignored.
            Validate_.Validate("suppressMarkers", "TRUE", true, false);
            Assert.Contains("mode", Assert.Throws<ArgumentException>(() => Validate_.Validate("mode", "flying", "walking", "driving")).Message);
            Validate_.ValidateColour("fillcolour", "#00ff00");
            Validate_.ValidateColour("fillcolour", "Red");
            // Six characters, but G is not a hex digit and "12345G" is not a colour name.
            Assert.Contains("fillcolour", Assert.Throws<ArgumentException>(() => Validate_.ValidateColour("fillcolour", "12345G")).Message);
        }

        [Fact]
        public void SplitNumbersTakesEachSeparator()
        {
            // SplitNumbers reads the current culture, so the test sets it and restores it in
            // finally.
            var culture = Thread.CurrentThread.CurrentCulture;
            try
            {
                Thread.CurrentThread.CurrentCulture = new System.Globalization.CultureInfo("en-US");
                // In en-US the decimal separator is ".", so the comma also separates numbers.
                Assert.Equal(new[] { 1.5, -2, 3, 4, 5, 6 }, SplitNumbers_.SplitNumbers("1.5,-2; 3\n4 5,6"));
                Thread.CurrentThread.CurrentCulture = new System.Globalization.CultureInfo("de-DE");
                // In de-DE the comma is the decimal separator and ";" separates the numbers, so
                // "1,5" is 1.5.
                Assert.Equal(new[] { 1.5, 2 }, SplitNumbers_.SplitNumbers("1,5;2"));
            }
            finally
            {
                Thread.CurrentThread.CurrentCulture = culture;
            }
        }
    }
}

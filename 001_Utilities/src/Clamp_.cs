using System;

namespace Utilities
{
    public static class Clamp_
    {
        /// <summary>
        /// Keeps a value inside [min, max]: below min gives min, above max gives max.
        /// </summary>
        public static T Clamp<T>(T value, T min, T max) where T : IComparable<T>
        {
            if (value.CompareTo(min) < 0)
                return min;
            if (value.CompareTo(max) > 0)
                return max;
            return value;
        }
    }
}

/*
 * Reports whether Windows itself is 64-bit, whatever this process's bitness.
 */
namespace Utilities
{
    public static class Is64BitOS_
    {
        public static bool Is64BitOperatingSystem()
        {
            return System.Environment.Is64BitOperatingSystem;
        }
    }
}

using Microsoft.Win32;

namespace Utilities
{
    /// <summary>
    /// Opens the local-machine and current-user hives through an explicit view, so the process
    /// bitness does not decide which view is read.
    /// </summary>
    public static class Registry
    {
        /// <summary>
        /// Function returns appropriate registry key based on OS
        /// </summary>
        public static RegistryKey HKEYLocalMachine()
        {
            // A 32-bit process on a 64-bit system gets the 64-bit view here instead of the
            // redirected one; otherwise the 32-bit view is used.
            if (Is64BitOS_.Is64BitOperatingSystem())
                return RegistryKey.OpenBaseKey(RegistryHive.LocalMachine, RegistryView.Registry64);
            else
                return RegistryKey.OpenBaseKey(RegistryHive.LocalMachine, RegistryView.Registry32);
        }

        /// <summary>
        /// Function returns appropriate registry key based on OS
        /// </summary>
        public static RegistryKey HKEYCurrentUser()
        {
            if (Is64BitOS_.Is64BitOperatingSystem())
                return RegistryKey.OpenBaseKey(RegistryHive.CurrentUser, RegistryView.Registry64);
            else
                return RegistryKey.OpenBaseKey(RegistryHive.CurrentUser, RegistryView.Registry32);
        }
    }
}

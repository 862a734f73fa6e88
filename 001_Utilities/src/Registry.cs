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
        public static Microsoft.Win32.RegistryKey HKEYLocalMachine()
        {
            // A 32-bit process on a 64-bit system gets the 64-bit view here instead of the
            // redirected one; otherwise the 32-bit view is used.
            if (Is64BitOS_.Is64BitOperatingSystem())
                return Microsoft.Win32.RegistryKey.OpenBaseKey(Microsoft.Win32.RegistryHive.LocalMachine, Microsoft.Win32.RegistryView.Registry64);
            else
                return Microsoft.Win32.RegistryKey.OpenBaseKey(Microsoft.Win32.RegistryHive.LocalMachine, Microsoft.Win32.RegistryView.Registry32);
        }

        /// <summary>
        /// Function returns appropriate registry key based on OS
        /// </summary>
        public static Microsoft.Win32.RegistryKey HKEYCurrentUser()
        {
            if (Is64BitOS_.Is64BitOperatingSystem())
                return Microsoft.Win32.RegistryKey.OpenBaseKey(Microsoft.Win32.RegistryHive.CurrentUser, Microsoft.Win32.RegistryView.Registry64);
            else
                return Microsoft.Win32.RegistryKey.OpenBaseKey(Microsoft.Win32.RegistryHive.CurrentUser, Microsoft.Win32.RegistryView.Registry32);
        }
    }
}

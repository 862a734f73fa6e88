using System.Diagnostics;

namespace Utilities
{
    public static class Shell_
    {
        public static int Shell(string command, string arguments = "", ProcessWindowStyle windowstyle = ProcessWindowStyle.Minimized, bool Wait = false, bool UseShellExecute = false, int Timeout = -1)
        {
            // Starts the process without capturing its output; the Process object is disposed
            // before the call returns.
            var proc = Process.Start(new ProcessStartInfo(command)
            {
                Arguments = arguments,
                UseShellExecute = UseShellExecute,
                RedirectStandardError = false,
                WindowStyle = windowstyle,
                CreateNoWindow = false
            });

            // With shell execution, a document opened by a program that is already running starts
            // no process, and there is nothing to wait for.
            if (Wait && proc != null)
            {
                // A timeout of -1 waits indefinitely; otherwise it waits up to Timeout
                // milliseconds and returns even if the program is still running.
                if (Timeout == -1)
                    proc.WaitForExit();
                else
                    proc.WaitForExit(Timeout);
            }
            proc?.Dispose();
            // Always returns 0, whether or not the program finished or failed.
            return 0;
        }
    }
}

using System;
using System.Windows.Forms;

namespace Utilities
{
    public static class ErrorHandling_
    {
        /// <summary>
        /// Logs the error and tells the user where it happened.
        /// </summary>
        public static void HandleError(string where, Exception ex)
        {
            CustomLog.Logger.Error("{0} failed {1}", where, ex);
            Msgs_.ShowBox(where + Constants.vbCRLF + ex.Message, "Unexpected error", MessageBoxButtons.OK, MessageBoxIcon.Error);
        }
    }
}

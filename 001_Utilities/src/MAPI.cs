/*
 * Declares the Simple MAPI records for a message and a recipient in the sequential ANSI layout
 * MAPISendMail expects, and a MAPI class that hands them to it. Recipients collect in a list
 * through AddRecipientTo. SendMailPopup then copies them into one unmanaged block, points the
 * message at it, and calls the native function with the logon and dialog flags. It frees the block
 * whether or not the call succeeds.
 */
using System;
using System.Collections.Generic;
using System.Runtime.InteropServices;

namespace Utilities
{
    /// <summary>
    /// Simple MAPI's message record (MapiMessage in MAPI.H).
    /// </summary>
    [StructLayout(LayoutKind.Sequential, CharSet = CharSet.Ansi)]
    public class MapiMessage
    {
        /// <summary>
        /// Sequential layout maps fields by position, so their order and types must match the
        /// native record.
        /// </summary>
        public int reserved;
        public string subject;
        public string noteText;
        public string messageType;
        public string dateReceived;
        public string conversationID;
        public int flags;
        public IntPtr originator;
        public int recipCount;
        public IntPtr recips;
        public int fileCount;
        public IntPtr files;
    }

    /// <summary>
    /// Records are copied into unmanaged memory one after another, so the marshalled size of this
    /// class sets the stride between them.
    /// </summary>
    [StructLayout(LayoutKind.Sequential, CharSet = CharSet.Ansi)]
    public class MapiRecipDesc
    {
        public int reserved;
        public int recipClass;
        public string name;
        public string address;
        public int eIDSize;
        public IntPtr entryID;
    }

    /// <summary>
    /// Sends a message through the default mail client's Simple MAPI.
    /// </summary>
    public class MAPI
    {
        private const int MAPI_TO = 1;
        /// <summary>
        /// Flag values from MAPI.H: MAPI_LOGON_UI allows a logon prompt, and MAPI_DIALOG shows the
        /// compose window.
        /// </summary>
        private const int MAPI_LOGON_UI = 0x1;
        private const int MAPI_DIALOG = 0x8;

        [DllImport("MAPI32.DLL")]
        private static extern int MAPISendMail(IntPtr sess, IntPtr hwnd, MapiMessage message, int flg, int rsv);

        /// <summary>
        /// Kept for the life of the instance and never cleared, so a second SendMailPopup goes to
        /// the same recipients.
        /// </summary>
        private readonly List<MapiRecipDesc> recipients = new List<MapiRecipDesc>();

        public void AddRecipientTo(string address)
        {
            // The display name is the bare address; the address itself carries the "SMTP:" address
            // type.
            recipients.Add(new MapiRecipDesc { recipClass = MAPI_TO, name = address, address = "SMTP:" + address });
        }

        /// <summary>
        /// Opens the mail client's window with the message; throws when the client fails.
        /// </summary>
        public int SendMailPopup(string subject, string body)
        {
            var message = new MapiMessage { subject = subject, noteText = body, recipCount = recipients.Count };
            int size = Marshal.SizeOf(typeof(MapiRecipDesc));
            // Room for at least one record, so the block is never zero-sized; with no recipients
            // recipCount is 0. With 3 recipients of size S, record i starts at recips + i * S.
            message.recips = Marshal.AllocHGlobal(size * Math.Max(1, recipients.Count));
            try
            {
                for (int i = 0; i < recipients.Count; i++)
                    Marshal.StructureToPtr(recipients[i], message.recips + i * size, false);
                // No session handle and no parent window are passed.
                int error = MAPISendMail(IntPtr.Zero, IntPtr.Zero, message, MAPI_LOGON_UI | MAPI_DIALOG, 0);
                // 0 is success and 1 is MAPI_USER_ABORT, meaning the user closed the window; both
                // are returned, and anything higher throws.
                if (error > 1)
                    throw new InvalidOperationException($"MAPISendMail failed with error {error}");
                return error;
            }
            finally
            {
                // DestroyStructure frees the strings that StructureToPtr allocated for each
                // record, before the block holding the records is freed.
                for (int i = 0; i < recipients.Count; i++)
                    Marshal.DestroyStructure(message.recips + i * size, typeof(MapiRecipDesc));
                Marshal.FreeHGlobal(message.recips);
            }
        }
    }
}

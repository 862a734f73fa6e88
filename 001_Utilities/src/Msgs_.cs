/*
 * Wraps MessageBox.Show in one method that returns the button the user pressed.
 */
using System.Windows.Forms;

namespace Utilities
{
    public static class Msgs_
    {
        public static DialogResult ShowBox(string text, string caption, MessageBoxButtons buttons, MessageBoxIcon icon)
        {
            return MessageBox.Show(text, caption, buttons, icon);
        }
    }
}

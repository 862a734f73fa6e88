using System.ComponentModel;
using System.Windows.Forms;

namespace Utilities
{
    public static class IsDesignerHosted_
    {
        /// <summary>
        /// Whether the control, or any control it sits in, is open in a designer.
        /// </summary>
        public static bool IsDesignerHosted(Control control)
        {
            if (LicenseManager.UsageMode == LicenseUsageMode.Designtime)
                return true;
            for (var c = control; c != null; c = c.Parent)
            {
                if (c.Site != null && c.Site.DesignMode)
                    return true;
            }
            return false;
        }
    }
}

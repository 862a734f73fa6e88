// Stands in for Add-in Express's AddinExpress.MSO namespace: the add-in module, the Excel
// add-in module and the ribbon button. The host (stubs/Excel) creates the modules and raises
// their events; these types only carry the state.
using System;
using System.ComponentModel;
using System.Linq;
using System.Runtime.InteropServices;
using Microsoft.Win32;

namespace AddinExpress.MSO
{
    public class ADXAddinModule : Component
    {
        /// <summary>
        /// The add-in module the host loaded; an Excel add-in module leaves it alone.
        /// </summary>
        public static ADXAddinModule CurrentInstance { get; set; }

        /// <summary>
        /// The host's Application object, reached late-bound.
        /// </summary>
        public object HostApplication { get; set; }

        public event EventHandler AddinStartupComplete;

        public void RaiseAddinStartupComplete()
        {
            AddinStartupComplete?.Invoke(this, EventArgs.Empty);
        }
    }

    /// <summary>
    /// A module whose public instance methods are worksheet functions.
    /// </summary>
    public class ADXExcelAddinModule : ADXAddinModule
    {
        const string OptionsKey = @"Software\Microsoft\Office\16.0\Excel\Options";

        /// <summary>
        /// Tells Excel to load the add-in: an "OPEN", "OPEN1", "OPEN2"... value (the first free
        /// name) holding /A "ProgId", unless a value already names the ProgId.
        /// </summary>
        public static void ADXExcelAddinRegister(Type t)
        {
            using (var options = Registry.CurrentUser.CreateSubKey(OptionsKey))
            {
                var names = options.GetValueNames();
                if (names.Any(n => Names(options, n, t)))
                    return;
                var name = "OPEN";
                for (int i = 1; names.Contains(name, StringComparer.OrdinalIgnoreCase); i++)
                    name = "OPEN" + i;
                options.SetValue(name, $"/A \"{ProgId(t)}\"");
            }
        }

        /// <summary>
        /// Removes the OPEN values that name the ProgId of t.
        /// </summary>
        public static void ADXExcelAddinUnregister(Type t)
        {
            using (var options = Registry.CurrentUser.OpenSubKey(OptionsKey, true))
            {
                if (options == null)
                    return;
                foreach (var name in options.GetValueNames().Where(n => Names(options, n, t)))
                    options.DeleteValue(name);
            }
        }

        static bool Names(RegistryKey options, string name, Type t)
        {
            return name.StartsWith("OPEN", StringComparison.OrdinalIgnoreCase) &&
                Convert.ToString(options.GetValue(name)).Contains(ProgId(t));
        }

        static string ProgId(Type t)
        {
            var attribute = (ProgIdAttribute)Attribute.GetCustomAttribute(t, typeof(ProgIdAttribute));
            return attribute != null ? attribute.Value : t.FullName;
        }
    }

    public class ADXRibbonButton : Component
    {
        public string Caption { get; set; }

        public event EventHandler OnClick;

        public void PerformClick()
        {
            OnClick?.Invoke(this, EventArgs.Empty);
        }
    }
}

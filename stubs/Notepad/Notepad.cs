// Stands in for Windows' Notepad as the TroubleShooter starts it (notepad.exe "file"): a window
// that shows the file's text. The script notepad.exe beside it runs this under Mono.
using System;
using System.Drawing;
using System.IO;
using System.Windows.Forms;

namespace Notepad
{
    static class Program
    {
        [STAThread]
        static void Main(string[] args)
        {
            var path = args.Length > 0 ? args[0] : "";
            var text = new TextBox
            {
                Multiline = true, ReadOnly = true, WordWrap = false, ScrollBars = ScrollBars.Both, Dock = DockStyle.Fill,
                Font = new Font(FontFamily.GenericMonospace, 9),
                Text = path == "" ? "" : File.ReadAllText(path).Replace("\r\n", "\n").Replace("\n", "\r\n")
            };
            var form = new Form { Text = (path == "" ? "Untitled" : Path.GetFileName(path)) + " - Notepad", Size = new Size(800, 600) };
            form.Controls.Add(text);
            form.Shown += (s, e) => text.Select(0, 0);
            Application.Run(form);
        }
    }
}

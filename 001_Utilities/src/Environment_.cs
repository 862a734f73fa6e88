using System;
using System.IO;
using System.Security.Principal;

namespace Utilities
{
    public static class Administrator_
    {
        public static bool Administrator()
        {
            return new WindowsPrincipal(WindowsIdentity.GetCurrent()).IsInRole(WindowsBuiltInRole.Administrator);
        }
    }

    public static class GetMyDocuments_
    {
        public static string GetMyDocuments()
        {
            return Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments);
        }
    }

    public static class GetExcelPath_
    {
        /// <summary>
        /// The first EXCEL.EXE under Microsoft Office in the Program Files folders, "" when there is none.
        /// </summary>
        public static string GetExcelPath()
        {
            foreach (var folder in new[] { Environment.SpecialFolder.ProgramFiles, Environment.SpecialFolder.ProgramFilesX86 })
            {
                var office = Path.Combine(Environment.GetFolderPath(folder), "Microsoft Office");
                if (Path.IsPathRooted(office) && Directory.Exists(office))
                {
                    foreach (var file in Directory.GetFiles(office, "EXCEL.EXE", SearchOption.AllDirectories))
                        return file;
                }
            }
            return "";
        }
    }

    public static class GetExecutingPath_
    {
        /// <summary>
        /// The folder the program's assemblies are in, without a trailing separator.
        /// </summary>
        public static string GetExecutingPath()
        {
            return Path.GetDirectoryName(typeof(GetExecutingPath_).Assembly.Location);
        }
    }

    public static class ApplicationPath_
    {
        /// <summary>
        /// The same folder with a trailing separator, so file names join straight onto it.
        /// </summary>
        public static string ApplicationPath()
        {
            return GetExecutingPath_.GetExecutingPath() + Path.DirectorySeparatorChar;
        }
    }
}

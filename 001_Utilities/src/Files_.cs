/*
 * Thin wrappers over System.IO for reading and writing whole text files, plus GetHTTP. GetHTTP
 * reads a path that exists on disk directly and otherwise treats the text as a URL fetched through
 * WebRequest.
 */
using System;
using System.IO;
using System.Net;

namespace Utilities
{
    public static class ReadFile_
    {
        public static string ReadFile(string path)
        {
            return File.ReadAllText(path);
        }
    }

    public static class WriteFile_
    {
        public static void WriteFile(string path, string text)
        {
            File.WriteAllText(path, text);
        }
    }

    public static class GetHTTP_
    {
        /// <summary>
        /// Reads a local file, or fetches a URL within timeoutMs. On failure the content is ""
        /// and the error is logged.
        /// </summary>
        public static bool GetHTTP(string url, ref string content, int timeoutMs)
        {
            // Set first, so any failure leaves "": content is only assigned after ReadToEnd has
            // returned the whole body.
            content = "";
            try
            {
                // An existing file takes priority, so a local path never goes to the network and
                // timeoutMs is not used.
                if (File.Exists(url))
                {
                    content = File.ReadAllText(url);
                    return true;
                }
                var request = WebRequest.Create(url);
                request.Timeout = timeoutMs;
                using (var response = request.GetResponse())
                using (var reader = new StreamReader(response.GetResponseStream()))
                    content = reader.ReadToEnd();
                return true;
            }
            catch (Exception ex)
            {
                // Only the exception's message is logged, not its stack trace.
                CustomLog.Logger.Error("GetHTTP({0}) failed {1}", url, ex.Message);
                return false;
            }
        }
    }
}

using System;
using System.IO;
using NLog;
using NLog.Config;
using NLog.Targets;

namespace Utilities
{
    public static class CustomLog
    {
        /// <summary>
        /// Usable before StartLogger: until then it writes nowhere.
        /// </summary>
        public static Logger Logger { get; } = LogManager.GetLogger("GeodesiX");

        /// <summary>
        /// Logs to &lt;My Documents&gt;\GeodesiX\GeodesiX.log from the level named by text ("Trace",
        /// "Debug", "Warn", ...); any other text, such as "True", logs from Debug.
        /// </summary>
        public static void StartLogger(string text)
        {
            LogLevel level;
            try
            {
                level = LogLevel.FromString(text);
            }
            catch (ArgumentException)
            {
                level = LogLevel.Debug;
            }
            var file = new FileTarget("file")
            {
                FileName = Path.Combine(GetMyDocuments_.GetMyDocuments(), "GeodesiX", "GeodesiX.log"),
                Layout = "${longdate} ${level:uppercase=true} ${message}"
            };
            var config = new LoggingConfiguration();
            config.AddRule(level, LogLevel.Fatal, file);
            LogManager.Configuration = config;
            Logger.Info("Logging from {0}", level);
        }
    }
}

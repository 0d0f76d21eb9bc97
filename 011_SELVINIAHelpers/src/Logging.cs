using System;
using System.IO;
using System.Linq;
using log4net;
using log4net.Appender;
using log4net.Core;
using log4net.Layout;
using log4net.Repository.Hierarchy;

namespace SELVINIA.Helpers
{
    /// <summary>
    /// Switches the log4net file log on and off. Callers guard every log call with
    /// IsLoggingEnabled (info) or IsErrorLoggingEnabled (errors), so nothing is formatted while
    /// the file log is off. The header fields are set by the program before logging starts and
    /// are written each time the file log is switched on.
    /// </summary>
    public static class Logging
    {
        public static string version;
        public static string build;
        public static string location;
        public static string database;

        private const string AppenderName = "SELVINIAFileLog";

        private static Hierarchy Repository => (Hierarchy)LogManager.GetRepository();

        private static RollingFileAppender FileAppender =>
            Repository.Root.Appenders.OfType<RollingFileAppender>().FirstOrDefault(a => a.Name == AppenderName);

        public static bool IsLoggingEnabled()
        {
            return FileAppender != null && Repository.Root.IsEnabledFor(Level.Info);
        }

        public static bool IsErrorLoggingEnabled()
        {
            return FileAppender != null && Repository.Root.IsEnabledFor(Level.Error);
        }

        /// <summary>
        /// The default folder, used when no location is given.
        /// </summary>
        public static string DefaultLocation =>
            Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "King", "Factuur2King20", "Logging");

        /// <summary>
        /// Starts the daily file log in the given folder ("" gives the default folder). A log
        /// that is already on is first stopped, so the new folder takes effect.
        /// </summary>
        public static void EnableFileLogging(string location = "")
        {
            DisableFileLogging(location);
            var folder = string.IsNullOrWhiteSpace(location) ? DefaultLocation : location;
            Directory.CreateDirectory(folder);

            var layout = new PatternLayout("%date [%thread] %-5level %logger - %message%newline%exception");
            layout.ActivateOptions();
            var appender = new RollingFileAppender
            {
                Name = AppenderName,
                File = Path.Combine(folder, "Factuur2King.log"),
                AppendToFile = true,
                RollingStyle = RollingFileAppender.RollingMode.Date,
                DatePattern = "yyyyMMdd",
                LockingModel = new FileAppender.MinimalLock(),
                Layout = layout
            };
            appender.ActivateOptions();

            Repository.Root.AddAppender(appender);
            Repository.Root.Level = Level.All;
            Repository.Configured = true;
            Repository.RaiseConfigurationChanged(EventArgs.Empty);

            ILog logger = LogManager.GetLogger("Logging");
            logger.Info("Versie: " + version);
            logger.Info("Build: " + build);
            logger.Info("Locatie: " + Logging.location);
            logger.Info("Database: " + database);
        }

        /// <summary>
        /// Stops the file log. The location names the folder the log was started in; there is one
        /// file log, so it is stopped whatever folder is given.
        /// </summary>
        public static void DisableFileLogging(string location = "")
        {
            var appender = FileAppender;
            if (appender == null)
                return;
            Repository.Root.RemoveAppender(appender);
            appender.Close();
            Repository.RaiseConfigurationChanged(EventArgs.Empty);
        }
    }
}

/*
 * Formats each log entry as one line with a millisecond timestamp, a level tag, the logging
 * system's name and the text. The line then goes to the console, to an optional callback and to a
 * per-day file below the temp folder, as the constructor flags choose. All public log methods and
 * the LevelLogger helpers pass through Write. File appends from all instances in the process take
 * turns on one static lock.
 */
using System;
using System.IO;

namespace SiMon_Logging
{
    public enum SimonLogLevel
    {
        Debug,
        Information,
        Warning,
        Error
    }

    /// <summary>
    /// The suite's main logger: writes each line to the console and/or to a daily file named after the logging system,
    /// as its flags say.
    /// </summary>
    public class clsMainLogger
    {
        /// <summary>
        /// Only stored in Platform and written into the start message.
        /// </summary>
        public enum LoggerPlatform
        {
            net,
            WPF,
            Windows,
            CSWin,
            Serversystem
        }

        /// <summary>
        /// Binds a fixed level tag, INF or ERR as set by the owner, to a format-string API.
        /// </summary>
        public class LevelLogger
        {
            private readonly clsMainLogger _Owner;
            private readonly string _Level;

            internal LevelLogger(clsMainLogger owner, string level)
            {
                _Owner = owner;
                _Level = level;
            }

            public void Information(string format, params object[] args)
            {
                // Without arguments the text is written as it is, so braces in a plain message
                // never reach string.Format; with arguments, e.g. ("Port {0}", 80), the line reads
                // "Port 80".
                _Owner.Write(_Level, args == null || args.Length == 0 ? format : string.Format(format, args));
            }
        }

        /// <summary>
        /// Static, so every logger instance in the process shares it and appends to a file one at a
        /// time.
        /// </summary>
        private static readonly object _FileLock = new object();
        private readonly bool _LogConsole;
        private readonly bool _LogFile;
        private readonly Action<string> _AdditionalOutput;

        public string LoggingSystem { get; }
        public LoggerPlatform Platform { get; }
        public string LogDirectory { get; }
        public LevelLogger MyInfoLogger { get; }
        public LevelLogger MyErrorLogger { get; }

        public clsMainLogger(bool logConsole, bool logFile, string loggingSystem, LoggerPlatform platform, bool writeStartMessage, Action<string> additionalOutput)
        {
            _LogConsole = logConsole;
            _LogFile = logFile;
            _AdditionalOutput = additionalOutput;
            LoggingSystem = loggingSystem;
            Platform = platform;
            // Logs go to a SiMon_Logs folder below the user's temp path.
            LogDirectory = Path.Combine(Path.GetTempPath(), "SiMon_Logs");
            MyInfoLogger = new LevelLogger(this, "INF");
            MyErrorLogger = new LevelLogger(this, "ERR");
            // The start line passes through the same Write, so it also reaches additionalOutput.
            if (writeStartMessage) LogInfo($"{loggingSystem} started ({platform})");
        }

        public void LogInfo(string info) => Write("INF", info);

        public void LogError(string info) => Write("ERR", info);

        /// <summary>
        /// A null exception logs an empty text after the prefix.
        /// </summary>
        public void LogError(Exception ex) => Write("ERR", ex?.ToString());

        public void LogEventLog(string input) => Write("EVT", input);

        private void Write(string level, string text)
        {
            string line = $"{DateTime.Now:yyyy-MM-dd HH:mm:ss.fff} [{level}] {LoggingSystem}: {text}";
            if (_LogConsole) Console.WriteLine(line);
            // The callback receives every line, whether or not console or file logging is on.
            _AdditionalOutput?.Invoke(line);
            if (!_LogFile) return;
            // An IOException from the file write is swallowed, so a file held open elsewhere only
            // costs the file copy of that line; the console and callback have already received it.
            try
            {
                lock (_FileLock)
                {
                    // Does nothing when the folder exists and recreates it if it was deleted in
                    // the meantime.
                    Directory.CreateDirectory(LogDirectory);
                    // The file name takes the current date, so the first write after midnight
                    // starts a new file.
                    File.AppendAllText(Path.Combine(LogDirectory, $"{LoggingSystem}_{DateTime.Now:yyyyMMdd}.log"), line + Environment.NewLine);
                }
            }
            catch (IOException)
            {
            }
        }
    }
}

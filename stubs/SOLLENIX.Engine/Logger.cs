// Stand-in for the native engine's logging and its standard output and error streams: a global
// log file with a global level, per-algorithm log files, and the two standard streams that the
// front end may redirect ("hijack") to writers of its own.
using System;
using System.Collections.Generic;
using System.IO;

namespace SOLLENIX.Engine
{
    /// <summary>Logging levels, lowest (most output) first. Default defers to the level above it
    /// (an algorithm's default is the global level; the global default is Normal).</summary>
    public static class LogLevel
    {
        public const byte Debug = 0;
        public const byte Verbose = 1;
        public const byte Normal = 2;
        public const byte Quiet = 3;
        public const byte Fatal = 4;
        public const byte Silent = 5;
        public const byte Default = 255;

        public static string Name(byte level)
        {
            switch (level)
            {
                case Debug: return "Debug";
                case Verbose: return "Verbose";
                case Normal: return "Normal";
                case Quiet: return "Quiet";
                case Fatal: return "Fatal";
                case Silent: return "Silent";
                default: return "Default";
            }
        }
    }

    /// <summary>What the engine does on a fatal error.</summary>
    public enum FatalBehavior { Abort, Throw }

    /// <summary>Raised for a fatal engine error when the fatal behavior is Throw.</summary>
    public class FatalErrorException : Exception
    {
        public FatalErrorException(string message) : base(message) { }
    }

    public static class Logger
    {
        private static readonly object SYNC = new object();
        private static readonly Dictionary<string, TextWriter> FILES = new Dictionary<string, TextWriter>(StringComparer.OrdinalIgnoreCase);
        private static TextWriter _out = Console.Out;
        private static TextWriter _err = Console.Error;
        private static string _globalFile = string.Empty;
        private static byte _globalLevel = LogLevel.Normal;

        /// <summary>The engine's standard output.</summary>
        public static TextWriter Out
        {
            get { lock (SYNC) return _out; }
            set { lock (SYNC) _out = value ?? Console.Out; }
        }

        /// <summary>The engine's standard error.</summary>
        public static TextWriter Err
        {
            get { lock (SYNC) return _err; }
            set { lock (SYNC) _err = value ?? Console.Error; }
        }

        public static FatalBehavior OnFatal { get; set; } = FatalBehavior.Throw;

        public static string GlobalLogFilename
        {
            get { lock (SYNC) return _globalFile; }
        }

        public static byte GlobalLevel
        {
            get { lock (SYNC) return _globalLevel; }
            set { lock (SYNC) _globalLevel = value == LogLevel.Default ? LogLevel.Normal : value; }
        }

        /// <summary>Sets the global log file (appending to it) and level.</summary>
        public static void InitializeGlobal(string filename, byte level)
        {
            lock (SYNC) _globalFile = filename ?? string.Empty;
            GlobalLevel = level;
        }

        /// <summary>Writes an entry to the given log file (the global one when empty) if its level
        /// reaches the threshold (the global level when Default). Entries of Fatal level also go to
        /// the standard error stream, and entries go to standard output when there is no file.</summary>
        public static void Write(string filename, byte threshold, byte level, string text)
        {
            lock (SYNC)
            {
                byte limit = threshold == LogLevel.Default ? _globalLevel : threshold;
                if (level < limit || limit == LogLevel.Silent) return;
                string line = DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss") + " " + LogLevel.Name(level) + ": " + text;
                string file = string.IsNullOrEmpty(filename) ? _globalFile : filename;
                TextWriter w = GetFile(file);
                if (w != null) w.WriteLine(line);
                if (level >= LogLevel.Fatal) _err.WriteLine(line);
                else if (w == null) _out.WriteLine(line);
            }
        }

        public static void Log(byte level, string text)
        {
            Write(null, LogLevel.Default, level, text);
        }

        public static void Error(string text)
        {
            Write(null, LogLevel.Default, LogLevel.Fatal, text);
        }

        /// <summary>Logs a fatal error, then throws or ends the process as the fatal behavior says.</summary>
        public static Exception Fatal(string filename, string text)
        {
            Write(filename, LogLevel.Default, LogLevel.Fatal, text);
            if (OnFatal == FatalBehavior.Abort)
            {
                Flush();
                Environment.Exit(1);
            }
            return new FatalErrorException(text);
        }

        /// <summary>Flushes the log files and the standard streams.</summary>
        public static void Flush()
        {
            lock (SYNC)
            {
                foreach (TextWriter w in FILES.Values) w.Flush();
                _out.Flush();
                _err.Flush();
            }
        }

        private static TextWriter GetFile(string file)
        {
            if (string.IsNullOrEmpty(file)) return null;
            TextWriter w;
            if (!FILES.TryGetValue(file, out w))
            {
                try
                {
                    w = new StreamWriter(file, true);
                }
                catch (Exception e)
                {
                    _err.WriteLine("Unable to open log file \"" + file + "\": " + e.Message);
                    w = null;
                }
                FILES[file] = w;
            }
            return w;
        }
    }
}

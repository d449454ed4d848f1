using SOLLENIX.FrontEnd.Managed;

namespace SOLLENIX.FrontEnd.VisualBasic
{
    /// <summary>Sets up the engine for programs written in Visual Basic.</summary>
    public static class VBJEGADriver
    {
        /// <summary>
        /// Prepares the engine once at start: the global log file and its level, the random seed
        /// (0 takes one from the clock) and what a fatal error does. With flushAtExit, the global
        /// log streams are flushed when the process ends.
        /// </summary>
        public static void InitializeSOLLENIX(string globalLogFilename, byte defaultGlobalLoggingLevel, uint rSeed,
                                              MAlgorithmConfig.FatalBehavior onFatal, bool flushAtExit)
        {
            MDriver.InitializeEngine(globalLogFilename, defaultGlobalLoggingLevel, rSeed, onFatal);
            if (flushAtExit) System.AppDomain.CurrentDomain.ProcessExit += (s, e) => MDriver.FlushGlobalLogStreams();
        }
    }
}

using System;
using System.IO;
using SOLLENIX.Engine;

namespace SOLLENIX.FrontEnd.Managed
{
    /// <summary>
    /// Sends one of the engine's standard streams to a managed writer for as long as the hijacker
    /// lives; Dispose gives the stream back to where it went before.
    /// </summary>
    public abstract class MStreamHijacker : IDisposable
    {
        private readonly TextWriter _previous;
        private readonly TextWriter _target;
        private bool _released;

        protected MStreamHijacker(TextWriter writer)
        {
            if (writer == null) throw new ArgumentNullException(nameof(writer));
            _target = TextWriter.Synchronized(writer);
            _previous = Stream;
            Stream = _target;
        }

        /// <summary>The engine stream this hijacker takes over.</summary>
        protected abstract TextWriter Stream { get; set; }

        /// <summary>Writes out what the writer holds so far.</summary>
        public void Flush()
        {
            _target.Flush();
        }

        public void Dispose()
        {
            if (_released) return;
            _released = true;
            _target.Flush();
            if (ReferenceEquals(Stream, _target)) Stream = _previous;
            GC.SuppressFinalize(this);
        }
    }

    /// <summary>Sends the engine's standard output to a managed writer.</summary>
    public class MCoutHijacker : MStreamHijacker
    {
        public MCoutHijacker(TextWriter writer) : base(writer) { }

        protected override TextWriter Stream
        {
            get { return Logger.Out; }
            set { Logger.Out = value; }
        }
    }

    /// <summary>Sends the engine's standard error to a managed writer.</summary>
    public class MCerrHijacker : MStreamHijacker
    {
        public MCerrHijacker(TextWriter writer) : base(writer) { }

        protected override TextWriter Stream
        {
            get { return Logger.Err; }
            set { Logger.Err = value; }
        }
    }
}

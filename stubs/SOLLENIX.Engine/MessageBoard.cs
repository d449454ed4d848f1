// Stand-in for the native engine's message board: parts of the engine post short text
// messages (sender type, sender id, tag, text) and subscribers that pass a predicate on the
// message identifier receive the message through their callback, on the posting thread.
using System;
using System.Collections.Generic;
using System.Runtime.InteropServices;

namespace SOLLENIX.Utilities
{
    public static unsafe class MessageBoard
    {
        /// <summary>Who sent a message and what it is about; strings are native UTF-16.</summary>
        public struct MessageIdentifier
        {
            public char* SenderType;
            public ulong Sender;
            public char* Tag;
        }

        /// <summary>A posted message: its identifier and its text.</summary>
        public struct Message
        {
            public MessageIdentifier Identifier;
            public char* Text;
        }

        public delegate bool Predicate(MessageIdentifier* id);
        public delegate void Callback(Message* msg);

        private sealed class Subscriber
        {
            public Predicate Test;
            public Callback Receive;
        }

        private static readonly object SYNC = new object();
        private static readonly List<Subscriber> SUBSCRIBERS = new List<Subscriber>();

        /// <summary>Adds a subscriber and returns the token that removes it again.</summary>
        public static object Subscribe(Predicate test, Callback receive)
        {
            if (test == null) throw new ArgumentNullException(nameof(test));
            if (receive == null) throw new ArgumentNullException(nameof(receive));
            Subscriber s = new Subscriber { Test = test, Receive = receive };
            lock (SYNC) SUBSCRIBERS.Add(s);
            return s;
        }

        /// <summary>Removes a subscriber; returns false if it was not subscribed.</summary>
        public static bool Unsubscribe(object token)
        {
            lock (SYNC) return SUBSCRIBERS.Remove(token as Subscriber);
        }

        /// <summary>Removes every subscriber.</summary>
        public static void Clear()
        {
            lock (SYNC) SUBSCRIBERS.Clear();
        }

        public static bool HasSubscribers
        {
            get { lock (SYNC) return SUBSCRIBERS.Count > 0; }
        }

        /// <summary>Sends a message to every subscriber whose predicate accepts it. A subscriber
        /// that throws is reported on the engine's error stream and the others still receive it.</summary>
        public static void Post(string senderType, ulong sender, string tag, string text)
        {
            Subscriber[] subs;
            lock (SYNC) subs = SUBSCRIBERS.ToArray();
            if (subs.Length == 0) return;

            IntPtr st = Marshal.StringToHGlobalUni(senderType ?? string.Empty);
            IntPtr tg = Marshal.StringToHGlobalUni(tag ?? string.Empty);
            IntPtr tx = Marshal.StringToHGlobalUni(text ?? string.Empty);
            try
            {
                Message msg;
                msg.Identifier.SenderType = (char*)st;
                msg.Identifier.Sender = sender;
                msg.Identifier.Tag = (char*)tg;
                msg.Text = (char*)tx;
                foreach (Subscriber s in subs)
                {
                    try
                    {
                        if (s.Test(&msg.Identifier)) s.Receive(&msg);
                    }
                    catch (Exception e)
                    {
                        Exception cause = (e is System.Reflection.TargetInvocationException && e.InnerException != null) ? e.InnerException : e;
                        SOLLENIX.Engine.Logger.Error("A message board subscriber failed on message \"" + tag + "\": " + cause.Message);
                    }
                }
            }
            finally
            {
                Marshal.FreeHGlobal(st);
                Marshal.FreeHGlobal(tg);
                Marshal.FreeHGlobal(tx);
            }
        }
    }
}

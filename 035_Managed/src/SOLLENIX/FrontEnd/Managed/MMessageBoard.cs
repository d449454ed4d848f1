using System;
using System.Runtime.InteropServices;
using Native = SOLLENIX.Utilities.MessageBoard;

namespace SOLLENIX.FrontEnd.Managed
{
    /// <summary>
    /// The engine's message board: parts of a running algorithm post short messages (a sender
    /// type, a sender id, a tag and a text). A subscriber passes a predicate that picks the
    /// messages it wants by their identifier and a callback that receives them; both run on the
    /// thread that posts, so a window must marshal to its own thread.
    /// </summary>
    public static unsafe class MMessageBoard
    {
        public delegate bool MessagePredicate(MessageIdentifier msgId);
        public delegate void MessageCallback(Message msg);

        /// <summary>Who sent a message and what it is about.</summary>
        public sealed class MessageIdentifier
        {
            private readonly string _senderType, _tag;
            private readonly ulong _sender;

            internal MessageIdentifier(Native.MessageIdentifier* msgId)
            {
                _senderType = new string(msgId->SenderType);
                _sender = msgId->Sender;
                _tag = new string(msgId->Tag);
            }

            /// <summary>The kind of object that sent the message.</summary>
            public string SenderType() { return _senderType; }

            /// <summary>The id of the object that sent the message.</summary>
            public ulong Sender() { return _sender; }

            /// <summary>What the message is about.</summary>
            public string Tag() { return _tag; }
        }

        /// <summary>A message: its identifier and its text.</summary>
        public sealed class Message
        {
            private readonly MessageIdentifier _id;
            private readonly string _text;

            internal Message(Native.Message* msg)
            {
                _id = new MessageIdentifier(&msg->Identifier);
                _text = new string(msg->Text);
            }

            public MessageIdentifier Identifier() { return _id; }

            public string Text() { return _text; }
        }

        /// <summary>A subscription; pass it to <see cref="Unsubscribe"/> to end it.</summary>
        public sealed class Subscription
        {
            internal object Token;
            internal detail.PredicateTie* PredicateTie;
            internal detail.CallbackTie* CallbackTie;

            /// <summary>Calls the predicate, unless the subscription has ended.</summary>
            internal bool Test(Native.MessageIdentifier* id)
            {
                lock (this) return PredicateTie != null && Module1.InvokePredicate(PredicateTie, id);
            }

            /// <summary>Calls the callback, unless the subscription has ended.</summary>
            internal void Receive(Native.Message* msg)
            {
                lock (this) if (CallbackTie != null) Module1.InvokeCallback(CallbackTie, msg);
            }

            /// <summary>Frees the ties; a message being delivered finishes first.</summary>
            internal void Release()
            {
                lock (this)
                {
                    if (PredicateTie != null)
                    {
                        Module1.FreeTie((TieBlock*)PredicateTie);
                        Marshal.FreeHGlobal((IntPtr)PredicateTie);
                        PredicateTie = null;
                    }
                    if (CallbackTie != null)
                    {
                        Module1.FreeTie((TieBlock*)CallbackTie);
                        Marshal.FreeHGlobal((IntPtr)CallbackTie);
                        CallbackTie = null;
                    }
                }
            }
        }

        private static readonly object SYNC = new object();
        private static readonly System.Collections.Generic.List<Subscription> SUBSCRIPTIONS =
            new System.Collections.Generic.List<Subscription>();

        /// <summary>Subscribes: every message whose identifier passes the predicate goes to the callback.</summary>
        public static Subscription Subscribe(MessagePredicate predicate, MessageCallback callback)
        {
            if (predicate == null) throw new ArgumentNullException(nameof(predicate));
            if (callback == null) throw new ArgumentNullException(nameof(callback));
            Subscription s = new Subscription();
            s.PredicateTie = (detail.PredicateTie*)Marshal.AllocHGlobal(sizeof(detail.PredicateTie));
            Module1.AssignTie((TieBlock*)s.PredicateTie, predicate);
            s.CallbackTie = (detail.CallbackTie*)Marshal.AllocHGlobal(sizeof(detail.CallbackTie));
            Module1.AssignTie((TieBlock*)s.CallbackTie, callback);
            lock (SYNC)
            {
                s.Token = Native.Subscribe(s.Test, s.Receive);
                SUBSCRIPTIONS.Add(s);
            }
            return s;
        }

        /// <summary>Ends a subscription; nothing happens for Nothing or one already ended.</summary>
        public static void Unsubscribe(Subscription subscription)
        {
            if (subscription == null) return;
            lock (SYNC)
            {
                if (!SUBSCRIPTIONS.Remove(subscription)) return;
                Native.Unsubscribe(subscription.Token);
            }
            subscription.Release();
        }

        /// <summary>Ends every subscription.</summary>
        public static void Clear()
        {
            Subscription[] ended;
            lock (SYNC)
            {
                Native.Clear();
                ended = SUBSCRIPTIONS.ToArray();
                SUBSCRIPTIONS.Clear();
            }
            foreach (Subscription s in ended) s.Release();
        }
    }
}

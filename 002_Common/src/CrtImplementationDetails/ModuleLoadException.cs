/*
 * Reports that a module failed to load; the derived type keeps the primary failure as
 * InnerException plus a nested exception raised after it, and prints both in one report. Both
 * types take part in legacy SerializationInfo serialization: GetObjectData writes NestedException
 * under a key that the protected constructor reads back, so the two names must match.
 */
namespace CrtImplementationDetails
{
   using System;
   using System.Runtime.Serialization;
#pragma warning disable SYSLIB0051 // explicitly need this to work with old stuff.
   [Serializable]
   internal class ModuleLoadException : Exception
   {
      protected ModuleLoadException(SerializationInfo info, StreamingContext context) : base(info, context) { }

      public ModuleLoadException(string message,Exception innerException) : base( message, innerException) {}

      public ModuleLoadException(string message) : base(message) {}

      public const string Nested = "A nested exception occurred after the primary exception "
                                      +"that caused the C++ module to fail to load.\n";

   }
#pragma warning restore SYSLIB0051

   [Serializable]
   internal class ModuleLoadExceptionHandlerException : ModuleLoadException
   {
      /// <summary>
      /// ToString fills {0} with the runtime type, {1} with Message, {2} with the inner exception
      /// text and {3} with the nested exception text.
      /// </summary>
      private const string formatString =
      "\n{0}: {1}\n"+
         "--- Start of primary exception ---\n"+
         "{2}\n"+
         "--- End of primary exception ---\n"+
         "\n"+
         "--- Start of nested exception ---\n"+
         "{3}\n--- End of nested exception ---\n";
      private Exception _nestedException;
   #pragma warning disable SYSLIB0051 // explicitly need this to work with old stuff.

      protected ModuleLoadExceptionHandlerException(SerializationInfo info, StreamingContext context)
         : base(info, context)
      {
         // Reads the value stored by GetObjectData; a null that was stored comes back as null.
         NestedException = (Exception)info.GetValue("NestedException", typeof(Exception));
         GC.KeepAlive(this);
      }
   #pragma warning restore SYSLIB0051

      public ModuleLoadExceptionHandlerException(string message, Exception innerException, Exception nestedException)
         : base(message, innerException)
      {
         this.NestedException = nestedException;
      }

      public Exception NestedException { get { return _nestedException; } set { _nestedException = value; } }

      public override string ToString()
      {
         // A missing inner or nested exception gives an empty block instead of throwing, so with
         // no nested exception the report still holds both nested markers with nothing between
         // them.
         string inner = (InnerException != null ? InnerException.ToString() : string.Empty);
         string nested = (NestedException != null ? NestedException.ToString() : string.Empty);
         string retval = String.Format(formatString, GetType(), Message ?? String.Empty, inner ?? String.Empty, nested ?? String.Empty);
         GC.KeepAlive(this);
         return retval;
      }
#pragma warning disable SYSLIB0051 // explicitly need this to work with old stuff.

      [System.Security.SecurityCritical]
      public override void GetObjectData(SerializationInfo info, StreamingContext context)
      {
         base.GetObjectData(info, context);
         // Added after the base fields so the deserializing constructor can restore it.
         info.AddValue("NestedException", NestedException, typeof(Exception));
         GC.KeepAlive(this);
      }
#pragma warning restore SYSLIB0051
   }
}

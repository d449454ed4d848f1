/*
 * Flattens an exception and its chain of inner exceptions into one string. ExtractFullMessage
 * creates a shared builder and hands it to AppendException, which writes each exception's message,
 * optionally its stack trace, then recurses into InnerException with depth plus one.
 */
using System;
using System.Text;

namespace Common.Exceptions
{
    /// <summary>
    /// Various functions used to resolve generic exception messages or details.
    /// </summary>
    public sealed class UtilFuncs
    {
        public static string ExtractFullMessage(Exception ex, bool withInner = true, bool withCallStacks = false)
        {
            StringBuilder sb = new StringBuilder(512);
            AppendException(sb, ex, withInner, withCallStacks, 0);
            return sb.ToString();
        }
        private static void AppendException(StringBuilder onto, Exception ex, bool withInner, bool withCallStacks, int depth)
        {
            // A null exception appends nothing, so ExtractFullMessage(null) returns an empty
            // string.
            if (ex != null)
            {
                // Depth 0 is the outer exception and gets no header; the second nested exception
                // is labelled "Inner 2:".
                if (depth > 0)
                    onto.Append("Inner ").Append(depth).AppendLine(":");
                onto.Append(ex.Message);
                if (withCallStacks)
                {
                    onto.AppendLine();
                    onto.Append(ex.StackTrace);
                }

                if (withInner)
                {
                    Exception innerEx = ex.InnerException;
                    if (innerEx != null)
                    {
                        // A blank line separates each exception's block from the next.
                        onto.AppendLine().AppendLine();
                        AppendException(onto, innerEx, withInner, withCallStacks, depth + 1);
                    }
                }
            }
        }

        private UtilFuncs() { }
    }
}

using System;

namespace Common.Exceptions
{
    /// <summary>
    /// To indicate an exception due to an application logic error. Used typically to indicate programmer (developer) errors.
    /// </summary>
    public class ApplicationError : Exception
    {
        public const string APPEND_TEXT = "This is an application error.  Please contact the developers with this error";
        private static string CONTACT_INFO = "No contacts listed";
        /// <summary>
        /// Text to append to all ApplicationError messages (if not empty)
        /// </summary>
        public static string ContactInfo
        {
            get { return CONTACT_INFO; }
            // Null becomes empty, which drops the bracketed contact part from later messages
            // entirely.
            set { CONTACT_INFO = (value ?? string.Empty).Trim(); }
        }

        /// <summary>
        /// Contact text is read when the error is built, so setting ContactInfo later leaves
        /// existing errors unchanged. With no message the text starts directly with APPEND_TEXT.
        /// </summary>
        public ApplicationError(string msg = "") :
            base((msg ?? string.Empty) +
                    (string.IsNullOrEmpty(msg) ? string.Empty : "  ") +
                    APPEND_TEXT +
                    (string.IsNullOrEmpty(CONTACT_INFO) ? string.Empty : " (") +
                    (CONTACT_INFO ?? string.Empty) +
                    (string.IsNullOrEmpty(CONTACT_INFO) ? string.Empty : ").")
                )
        { }

        /// <summary>
        /// Builds the same message text as the other constructor and only adds the inner exception.
        /// </summary>
        public ApplicationError(string msg, Exception innerException) :
            base((msg ?? string.Empty) +
                    (string.IsNullOrEmpty(msg) ? string.Empty : "  ") +
                    APPEND_TEXT +
                    (string.IsNullOrEmpty(CONTACT_INFO) ? string.Empty : " (") +
                    (CONTACT_INFO ?? string.Empty) +
                    (string.IsNullOrEmpty(CONTACT_INFO) ? string.Empty : ")."),
                    innerException
                )
        { }
    }
}

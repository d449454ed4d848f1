/*
 * Checks that ExtractFullMessage joins an exception chain into one text, labelling each inner
 * cause by depth (Inner 1, Inner 2) in chain order. Passing false leaves the innermost message
 * out.
 */
using System;
using Xunit;

namespace Tests.CS
{
    public class ExceptionsTests
    {
        [Fact]
        public void FullMessageNumbersEachInnerCause()
        {
            var ex = new InvalidOperationException("outer", new ArgumentException("middle", new Exception("root")));
            string msg = Common.Exceptions.UtilFuncs.ExtractFullMessage(ex);
            Assert.Contains("outer", msg);
            Assert.Contains("Inner 1:", msg);
            Assert.Contains("Inner 2:", msg);
            Assert.True(msg.IndexOf("middle") < msg.IndexOf("root"));
            Assert.DoesNotContain("root", Common.Exceptions.UtilFuncs.ExtractFullMessage(ex, false));
        }
    }
}

/*
 * Checks that IsA matches a closed generic interface only with the implemented type argument,
 * while the open IList<> definition also matches.
 */
using System.Collections.Generic;
using Xunit;

namespace Tests.CS
{
    public class ReflectionTests
    {
        [Fact]
        public void GenericInterfaceMatchesOnlyTheTypeArgumentsImplemented()
        {
            Assert.False(Common.Reflection.UtilFuncs.IsA(typeof(List<int>), typeof(IList<string>)));
            Assert.True(Common.Reflection.UtilFuncs.IsA(typeof(List<int>), typeof(IList<int>)));
            Assert.True(Common.Reflection.UtilFuncs.IsA(typeof(List<int>), typeof(IList<>)));
        }
    }
}

/*
 * Checks DoubleQuantity and IntegerQuantity arithmetic and equality with units, comparison against
 * null, and repeated disposal of a Unit.
 */
using Common.Units.Managed;
using Xunit;

namespace Tests.CS
{
    public class UnitsTests
    {
        [Fact]
        public void QuantitiesMultiplyAndCompareWithTheirUnits()
        {
            Unit m = UnitManager.Meter();
            var a = new DoubleQuantity(3.0, m);
            // 3 m times 4 m gives 12 m². That equals 12 with m·m or with m squared, but not 12 ft²
            // or 11 m².
            DoubleQuantity.op_MultiplicationAssignment(a, new DoubleQuantity(4.0, m));
            Assert.True(a == new DoubleQuantity(12.0, m * m));
            Assert.True(a == new DoubleQuantity(12.0, m.Pow(2)));
            Assert.False(a == new DoubleQuantity(12.0, UnitManager.Foot().Pow(2)));
            Assert.False(a == new DoubleQuantity(11.0, m.Pow(2)));
            a.ReduceUnits();
            Assert.True(a.Unit.Equals(m.Pow(2)));
        }

        [Fact]
        public void QuantityComparedWithNullIsUnequal()
        {
            var q = new IntegerQuantity(3, UnitManager.Meter());
            // Comparing with null gives false for == and true for !=, with no exception thrown.
            Assert.False(q == null);
            Assert.True(q != null);
        }

        [Fact]
        public void UnitDisposedTwiceReleasesItsNativeBlockOnce()
        {
            Unit area = UnitManager.Meter().Pow(2);
            area.Dispose();
            area.Dispose();
        }
    }
}

/*
 * Holds a size as a SizeType and a Value, and compares instances by those two properties rather
 * than by reference.
 */
using System;

namespace C1.Chart
{
    public class ElementSize
    {
        public ElementSizeType SizeType { get; set; }
        public double Value { get; set; }

        /// <summary>
        /// Two nulls or the same instance are equal, and exactly one null is unequal.
        /// </summary>
        public static bool operator == (ElementSize size1, ElementSize size2)
        {
            if (Object.ReferenceEquals(size1, size2))
                return true;
            if (Object.ReferenceEquals(size1, null) || Object.ReferenceEquals(size2, null))
                return false;
            return size1.SizeType == size2.SizeType && size1.Value == size2.Value;
        }

        public static bool operator != (ElementSize size1, ElementSize size2)
        {
            return !(size1 == size2);
        }

        /// <summary>
        /// Any object that is not an ElementSize, null included, is unequal.
        /// </summary>
        public override bool Equals(object obj)
        {
            if (!(obj is ElementSize))
                return false;

            ElementSize size = (ElementSize)obj;
            return this == size;
        }

        public override int GetHashCode()
        {
            return base.GetHashCode();
        }
    }
}

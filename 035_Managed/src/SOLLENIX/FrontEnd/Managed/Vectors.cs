using System.Collections.Generic;

namespace SOLLENIX.FrontEnd.Managed
{
    /// <summary>A list of doubles passed to and from the engine.</summary>
    public class DoubleVector : List<double>
    {
        public DoubleVector() { }
        public DoubleVector(int capacity) : base(capacity) { }
        public DoubleVector(IEnumerable<double> items) : base(items) { }
    }

    /// <summary>A list of integers passed to and from the engine.</summary>
    public class IntVector : List<int>
    {
        public IntVector() { }
        public IntVector(int capacity) : base(capacity) { }
        public IntVector(IEnumerable<int> items) : base(items) { }
    }

    /// <summary>A list of strings passed to and from the engine.</summary>
    public class StringVector : List<string>
    {
        public StringVector() { }
        public StringVector(int capacity) : base(capacity) { }
        public StringVector(IEnumerable<string> items) : base(items) { }
    }

    /// <summary>A matrix of doubles, one <see cref="DoubleVector"/> a row.</summary>
    public class DoubleMatrix : List<DoubleVector>
    {
        public DoubleMatrix() { }
        public DoubleMatrix(int capacity) : base(capacity) { }
        public DoubleMatrix(IEnumerable<DoubleVector> rows) : base(rows) { }
    }

    /// <summary>The designs handed to a batch evaluation.</summary>
    public class DesignVector : List<MDesign>
    {
        public DesignVector() { }
        public DesignVector(int capacity) : base(capacity) { }
        public DesignVector(IEnumerable<MDesign> items) : base(items) { }
    }

    /// <summary>The solutions an algorithm reports.</summary>
    public class SolutionVector : List<MSolution>
    {
        public SolutionVector() { }
        public SolutionVector(int capacity) : base(capacity) { }
        public SolutionVector(IEnumerable<MSolution> items) : base(items) { }
    }
}

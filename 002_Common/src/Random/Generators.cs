using System;

namespace Common.Random
{
    /// <summary>
    /// Random numbers from the framework's System.Random: Next() is uniform on [0, 1).
    /// </summary>
    public class DotNetRandom : IRandomNumberGenerator
    {
        private readonly System.Random _random;

        public DotNetRandom() { _random = new System.Random(); }

        public DotNetRandom(int seed) { _random = new System.Random(seed); }

        public virtual double Next() { return _random.NextDouble(); }

        public virtual double Min { get { return 0.0; } }

        public virtual double Max { get { return 1.0; } }
    }

    /// <summary>
    /// Random numbers from the 32-bit Mersenne twister (MT19937): Next() gives the generator's
    /// integers 0 to 2^32 - 1.
    /// </summary>
    public class MersenneTwister19937 : IRandomNumberGenerator
    {
        /// <summary>The seed MT19937 uses when none is given.</summary>
        public const uint DEFAULT_SEED = 5489u;

        private readonly MathNet.Numerics.Random.MersenneTwister _twister;

        public MersenneTwister19937() : this((int)DEFAULT_SEED) { }

        public MersenneTwister19937(int seed) { _twister = new MathNet.Numerics.Random.MersenneTwister(seed, false); }

        public virtual double Next()
        {
            // Four bytes from the twister make one 32-bit draw.
            byte[] bytes = new byte[4];
            _twister.NextBytes(bytes);
            return BitConverter.ToUInt32(bytes, 0);
        }

        public virtual double Min { get { return 0.0; } }

        public virtual double Max { get { return uint.MaxValue; } }
    }
}

// Stand-in for the native engine's global random number generator: one seeded sequence for
// the whole process, from which each algorithm draws the seed of its own generator.
using System;

namespace SOLLENIX.Engine
{
    public static class GlobalRandom
    {
        private static readonly object SYNC = new object();
        private static uint _seed;
        private static Random _rng;

        static GlobalRandom()
        {
            ReSeed(0);
        }

        /// <summary>Restarts the sequence from the seed; 0 takes a seed from the clock.</summary>
        public static void ReSeed(uint seed)
        {
            lock (SYNC)
            {
                if (seed == 0) seed = (uint)Environment.TickCount | 1u;
                _seed = seed;
                _rng = new Random(unchecked((int)seed));
            }
        }

        /// <summary>The seed the sequence last started from.</summary>
        public static uint Seed
        {
            get { lock (SYNC) return _seed; }
        }

        /// <summary>The next seed for an algorithm's own generator.</summary>
        public static int NextSeed()
        {
            lock (SYNC) return _rng.Next();
        }
    }
}

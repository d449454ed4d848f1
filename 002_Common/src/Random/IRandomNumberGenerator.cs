namespace Common.Random
{
    /// <summary>
    /// A source of random numbers: each Next() gives a value between Min and Max. Distributions
    /// turn these into variates (see IDistribution.NextRandom), and a distribution's variate
    /// generator is itself one of these.
    /// </summary>
    public interface IRandomNumberGenerator
    {
        double Next();
        double Min { get; }
        double Max { get; }
    }
}

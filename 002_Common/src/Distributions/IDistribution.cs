using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Runtime.CompilerServices;
using Common.Events;
using Common.Logging;
using Common.Random;
using Common.Undoing;
using Common.Util;

namespace Common.Distributions
{
    /// <summary>
    /// The functions of a distribution over its variate: density, cumulative probability, quantiles
    /// and the moments that describe its centre and spread.
    /// </summary>
    public interface ICDF
    {
        /// <summary>Probability density (or mass, for a discrete distribution) at x.</summary>
        double PDF(double x);
        /// <summary>Probability that the variate is at most x.</summary>
        double CDF(double x);
        /// <summary>Probability that the variate is above x (1 - CDF).</summary>
        double CDF_C(double x);
        /// <summary>The value below which the variate falls with probability p.</summary>
        double Quantile(double p);
        /// <summary>The value above which the variate falls with probability q.</summary>
        double Quantile_C(double q);
        /// <summary>Hazard rate at x: PDF(x) / CDF_C(x).</summary>
        double Hazard(double x);
        /// <summary>Cumulative hazard at x: -ln(CDF_C(x)).</summary>
        double CHF(double x);
        double Mean();
        double Median();
        double Mode();
        double Variance();
        double StandardDeviation();
        /// <summary>The smallest and largest values the variate takes with non-zero density.</summary>
        Pair<double, double> Support();
    }

    /// <summary>
    /// The shape measures and display helpers of a distribution.
    /// </summary>
    public interface IContinuousDistribution : ICDF
    {
        double Skewness();
        double Kurtosis();
        double KurtosisExcess();
        /// <summary>Points (value, weight) where the distribution has a jump or a spike.</summary>
        IReadOnlyList<Pair<double, double>> CriticalPoints();
        /// <summary>The range over which a plot of the distribution shows its useful part.</summary>
        Pair<double, double> PreferredDisplayRange();
    }

    /// <summary>
    /// A quantity measured in units that can be changed with undo; the units events carry the
    /// distribution that changed.
    /// </summary>
    /// <remarks>
    /// The plain Units property lives here and the undoable Units(undos) setter in IDistribution,
    /// because one interface of this language cannot hold a property and an indexer of one name.
    /// Both show as IDistribution.Units to Visual Basic.
    /// </remarks>
    public interface IHasUnits
    {
        string Units { get; set; }

        event Common.Events.UtilFuncs.EventHandler<IDistribution, ModifyingValueEventArgs<string>> ChangingUnits;
        event Common.Events.UtilFuncs.EventHandler<IDistribution, ModifyingValueEventArgs<string>> AfterChangingUnits;
        event Common.Events.UtilFuncs.EventHandler<IDistribution, ModifiedValueWithUndoEventArgs<string>> ChangedUnits;
        event Common.Events.UtilFuncs.EventHandler<IDistribution, ModifyValueCanceledEventArgs<string>> ChangeUnitsCanceled;
    }

    /// <summary>
    /// A probability distribution: its functions, checks, random variates, display strings, units
    /// and the events raised when a parameter changes.
    /// </summary>
    public interface IDistribution : IContinuousDistribution, IHasUnits, IEquatable<IDistribution>, INotifyPropertyChanged
    {
        /// <summary>
        /// What a distribution does when a function is given a bad argument or the distribution has
        /// bad parameters: pass the value on, log the error, or throw.
        /// </summary>
        enum ErrorBehavior
        {
            Ignore = 0,
            Log = 1,
            Throw = 2
        }

        event Common.Events.UtilFuncs.EventHandler<IDistribution, ModifyingValueEventArgs<double>> ChangingParameter;
        event Common.Events.UtilFuncs.EventHandler<IDistribution, ModifyingValueEventArgs<double>> AfterChangingParameter;
        event Common.Events.UtilFuncs.EventHandler<IDistribution, ModifiedValueWithUndoEventArgs<double>> ChangedParameter;
        event Common.Events.UtilFuncs.EventHandler<IDistribution, ModifyValueCanceledEventArgs<double>> ChangeParameterCanceled;

        /// <summary>Sets the units, recording the change in the given undo pack.</summary>
        [IndexerName("Units")]
        string this[IUndoPack undos] { set; }

        ErrorBehavior CurrentErrorBehavior { get; set; }

        string TypeName { get; }
        bool IsUsable { get; }
        bool IsDiscrete { get; }
        bool IsInvariant { get; }

        Log CheckDistribution();
        Log CheckDistribution(Log errLog);

        IDistribution Clone();

        double CoefficientOfVariation();
        /// <summary>The smallest and largest values the variate could take at all.</summary>
        Pair<double, double> Range();

        /// <summary>One variate drawn with the given generator.</summary>
        double NextRandom(IRandomNumberGenerator gen);
        /// <summary>A generator whose every Next() is a variate of this distribution.</summary>
        IRandomNumberGenerator VariateGenerator(IRandomNumberGenerator gen);

        string ToShortDetailString();
        string ToShortDetailString(string delim);
        string ToDetailString();
        string ToDetailString(string delim);
    }
}

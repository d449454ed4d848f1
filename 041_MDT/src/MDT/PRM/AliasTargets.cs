// Types that metric files name only as the targets of using aliases: the statistic kinds of the
// optimizer and the log masks of another version. No member of them is used, so each is
// declared with none.
namespace DRANONO
{
    /// <summary>A statistic gathered over a system of systems.</summary>
    internal interface IStatistic { }

    /// <summary>A statistic with a numeric value.</summary>
    internal interface INumericStatistic : IStatistic { }

    /// <summary>The statistics of a node of a system of systems.</summary>
    internal sealed class SOSNodeStatistics { }

    /// <summary>The standard kinds of response statistic.</summary>
    internal enum StandardResponseStatType { }

    /// <summary>Which statistics a caller may read.</summary>
    [System.Flags]
    internal enum StatisticAccessMask { }
}

namespace Common.Logging
{
    /// <summary>A log entry prototype shown only for selected categories.</summary>
    internal sealed class SelectiveLogPrototype { }

    /// <summary>Which log categories are kept.</summary>
    [System.Flags]
    internal enum LogMask { }
}

namespace Common.GUI
{
    /// <summary>An object that saves and restores its state with the GUI.</summary>
    internal interface ISerialGUIArchivable { }
}

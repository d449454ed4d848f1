/*
 * Extends IChart with animation members: whether it is animating, its progress, series, data
 * source, axis animation, and per-axis value transforms.
 */
using System;

namespace C1.Chart
{
    [System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)]
    public interface IAnimatedChart : IChart
    {
        double[] TransformValues(double[] values, AxisType atype, ISeries ser);

        bool IsAnimating { get; }

        double Progress { get; }

        ISeries[] GetSeries();

        object DataSource { get; }

        bool AnimateAxes { get; }

        bool IsVisible(ISeries ser);
    }
}

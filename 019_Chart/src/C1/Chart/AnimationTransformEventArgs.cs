using System;


namespace C1.Chart
{
	/// <summary>
	/// Provides data for the <see cref="AnimationHelper.AnimationTransform"/> event.
	/// </summary>
	public class AnimationTransformEventArgs : EventArgs
	{
		/// <summary>
		/// Cancel starts false and Value starts at 0, so a handler that cancels without setting
		/// Value puts the point at 0.
		/// </summary>
		internal AnimationTransformEventArgs(AnimationState state, AxisType axisType, ISeries serie, int pointIndex, double start, double end, double position)
		{
			State = state;
			AxisType = axisType;
			Series = serie;
			PointIndex = pointIndex;
			// Start is read back after the handler runs, so a handler can move the starting point.
			// The point-by-point load with the Default direction ignores it and grows from the
			// previous point.
			Start = start;
			End = end;
			Position = position;
		}
		/// <summary>
		/// Gets the state of the chart animation.
		/// </summary>
		public AnimationState State { get; private set; }
		/// <summary>
		/// Gets the axis type.
		/// </summary>
		public AxisType AxisType { get; private set; }
		/// <summary>
		/// Gets the animation end.
		/// </summary>
		public double End { get; private set; }

		/// <summary>
		/// Gets the animation position.
		/// </summary>
		public double Position { get; private set; }

		/// <summary>
		/// Gets the series.
		/// </summary>
		public ISeries Series { get; private set; }

		/// <summary>
		/// Gets the changing or appearing point index.
		/// </summary>
		public int PointIndex { get; private set; }

		/// <summary>
		/// Gets or sets the animation start.
		/// </summary>
		public double Start { get; set; }

		/// <summary>
		/// Gets or sets a value indicating whether the animation transform hadler steps the default behavior. The default value is <c>false</c>.
		/// Set to <c>true</c> to cancel the value obtainment in the animation process.
		/// </summary>
		public bool Cancel { get; set; }

		/// <summary>
		/// Gets or sets a value to use by the chart when transforming the values of the series in the animation process.
		/// </summary>
		public double Value { get; set; }
	}

}

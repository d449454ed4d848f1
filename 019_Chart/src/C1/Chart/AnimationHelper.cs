using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;


namespace C1.Chart
{
	/// <summary>
	/// Provides methods for implementing animation in charts.
	/// </summary>
	[EditorBrowsable(EditorBrowsableState.Never)]
	public class AnimationHelper : AnimationHelperBase
	{
		#region Constructor
		private IChart _chart;
		/// <summary>
		/// Snapshots of each series taken by StopAnimation. A series with a snapshot animates as an
		/// update, and one without animates as a load.
		/// </summary>
		private AnimationTracker _state = new AnimationTracker();
		/// <summary>
		/// Initializes a new instance of the <see cref="AnimationHelper"/> class.
		/// </summary>
		/// <param name="chart">The chart.</param>
		public AnimationHelper(IChart chart)
		{
			_chart = chart;
		}
		#endregion

		#region Public Properties
		/// <summary>
		/// Both positions start at 1.0, so before the first StartAnimation every transform returns
		/// its input unchanged.
		/// </summary>
		private double _positionLoad = 1.0;
		private double _positionUpdate = 1.0;

		/// <summary>
		/// Gets or sets the animation position.
		/// </summary>
		public double PositionLoad
		{
			get
			{
				return _positionLoad;
			}

			set
			{
				_positionLoad = value;
			}
		}
		/// <summary>
		/// Gets or sets the animation position.
		/// </summary>
		public double PositionUpdate
		{
			get
			{
				return _positionUpdate;
			}

			set
			{
				_positionUpdate = value;
			}
		}

		/// <summary>
		/// Gets the minimun position of both load and update animations.
		/// </summary>
		public double Position
		{
			get
			{
				return Math.Min(PositionLoad, PositionUpdate);
			}
		}

		private AnimationLoadOptions _loadOptions = new AnimationLoadOptions();

		/// <summary>
		/// Gets or sets animation options for plot load animation.
		/// </summary>
		public AnimationLoadOptions LoadOptions
		{
			get
			{
				return _loadOptions;
			}

			set
			{
				_loadOptions = value;
			}
		}

		/// <summary>
		/// Gets a value that indicates whether Axes animations should be run.
		/// </summary>
		public bool AnimateAxes
		{
			get
			{
				// No series had a snapshot when the animation started, so this run is a load.
				if (!_state.HasTrackedSeries)
				{
					return (Settings & AnimationSettings.AxesLoad) != 0;
				}

				return (Settings & AnimationSettings.AxesUpdate) != 0;
			}
		}
		#endregion

		#region Animation
		/// <summary>
		/// Occurs when animation is begun for changes only point.
		/// </summary>
		public event EventHandler<AnimationTransformEventArgs> AnimationTransform;
		private void OnAnimationTransform(object sender, AnimationTransformEventArgs args)
		{
			if (AnimationTransform != null)
			{
				AnimationTransform(sender, args);
			}
		}

		/// <summary>
		/// Starts the animation process.
		/// </summary>
		public void StartAnimation()
		{
			// Must run before the positions reset. It reads the snapshots left by the previous
			// StopAnimation to decide whether this run is an update.
			_state.BeginTracking(_chart);
			PositionLoad = 0;
			PositionUpdate = 0;
		}

		/// <summary>
		/// Processes a new animation step.
		/// </summary>
		public bool Tick()
		{
			// Each tick adds Progress. At 60 FPS the interval is 16 ms, which over 400 ms is 0.04
			// per tick, or 25 ticks. Clamping to exactly 1.0 lets the equality checks in the
			// transforms detect the end.
			PositionLoad += LoadOptions.Progress;
			if (PositionLoad > 1.0)
			{
				PositionLoad = 1.0;
			}

			PositionUpdate += UpdateOptions.Progress;
			if (PositionUpdate > 1.0)
			{
				PositionUpdate = 1.0;
			}

			return PositionLoad < 1.0 || PositionUpdate < 1.0;
		}
		#endregion

		#region Load
		/// <summary>
		/// Transforms values according to the animation position.
		/// </summary>
		/// <param name="vals">The series values.</param>
		/// <param name="atype">The binding axis type.</param>
		/// <param name="ser">The series.</param>
		public double[] TransformValues(double[] vals, AxisType atype, ISeries ser)
		{
			// Only a series that has a snapshot, and either kept its visibility or went from
			// Visible to Legend, takes the update path. Every other series loads.
			bool visible = _state.IsTracked(ser) && (_state.GetSnapshot(ser).Visibility == ser.Visibility
				|| ser.Visibility == SeriesVisibility.Legend && _state.GetSnapshot(ser).Visibility == SeriesVisibility.Visible);

			if (!(visible ? ((this.Settings & AnimationSettings.Update) != 0) : ((this.Settings & AnimationSettings.Load) != 0)))
			{
				return vals;
			}

			if (visible)
			{
				return TransformValuesUpdate(vals, atype, ser);
			}

			return loadVals(vals, atype, ser);
		}

		// Loads
		private double[] loadVals(double[] vals, AxisType atype, ISeries ser)
		{
			if (this.PositionLoad == 1.0)
			{
				return vals;
			}

			vals = this.validateValues(vals, atype, ser);
			if (vals == null || vals.Length == 0)
			{
				return vals;
			}

			int length = vals.Length;
			double[] array = new double[length];

			// Points start from the axis minimum. The series' own axis is used before the chart's.
			double minX = ser.AxisX != null ? ser.AxisX.GetMin() : this._chart.AxisX.GetMin();
			double minY = ser.AxisY != null ? ser.AxisY.GetMin() : this._chart.AxisY.GetMin();
			AnimationLoadOptions animationLoadOptions = this.LoadOptions;
			double seriesPosition = this.validatePositionBySeries(this.PositionLoad, ser, animationLoadOptions);
			// With Points and the Default direction, the line is drawn point by point. Point 0
			// stays put, and each later point grows out of its predecessor. Using segment i - 1 of
			// length - 1 makes the last point complete exactly at position 1.
			if (animationLoadOptions.Type == AnimationType.Points && animationLoadOptions.Direction == AnimationDirection.Default)
			{
				for (int i = 0; i < length; i++)
				{
					if (i == 0 || double.IsNaN(vals[i]))
					{
						array[i] = vals[i];
					}
					else
					{
						double pos = this.validatePositionByPoints(seriesPosition, i - 1, length - 1, animationLoadOptions);
						AnimationTransformEventArgs e = new AnimationTransformEventArgs(AnimationState.Load, atype, ser, i, (atype == AxisType.X) ? minX : minY, vals[i], pos);
						OnAnimationTransform(_chart, e);

						if (!e.Cancel)
						{
							// Interpolates from the previous point without easing. NaN at position
							// 0 hides the point until its segment starts.
							array[i] = this.calculatePoint(vals[i - 1], vals[i], atype, e.Position);
						}
						else
						{
							array[i] = e.Value;
						}
					}
				}
			}
			else
			{
				for (int i = 0; i < length; i++)
				{
					if (double.IsNaN(vals[i]))
					{
						array[i] = double.NaN;
					}
					else
					{
						double pos = this.validatePositionByPoints(seriesPosition, i, length, animationLoadOptions);
						AnimationTransformEventArgs e = new AnimationTransformEventArgs(AnimationState.Load, atype, ser, i, (atype == AxisType.X) ? minX : minY, vals[i], pos);
						OnAnimationTransform(_chart, e);

						if (!e.Cancel)
						{
							array[i] = this.transformPoint(vals[i], atype, e.Start, e.Position, animationLoadOptions, animationLoadOptions.Direction);
						}
						else
						{
							array[i] = e.Value;
						}
					}
				}
			}

			return array;
		}
		/// <summary>
		/// Only X values are synthesized, as 0, 1, 2 and so on, for as many points as series values
		/// 0 has. Empty Y values are returned as they are.
		/// </summary>
		private double[] validateValues(double[] vals, AxisType atype, ISeries ser)
		{
			if (vals == null || vals.Length == 0)
			{
				if (atype == AxisType.X)
				{
					double[] xvalues = ser.GetValues(0);
					if (xvalues != null && xvalues.Length != 0)
					{
						int size = xvalues.Length;
						vals = new double[size];

						for (int i = 0; i < size; i++)
						{
							vals[i] = i;
						}
					}
				}
			}
			return vals;
		}
		private bool isNotVisible(ISeries s)
		{
			// True for a series removed from the chart, or one switched from Visible to Legend.
			return !this._chart.Series.Contains(s) || s.Visibility == SeriesVisibility.Legend && this._state.GetSnapshot(s).Visibility == SeriesVisibility.Visible;
		}
		/// <summary>
		/// Gets a value that indicates whether a chart series is visible.
		/// </summary>
		/// <param name="ser">The chart series.</param>
		public bool IsVisible(ISeries ser)
		{
			// A series hidden since its snapshot still counts when the snapshot was Visible, so it
			// is drawn while it animates out.
			bool visible = ser.Visibility == SeriesVisibility.Visible || ser.Visibility == SeriesVisibility.Plot;
			if (!visible)
			{
				AnimationSeriesState state = this._state.GetSnapshot(ser);
				visible = state != null && state.Visibility == SeriesVisibility.Visible;
			}
			return visible;
		}

		#endregion

		#region Update
		/// <summary>
		/// Transforms values according to the animation position.
		/// </summary>
		/// <param name="vals">The series values.</param>
		/// <param name="atype">The binding axis type.</param>
		/// <param name="ser">The series.</param>
		public double[] TransformValuesUpdate(double[] vals, AxisType atype, ISeries ser)
		{
			if (PositionUpdate == 1.0)
			{
				return vals;
			}

			vals = this.validateValues(vals, atype, ser);
			if (vals == null || vals.Length == 0)
			{
				return vals;
			}

			int length = vals.Length;
			double[] array = new double[length];

			double minX = ser.AxisX != null ? ser.AxisX.GetMin() : this._chart.AxisX.GetMin();
			double minY = ser.AxisY != null ? ser.AxisY.GetMin() : this._chart.AxisY.GetMin();
			AnimationOptions effectiveOptions = this.UpdateOptions;
			double seriesPosition = this.validatePositionBySeries(this.PositionUpdate, ser, effectiveOptions);
			// For a removed or hidden series, Y values fall toward the chart's Y-axis minimum as
			// the eased position rises. For example, value 10, minimum 0 and eased 0.25 give 7.5.
			if (this.isNotVisible(ser) && atype == AxisType.Y)
			{
				for (int i = 0; i < length; i++)
				{
					if (double.IsNaN(vals[i]))
					{
						array[i] = double.NaN;
					}
					else
					{
						double pos = this.validatePositionByPoints(seriesPosition, i, length, effectiveOptions);
						minY = _chart.AxisY.GetMin();
						array[i] = minY + (vals[i] - minY) * (1.0 - this.applyEasing(pos, effectiveOptions.Easing));
					}
				}

				return array;
			}

			double[] previousValues = _state.GetSnapshot(ser).Values;
			if (previousValues == null)
			{
				for (int i = 0; i < length; i++)
				{
					if (double.IsNaN(vals[i]))
					{
						array[i] = double.NaN;
					}
					else
					{
						double pos = this.validatePositionByPoints(seriesPosition, i, length, effectiveOptions);
						minY = _chart.AxisY.GetMin();
						array[i] = minY + (vals[i] - minY) * (this.applyEasing(pos, effectiveOptions.Easing));
					}
				}
				return array;
			}

			double[] newValues = ser.GetValues(0);
			// Exactly one point was added before the old end, so it is treated as an insertion. X
			// values slide in from both sides and the new Y scales up from zero, using
			// seriesPosition without easing.
			if (newValues.Length - previousValues.Length == 1)
			{
				int pos = _state.FindChangeIndex(ser);
				if (pos < previousValues.Length)
				{
					if (atype == AxisType.X)
					{
						for (int i = 0; i < length; i++)
						{
							if (i < pos)
							{
								// Points before the insertion start shifted left, by more the
								// nearer they are to it. For example, pos 4, i 2 and
								// seriesPosition 0 give a shift of -0.25.
								array[i] = vals[i] - 0.5 * (seriesPosition - 1.0) * i / pos;
							}
							else if (i > pos)
							{
								array[i] = vals[i] + 0.5 * (seriesPosition - 1.0) * (length - i) / (length - pos);
							}
							else
							{
								array[i] = vals[i];
							}
						}
					}
					else
					{
						for (int i = 0; i < length; i++)
						{
							if (i == pos)
							{
								array[i] = vals[i] * seriesPosition;
							}
							else
							{
								array[i] = vals[i];
							}
						}
					}

					return array;
				}
			}

			// Otherwise only points that differ from the snapshot, or lie past its end, animate.
			// The rest are copied.
			var list = new List<int>();
			for (int i = 0; i < length; i++)
			{
				if ((i < previousValues.Length && previousValues[i] != newValues[i]) || i >= previousValues.Length)
				{
					list.Add(i);
				}
				else
				{
					array[i] = vals[i];
				}
			}

			for (int i = 0; i < list.Count; i++)
			{
				int originalIndex = list[i];
				if (double.IsNaN(vals[originalIndex]))
				{
					array[originalIndex] = double.NaN;
				}
				else
				{
					// Staggering uses the index among the changed points only.
					double pos = this.validatePositionByPoints(seriesPosition, i, list.Count, effectiveOptions);
					// Y starts from the previous value, or from the Y-axis minimum for a new
					// point. X starts from the X-axis minimum.
					AnimationTransformEventArgs e = new AnimationTransformEventArgs(AnimationState.Update, atype, ser, originalIndex, (atype == AxisType.Y) ? ((originalIndex < previousValues.Length) ? previousValues[originalIndex] : minY) : minX, vals[originalIndex], pos);
					OnAnimationTransform(_chart, e);

					if (!e.Cancel)
					{
						array[originalIndex] = this.transformPoint(vals[originalIndex], atype, e.Start, e.Position, effectiveOptions, AnimationDirection.Y);
					}
					else
					{
						array[originalIndex] = e.Value;
					}
				}
			}

			return array;
		}
		#endregion

		#region Processing
		/// <summary>
		/// Transform value accordting to the specified position and easing.
		/// </summary>
		/// <param name="val">The value to transform.</param>
		/// <param name="atype">The axis type.</param>
		/// <param name="start">The transformation start.</param>
		/// <param name="pos">The transformation position.</param>
		/// <param name="o">The animation options.</param>
		/// <param name="direction">The animation direction.</param>
		private double transformPoint(double val, AxisType atype, double start, double pos, AnimationOptions o, AnimationDirection direction = AnimationDirection.Y)
		{
			// With Points and the Default direction, Y stays NaN until its position reaches 1.
			// Otherwise X moves unless the direction is Y, and Y moves unless it is Default.
			if (direction == AnimationDirection.Default && o.Type == AnimationType.Points)
			{
				val = (atype == AxisType.X) ? val : ((pos != 1.0) ? double.NaN : val);
				return val;
			}
			else if (atype == AxisType.X && direction != AnimationDirection.Y)
			{
				val = start + (val - start) * applyEasing(pos, o.Easing);
			}
			else if (atype == AxisType.Y && direction != AnimationDirection.Default)
			{
				val = start + (val - start) * applyEasing(pos, o.Easing);
			}

			return val;
		}

		private double calculatePoint(double start, double val, AxisType atype, double pos)
		{
			return pos == 0 ? double.NaN : start + pos * (val - start);
		}

		/// <summary>
		/// The Series type gives each series an equal slice of the timeline, in collection order.
		/// For example, with 4 series, index 2 and position 0.6: (0.6 - 0.5) * 4 = 0.4.
		/// </summary>
		private double validatePositionBySeries(double position, ISeries serie, AnimationOptions o)
		{
			if (o.Type == AnimationType.Series)
			{
				int seriesIndex = this._chart.Series.IndexOf(serie);
				int seriesCount = _chart.Series.Count;
				position = position - (double)seriesIndex / (double)seriesCount;
				position *= seriesCount;
				if (position > 1)
				{
					position = 1;
				}
				else if (position < 0)
				{
					position = 0;
				}
			}
			return position;
		}

		/// <summary>
		/// For example, with 10 points, index 3 and position 0.35: (0.35 - 0.3) * 10 = 0.5.
		/// </summary>
		private double validatePositionByPoints(double position, int pointIndex, int pointCount, AnimationOptions o)
		{
			if (o.Type == AnimationType.Points)
			{
				position = position - (double)pointIndex / (double)pointCount;
				position *= pointCount;
				if (position > 1)
				{
					position = 1;
				}
				else if (position < 0)
				{
					position = 0;
				}
			}
			return position;
		}

		/// <summary>
		/// Computes the series are changed.
		/// </summary>
		public void SeriesChanged()
		{
		}

		private double applyEasing(double t, Easing easing)
		{
			return EasingFunctions.Apply(t, easing);
		}
		#endregion

		#region Stop
		/// <summary>
		/// Stops animation.
		/// </summary>
		public void StopAnimation()
		{
			this._state.CaptureAll(this._chart);
		}
		#endregion

		#region GetSeries
		/// <summary>
		/// Gets the visible series in animation.
		/// </summary>
		/// <returns>The visible series.</returns>
		public ISeries[] GetSeries()
		{
			// While series have been removed, the snapshot set is returned so that removed series
			// are still drawn.
			if (this._state.TrackedCount > 0 && this._chart.Series.Count < this._state.TrackedCount)
			{
				return this._state.GetTrackedSeries();
			}

			return this._chart.Series.ToArray();
		}
		#endregion
	}
}

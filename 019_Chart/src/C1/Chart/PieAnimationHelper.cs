using System;
using System.ComponentModel;
using System.Linq;


namespace C1.Chart
{
	/// <summary>
	/// Provides methods for implementing animation in pie charts.
	/// </summary>
	[EditorBrowsable(EditorBrowsableState.Never)]
	public class PieAnimationHelper : AnimationHelperBase
	{
		#region Constructor
		private IAnimatedPieChart _chart;
		/// <summary>
		/// Initializes a new instance of the <see cref="PieAnimationHelper"/> class.
		/// </summary>
		/// <param name="chart">The chart.</param>
		public PieAnimationHelper(IAnimatedPieChart chart)
		{
			this._chart = chart;
		}
		#endregion

		#region Public Properties
		private double _positionLoad = 1.0;
		private double _positionUpdate = 1.0;
		/// <summary>
		/// Values from the last StopAnimation. Null means the next animation is a load rather than
		/// an update.
		/// </summary>
		private double[] _oldValues;
		private object _datasource;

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

		private PieAnimationOptions _loadOptions = new PieAnimationOptions();
		/// <summary>
		/// Gets or sets animation options for chart load animation.
		/// </summary>
		public PieAnimationOptions LoadOptions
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
		#endregion

		#region Public Methods

		#region Animation
		/// <summary>
		/// Occurs when animation is used for values update.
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
			PositionLoad = 0;
			PositionUpdate = 0;

			// A different data source object resets the old values, so the new data loads instead
			// of morphing.
			if (_chart.DataSource != _datasource)
			{
				_oldValues = null;
				_datasource = _chart.DataSource;
			}
		}

		/// <summary>
		/// Processes a new animation step.
		/// </summary>
		public bool Tick()
		{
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
			// Kept as the starting shares for the next update animation.
			this._oldValues = _chart.GetValues();
		}
		#endregion

		#region Load
		/// <summary>
		/// Transforms the properties of the pie slice during the animation process.
		/// </summary>
		/// <param name="slice">The slice to tranform.</param>
		public void Transform(PieSlice slice)
		{
			// The load runs only when there are no previous values. With the Points type, each
			// slice starts after the slices before it.
			if (_oldValues == null && (this.Settings & AnimationSettings.Load) != 0)
			{
				if (this._chart.GetValues() != null)
				{
					double position = this.validatePositionByPoints(PositionLoad, slice.PointIndex, this._chart.GetValues().Length, LoadOptions);
					position = this.applyEasing(position, LoadOptions.Easing);
					// The attribute flags combine. Each selected attribute is scaled by the eased
					// position.
					if ((LoadOptions.Attributes & SliceAttribute.Radius) != 0)
					{
						slice.Radius *= position;
						slice.InnerRadius *= position;
					}
					if ((LoadOptions.Attributes & SliceAttribute.Sweep) != 0)
					{
						slice.Sweep *= position;
					}
					if ((LoadOptions.Attributes & SliceAttribute.Angle) != 0)
					{
						slice.Angle *= position;
					}
				}
			}
		}
		#endregion

		#region Update
		/// <summary>
		/// Transforms values according to the animation position.
		/// </summary>
		/// <param name="values">The values to transform.</param>
		public double[] TransformValues(double[] values)
		{
			// Morphs each slice's share of the total, not its raw value. The outputs always sum to
			// 1 when neither total is zero. For example, old [1, 3] and new [2, 2] at eased 0.5
			// give 0.375 and 0.625.
			if (values != null && values.Length != 0 && _oldValues != null && (this.Settings & AnimationSettings.Update) != 0)
			{
				// Holds the longer length. A slice missing on either side counts as 0, so added
				// slices grow from nothing and removed slices shrink to nothing.
				int min = Math.Max(values.Length, _oldValues.Length);
				double[] output = new double[min];
				double total = values.Sum();
				double total_ = _oldValues.Sum();
				for (int i = 0; i < min; i++)
				{
					double position = this.validatePositionByPoints(PositionUpdate, i, min, UpdateOptions);
					position = this.applyEasing(position, UpdateOptions.Easing);
					double p = (i < _oldValues.Length ? _oldValues[i] : 0) / total_;
					double p_ = (i < values.Length ? values[i] : 0) / total;
					output[i] = p_ + (1.0 - position) * (p - p_);
				}

				return output;
			}

			return values;
		}
		#endregion

		#endregion
	}
}

using System;
using System.ComponentModel;


namespace C1.Chart
{
	/// <summary>
	/// Represents animation options.
	/// </summary>
	[TypeConverterAttribute(typeof(ExpandableObjectConverter))]
	public class AnimationOptions : INotifyPropertyChanged
	{
		/// <summary>
		/// Occurs when property changed.
		/// </summary>
		public event PropertyChangedEventHandler PropertyChanged;

		/// <summary>
		/// Gets or sets the target frame per second. The default value is 60 FPS.
		/// </summary>
		public static int FPS
		{
			get
			{
				return _fps;
			}

			set
			{
				_fps = value;
			}
		}

		/// <summary>
		/// Static, so it is shared by every options instance. Interval uses integer division, so 60
		/// gives 16 ms.
		/// </summary>
		private static int _fps = 60;

		private int _duration = 400;
		/// <summary>
		/// Gets or sets the animation duration, in milliseconds. The default value is 400.
		/// </summary>
		public int Duration
		{
			get { return _duration; }
			set
			{
				// PropertyChanged is raised only on an actual change.
				if (_duration != value)
				{
					_duration = value;
					this.OnPropertyChanged("Duration");
				}
			}
		}

		private Easing _easing;
		/// <summary>
		/// Gets or sets the easings of the animation.
		/// </summary>
		public Easing Easing
		{
			get { return _easing; }
			set
			{
				if (_easing != value)
				{
					_easing = value;
					this.OnPropertyChanged("Easing");
				}
			}
		}

		private AnimationType _type;
		/// <summary>
		/// Gets or sets animation type.
		/// </summary>
		public AnimationType Type
		{
			get { return _type; }
			set
			{
				if (_type != value)
				{
					_type = value;
					this.OnPropertyChanged("Type");
				}
			}
		}

		/// <summary>
		/// Gets the time distance between new animation interval.
		/// </summary>
		internal double Progress
		{
			get
			{
				// The fraction of the animation covered per tick, capped at 1. For example, 16 /
				// 400 = 0.04. A zero Duration gives infinity, which is capped to 1, so the
				// animation ends in one tick.
				double val = (double)Interval / Duration;
				if (val > 1)
					return 1;

				return val;
			}
		}

		/// <summary>
		/// Gets the milliseconds distance between new animation frame.
		/// </summary>
		[EditorBrowsable(EditorBrowsableState.Never)]
		public static int Interval
		{
			get
			{
				return 1000 / FPS;
			}
		}

		/// <summary>
		/// Raises the <see cref="PropertyChanged"/> event.
		/// </summary>
		/// <param name="propertyName">The name of the property that changed.</param>
		protected void OnPropertyChanged(string propertyName)
		{
			if (this.PropertyChanged != null)
			{
				this.PropertyChanged(this, new PropertyChangedEventArgs(propertyName));
			}
		}
	}

	/// <summary>
	/// Represents load animation options.
	/// </summary>
	public class AnimationLoadOptions : AnimationOptions
	{
		/// <summary>
		/// Load animations move along Y unless set otherwise.
		/// </summary>
		private AnimationDirection _direction = AnimationDirection.Y;

		/// <summary>
		/// Gets or sets animation direction.
		/// </summary>
		public AnimationDirection Direction
		{
			get { return _direction; }
			set
			{
				if (_direction != value)
				{
					_direction = value;
					this.OnPropertyChanged("Direction");
				}
			}
		}
	}

	/// <summary>
	/// Represents animation options.
	/// </summary>
	public class PieAnimationOptions : AnimationOptions
	{
		/// <summary>
		/// Slices grow in radius unless set otherwise.
		/// </summary>
		private SliceAttribute _attribute = SliceAttribute.Radius;
		/// <summary>
		/// Gets or sets the modified slice attributes during animation.
		/// </summary>
		public SliceAttribute Attributes
		{
			get { return _attribute; }
			set
			{
				if (_attribute != value)
				{
					_attribute = value;
					this.OnPropertyChanged("Attributes");
				}
			}
		}
	}
}

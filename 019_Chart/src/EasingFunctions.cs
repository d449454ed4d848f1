/*
 * Maps an animation position onto an eased progress value for the chart animation helpers. Apply
 * picks one of the static curve functions by the Easing value, and each curve takes t (the callers
 * keep it between 0 and 1) and returns the value to scale a move by. The Back, Elastic and Swing
 * curves can go below 0 or above 1, which makes points overshoot.
 */
using System;
using System.Linq;
using C1.Chart;

internal class EasingFunctions
{
	public static double Apply(double pos, Easing easing)
	{
		// Any Easing value without a case falls to the default and returns pos unchanged, the same
		// as Linear.
		switch (easing)
		{
			case Easing.Linear:
				return Linear(pos);
			case Easing.Swing:
				return Swing(pos);
			case Easing.ExpIn:
				return ExpoEaseIn(pos);
			case Easing.ExpOut:
				return ExpoEaseOut(pos);
			case Easing.ExpInOut:
				return ExpoEaseInOut(pos);
			case Easing.BackIn:
				return BackEaseIn(pos);
			case Easing.BackOut:
				return BackEaseOut(pos);
			case Easing.BackInOut:
				return BackEaseInOut(pos);
			case Easing.BounceIn:
				return BounceEaseIn(pos);
			case Easing.BounceOut:
				return BounceEaseOut(pos);
			case Easing.BounceInOut:
				return BounceEaseInOut(pos);
			case Easing.CircleIn:
				return CircEaseIn(pos);
			case Easing.CircleOut:
				return CircEaseOut(pos);
			case Easing.CircleInOut:
				return CircEaseInOut(pos);
			case Easing.CubicIn:
				return CubicEaseIn(pos);
			case Easing.CubicOut:
				return CubicEaseOut(pos);
			case Easing.CubicInOut:
				return CubicEaseInOut(pos);
			case Easing.ElasticIn:
				return ElasticEaseIn(pos);
			case Easing.ElasticOut:
				return ElasticEaseOut(pos);
			case Easing.ElasticInOut:
				return ElasticEaseInOut(pos);
			default:
				return pos;
		}
	}

	// Easing functions definition
	static double Linear(double t)
	{
		return t;
	}

	static double ExpoEaseIn(double t)
	{
		// This never returns exactly 0: t = 0 gives 2^-10, about 0.00098. t = 1 gives 1.
		return Math.Pow(2, 10 * t - 10);
	}
	static double ExpoEaseOut(double t)
	{
		return 1 - Math.Pow(2, -10 * t);
	}
	static double ExpoEaseInOut(double t)
	{
		var t_ = t * 2;
		// Doubling t runs the ease-in curve over the first half and a mirrored one over the
		// second, then halves the result. For example, t = 0.5 gives t_ = 1 and a result of 0.5.
		return (t_ <= 1 ? Math.Pow(2, 10 * t_ - 10) : 2 - Math.Pow(2, 10 - 10 * t_)) / 2;
	}
	static double BackEaseIn(double t, double overshoot = 1.70158)
	{
		// This dips below zero early on. For example, t = 0.5 gives 0.25 * (1.35079 - 1.70158),
		// about -0.088.
		return t * t * ((overshoot + 1) * t - overshoot);
	}
	static double BackEaseOut(double t, double overshoot = 1.70158)
	{
		// The pre-decrement shifts t to t - 1 before any use, so t = 1 yields exactly 1.
		return --t * t * ((overshoot + 1) * t + overshoot) + 1;
	}
	static double BackEaseInOut(double t, double overshoot = 1.70158)
	{
		return ((t *= 2) < 1 ? (t * t * ((overshoot + 1) * t - overshoot)) : ((t -= 2) * t * ((overshoot + 1) * t + overshoot) + 2)) / 2;
	}
	static double BounceEaseIn(double t)
	{
		return 1 - BounceEaseOut(1 - t);
	}
	static double BounceEaseOut(double t)
	{
		// M1 * B1 * B1 is 1, so the first parabola reaches 1 at t = B1. Each later branch is a
		// parabola that drops to B4, B7 or B9 at B2, B5 or B8.
		if (t < B1)
		{
			return M1 * t * t;
		}
		else if (t < B3)
		{
			return M1 * (t -= B2) * t + B4;
		}
		else if (t < B6)
		{
			return M1 * (t -= B5) * t + B7;
		}
		else
		{
			return M1 * (t -= B8) * t + B9;
		}
	}
	static double BounceEaseInOut(double t)
	{
		double t_ = t * 2;
		// The branch tests the original t, while t_ carries the doubled value into each half.
		return (t <= 0.5 ? 1 - BounceEaseOut(1 - t_) : BounceEaseOut(t_ - 1) + 1) / 2;
	}

	static double CircEaseIn(double t)
	{
		// Math.Sqrt returns NaN once |t| exceeds 1.
		return 1 - Math.Sqrt(1 - t * t);
	}
	static double CircEaseOut(double t)
	{
		return Math.Sqrt(1 - --t * t);
	}
	static double CircEaseInOut(double t)
	{
		return ((t *= 2) <= 1 ?
				1 - Math.Sqrt(1 - t * t) :
				Math.Sqrt(1 - (t -= 2) * t) + 1) / 2;
	}
	static double CubicEaseIn(double t)
	{
		return t * t * t;
	}
	static double CubicEaseOut(double t)
	{
		return --t * t * t + 1;
	}
	static double CubicEaseInOut(double t)
	{
		return ((t *= 2) <= 1 ?
				t * t * t :
				(t -= 2) * t * t + 2) / 2;
	}
	static double ElasticEaseIn(double t, double amplitude = 1, double period = .3, double k = 2 * Math.PI)
	{
		// Amplitude is raised to at least 1, and period is divided by k. With the defaults, s is
		// π/2 * 0.3 / 2π = 0.075.
		var s = Math.Asin(1 / (amplitude = Math.Max(1, amplitude))) * (period = period / k);
		// The decrement makes t = 1 give 2^0 * sin(s / period) = sin(π/2) = 1.
		return amplitude * Math.Pow(2, 10 * --t) * Math.Sin((s - t) / period);
	}
	static double ElasticEaseOut(double t, double amplitude = 1, double period = .3, double k = 2 * Math.PI)
	{
		var s = Math.Asin(1 / (amplitude = Math.Max(1, amplitude))) * (period = period / k);
		return 1 - (amplitude) * Math.Pow(2, -10 * t) * Math.Sin((t + s) / period);
	}
	static double ElasticEaseInOut(double t, double amplitude = 1, double period = .3, double k = 2 * Math.PI)
	{
		var s = Math.Asin(1 / (amplitude = Math.Max(1, amplitude))) * (period = period / k);
		return ((t = 2 * t - 1) < 0 ?
				amplitude * Math.Pow(2, 10 * t) * Math.Sin((s - t) / period) :
				2 - amplitude * Math.Pow(2, -10 * t) * Math.Sin((s + t) / period)) / 2;
	}

	static double Swing(double t)
	{
		var overshoot = 1.70158;
		// Dividing by 0.5 doubles t. Each branch then scales overshoot by 1.525 before using it.
		if ((t /= .5) < 1)
		{
			return .5 * (t * t * (((overshoot *= (1.525)) + 1) * t - overshoot));
		}

		return .5 * ((t -= 2) * t * (((overshoot *= (1.525)) + 1) * t + overshoot) + 2);
	}

	static double B1 = 0.36363636363636365;
	static double B2 = 0.5454545454545454;
	static double B3 = 0.7272727272727273;
	static double B4 = 0.75;
	static double B5 = 0.8181818181818182;
	static double B6 = 0.9090909090909091;
	static double B7 = 0.9375;
	static double B8 = 0.9545454545454546;
	static double B9 = 0.984375;
	static double M1 = 1 / B1 / B1;
}

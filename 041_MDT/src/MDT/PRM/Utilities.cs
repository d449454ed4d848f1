using System;
using System.Runtime.InteropServices;

namespace MDT.PRM.Utilities
{
    /// <summary>
    /// A series the evaluator derived once from a model part's data and keeps for later
    /// evaluations (an hourly profile, one value an hour of the year).
    /// </summary>
    public sealed class CachedSeries
    {
        private readonly double[] _values;

        public CachedSeries(double[] values)
        {
            _values = values ?? new double[0];
        }

        /// <summary>The values, one an hour.</summary>
        public double[] Values { get { return _values; } }

        public int Count { get { return _values.Length; } }
    }

    /// <summary>
    /// A value the evaluator derived once from a model part's data and keeps for later
    /// evaluations: an hourly profile with the rating it is relative to.
    /// </summary>
    public sealed class CachedValue
    {
        private readonly double[] _profile;
        private readonly double _rating;

        public CachedValue(double[] profile, double rating)
        {
            _profile = profile ?? new double[0];
            _rating = rating;
        }

        /// <summary>The hourly profile.</summary>
        public double[] Profile { get { return _profile; } }

        /// <summary>The rating the profile is relative to.</summary>
        public double Rating { get { return _rating; } }
    }

    /// <summary>
    /// A fixed value of a statistic (its first 8 bytes hold the value, as the native type does).
    /// </summary>
    [StructLayout(LayoutKind.Sequential)]
    public struct @fixed
    {
        public double value;
    }

    /// <summary>
    /// The evaluator's hold on the native side of a model part: its own copy of the part's
    /// shared handle, so the engine object stays alive while the map holds it. Released when
    /// disposed or collected.
    /// </summary>
    public abstract unsafe class PartHandle<T> : IDisposable where T : unmanaged
    {
        private T* _value;

        protected PartHandle(T* value)
        {
            // Every part handle has the layout of a site handle: object pointer, count block.
            _value = (T*)Module1.@new((ulong)sizeof(T));
            Module1.CopySiteHandle((NativeLayouts.NativeSiteStruct*)_value, (NativeLayouts.NativeSiteStruct*)value);
        }

        /// <summary>The held handle (null once released).</summary>
        public T* Value { get { return _value; } }

        private void Release()
        {
            T* v = _value;
            _value = null;
            if (v != null)
            {
                Module1.DestroySiteHandle((NativeLayouts.NativeSiteStruct*)v);
                Module1.delete(v, (ulong)sizeof(T));
            }
        }

        public void Dispose()
        {
            Release();
            GC.SuppressFinalize(this);
        }

        ~PartHandle()
        {
            Release();
        }
    }

    public sealed unsafe class GridHandle : PartHandle<NativeLayouts.NativeGridStruct> { public GridHandle(NativeLayouts.NativeGridStruct* v) : base(v) { } }
    public sealed unsafe class BusHandle : PartHandle<NativeLayouts.NativeBusStruct> { public BusHandle(NativeLayouts.NativeBusStruct* v) : base(v) { } }
    public sealed unsafe class LineHandle : PartHandle<NativeLayouts.NativeLineStruct> { public LineHandle(NativeLayouts.NativeLineStruct* v) : base(v) { } }
    public sealed unsafe class SwitchHandle : PartHandle<NativeLayouts.NativeSwitchStruct> { public SwitchHandle(NativeLayouts.NativeSwitchStruct* v) : base(v) { } }
    public sealed unsafe class TransformerHandle : PartHandle<NativeLayouts.NativeTransformerStruct> { public TransformerHandle(NativeLayouts.NativeTransformerStruct* v) : base(v) { } }
    public sealed unsafe class PathHandle : PartHandle<NativeLayouts.NativePathStruct> { public PathHandle(NativeLayouts.NativePathStruct* v) : base(v) { } }
    public sealed unsafe class BatteryHandle : PartHandle<NativeLayouts.NativeBatteryStruct> { public BatteryHandle(NativeLayouts.NativeBatteryStruct* v) : base(v) { } }
    public sealed unsafe class UpsHandle : PartHandle<NativeLayouts.NativeUpsStruct> { public UpsHandle(NativeLayouts.NativeUpsStruct* v) : base(v) { } }
    public sealed unsafe class InverterHandle : PartHandle<NativeLayouts.NativeInverterStruct> { public InverterHandle(NativeLayouts.NativeInverterStruct* v) : base(v) { } }
    public sealed unsafe class LoadSectionHandle : PartHandle<NativeLayouts.NativeLoadSectionStruct> { public LoadSectionHandle(NativeLayouts.NativeLoadSectionStruct* v) : base(v) { } }
    public sealed unsafe class ThermalLoadHandle : PartHandle<NativeLayouts.NativeThermalLoadStruct> { public ThermalLoadHandle(NativeLayouts.NativeThermalLoadStruct* v) : base(v) { } }
    public sealed unsafe class DieselGeneratorHandle : PartHandle<NativeLayouts.NativeDieselGeneratorStruct> { public DieselGeneratorHandle(NativeLayouts.NativeDieselGeneratorStruct* v) : base(v) { } }
    public sealed unsafe class DieselTankHandle : PartHandle<NativeLayouts.NativeDieselTankStruct> { public DieselTankHandle(NativeLayouts.NativeDieselTankStruct* v) : base(v) { } }
    public sealed unsafe class NaturalGasGeneratorHandle : PartHandle<NativeLayouts.NativeNaturalGasGeneratorStruct> { public NaturalGasGeneratorHandle(NativeLayouts.NativeNaturalGasGeneratorStruct* v) : base(v) { } }
    public sealed unsafe class SolarGeneratorHandle : PartHandle<NativeLayouts.NativeSolarGeneratorStruct> { public SolarGeneratorHandle(NativeLayouts.NativeSolarGeneratorStruct* v) : base(v) { } }
    public sealed unsafe class WindGeneratorHandle : PartHandle<NativeLayouts.NativeWindGeneratorStruct> { public WindGeneratorHandle(NativeLayouts.NativeWindGeneratorStruct* v) : base(v) { } }
    public sealed unsafe class HydroGeneratorHandle : PartHandle<NativeLayouts.NativeHydroGeneratorStruct> { public HydroGeneratorHandle(NativeLayouts.NativeHydroGeneratorStruct* v) : base(v) { } }
}

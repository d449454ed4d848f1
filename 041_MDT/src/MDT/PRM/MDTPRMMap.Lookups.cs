/*
 * Each Find method maps one kind of model part to the native struct pointer held in its handle, by
 * looking the part up in the dictionary passed in. It returns null when that dictionary is null,
 * the part is null, or the part has no entry. The Find methods keep no state. Only the
 * failure-mode pair shares a field: _fmMap, keyed by the native pointer's address as a ulong,
 * which goes from a native failure mode back to its managed one.
 */
using System.Collections.Generic;

namespace MDT.PRM
{
	/// <summary>
	/// The lookups of the map: each finds the native side a model part is mapped to, or null
	/// when its map was never made or holds no entry for the part. The native failure modes are
	/// mapped back to the managed failure modes they were made from, keyed by their address.
	/// </summary>
	public partial class MDTPRMMap
	{
		/// <summary>
		/// Casting key to object makes the null test a plain reference check, so any == operator
		/// the model type defines is not used.
		/// </summary>
		private unsafe static NativeLayouts.NativeGridStruct* FindNativeGrid(Microgrid key, Dictionary<Microgrid, Utilities.GridHandle> map)
		{
			Utilities.GridHandle handle;
			// Map and key are both tested before TryGetValue. A null map would throw
			// NullReferenceException, and a null key would make Dictionary throw
			// ArgumentNullException.
			if (map == null || (object)key == null || !map.TryGetValue(key, out handle)) return null;
			// The handle's Value is returned as stored. Whether that pointer is itself null is not
			// checked here.
			return handle.Value;
		}

		/// <summary>
		/// Same guards and lookup as FindNativeGrid, for buses. Every Find method below follows
		/// this one pattern and differs only in its key, handle and struct types.
		/// </summary>
		private unsafe static NativeLayouts.NativeBusStruct* FindNativeBus(Node key, Dictionary<Node, Utilities.BusHandle> map)
		{
			Utilities.BusHandle handle;
			if (map == null || (object)key == null || !map.TryGetValue(key, out handle)) return null;
			return handle.Value;
		}

		private unsafe static NativeLayouts.NativeLineStruct* FindNativeLine(Line key, Dictionary<Line, Utilities.LineHandle> map)
		{
			Utilities.LineHandle handle;
			if (map == null || (object)key == null || !map.TryGetValue(key, out handle)) return null;
			return handle.Value;
		}

		private unsafe static NativeLayouts.NativeSwitchStruct* FindNativeSwitch(Switch key, Dictionary<Switch, Utilities.SwitchHandle> map)
		{
			Utilities.SwitchHandle handle;
			if (map == null || (object)key == null || !map.TryGetValue(key, out handle)) return null;
			return handle.Value;
		}

		private unsafe static NativeLayouts.NativeTransformerStruct* FindNativeTransformer(Transformer key, Dictionary<Transformer, Utilities.TransformerHandle> map)
		{
			Utilities.TransformerHandle handle;
			if (map == null || (object)key == null || !map.TryGetValue(key, out handle)) return null;
			return handle.Value;
		}

		private unsafe static NativeLayouts.NativePathStruct* FindNativePath(Path key, Dictionary<Path, Utilities.PathHandle> map)
		{
			Utilities.PathHandle handle;
			if (map == null || (object)key == null || !map.TryGetValue(key, out handle)) return null;
			return handle.Value;
		}

		private unsafe static NativeLayouts.NativeBatteryStruct* FindNativeBattery(Battery key, Dictionary<Battery, Utilities.BatteryHandle> map)
		{
			Utilities.BatteryHandle handle;
			if (map == null || (object)key == null || !map.TryGetValue(key, out handle)) return null;
			return handle.Value;
		}

		private unsafe static NativeLayouts.NativeUpsStruct* FindNativeUps(UninterruptiblePowerSupply key, Dictionary<UninterruptiblePowerSupply, Utilities.UpsHandle> map)
		{
			Utilities.UpsHandle handle;
			if (map == null || (object)key == null || !map.TryGetValue(key, out handle)) return null;
			return handle.Value;
		}

		private unsafe static NativeLayouts.NativeInverterStruct* FindNativeInverter(Inverter key, Dictionary<Inverter, Utilities.InverterHandle> map)
		{
			Utilities.InverterHandle handle;
			if (map == null || (object)key == null || !map.TryGetValue(key, out handle)) return null;
			return handle.Value;
		}

		private unsafe static NativeLayouts.NativeLoadSectionStruct* FindNativeLoadSection(LoadSection key, Dictionary<LoadSection, Utilities.LoadSectionHandle> map)
		{
			Utilities.LoadSectionHandle handle;
			if (map == null || (object)key == null || !map.TryGetValue(key, out handle)) return null;
			return handle.Value;
		}

		private unsafe static NativeLayouts.NativeThermalLoadStruct* FindNativeThermalLoad(ThermalLoad key, Dictionary<ThermalLoad, Utilities.ThermalLoadHandle> map)
		{
			Utilities.ThermalLoadHandle handle;
			if (map == null || (object)key == null || !map.TryGetValue(key, out handle)) return null;
			return handle.Value;
		}

		/// <summary>
		/// Diesel generator and diesel tank parts are kept in separate dictionaries with separate
		/// handle types, so a part must be looked up with its own method.
		/// </summary>
		private unsafe static NativeLayouts.NativeDieselGeneratorStruct* FindNativeDieselGenerator(DieselGenerator key, Dictionary<DieselGenerator, Utilities.DieselGeneratorHandle> map)
		{
			Utilities.DieselGeneratorHandle handle;
			if (map == null || (object)key == null || !map.TryGetValue(key, out handle)) return null;
			return handle.Value;
		}

		private unsafe static NativeLayouts.NativeDieselTankStruct* FindNativeDieselTank(DieselTank key, Dictionary<DieselTank, Utilities.DieselTankHandle> map)
		{
			Utilities.DieselTankHandle handle;
			if (map == null || (object)key == null || !map.TryGetValue(key, out handle)) return null;
			return handle.Value;
		}

		private unsafe static NativeLayouts.NativeNaturalGasGeneratorStruct* FindNativeNaturalGasGenerator(NaturalGasGenerator key, Dictionary<NaturalGasGenerator, Utilities.NaturalGasGeneratorHandle> map)
		{
			Utilities.NaturalGasGeneratorHandle handle;
			if (map == null || (object)key == null || !map.TryGetValue(key, out handle)) return null;
			return handle.Value;
		}

		private unsafe static NativeLayouts.NativeSolarGeneratorStruct* FindNativeSolarGenerator(SolarGenerator key, Dictionary<SolarGenerator, Utilities.SolarGeneratorHandle> map)
		{
			Utilities.SolarGeneratorHandle handle;
			if (map == null || (object)key == null || !map.TryGetValue(key, out handle)) return null;
			return handle.Value;
		}

		private unsafe static NativeLayouts.NativeWindGeneratorStruct* FindNativeWindGenerator(WindGenerator key, Dictionary<WindGenerator, Utilities.WindGeneratorHandle> map)
		{
			Utilities.WindGeneratorHandle handle;
			if (map == null || (object)key == null || !map.TryGetValue(key, out handle)) return null;
			return handle.Value;
		}

		private unsafe static NativeLayouts.NativeHydroGeneratorStruct* FindNativeHydroGenerator(HydroGenerator key, Dictionary<HydroGenerator, Utilities.HydroGeneratorHandle> map)
		{
			Utilities.HydroGeneratorHandle handle;
			if (map == null || (object)key == null || !map.TryGetValue(key, out handle)) return null;
			return handle.Value;
		}

		/// <summary>
		/// A null native pointer converts to key 0 and is looked up like any other address.
		/// </summary>
		internal unsafe FailureMode get_ManagedFailureMode(global::PRM.FailureMode* nFm)
		{
			FailureMode fm;
			// Before the first non-null set, _fmMap is still null, so every lookup returns null.
			if (_fmMap == null || !_fmMap.TryGetValue((ulong)nFm, out fm)) return null;
			return fm;
		}

		internal unsafe void set_ManagedFailureMode(global::PRM.FailureMode* nFm, FailureMode fm)
		{
			// Passing a null managed failure mode clears the mapping for that address instead of
			// storing null.
			if ((object)fm == null)
			{
				// If the map was never created there is nothing to clear. Dictionary.Remove on an
				// absent key just returns false.
				if (_fmMap != null) _fmMap.Remove((ulong)nFm);
				return;
			}
			// The map is created lazily on the first real assignment, with room for 10 entries
			// before it grows.
			if (_fmMap == null) _fmMap = new Dictionary<ulong, FailureMode>(10);
			// The indexer overwrites any earlier mapping for the same address. For example,
			// setting A then B for one pointer leaves only B.
			_fmMap[(ulong)nFm] = fm;
		}
	}
}

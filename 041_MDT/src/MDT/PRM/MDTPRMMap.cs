/*
 * Keeps, for one site, the link between managed model objects and the native structures that stand
 * for them: grids, buses and nodes, lines, switches, transformers, paths, storage, loads, tanks
 * and generators. Each kind has its own dictionary, created on first use and keyed through
 * UniquelyIdentifiedComparer. A get_/set_ pair per kind hands the key and the right dictionary
 * either to a Find* lookup or to a Set* helper, which stores a new handle or removes the key
 * depending on Module1.HoldsEngineObject. The instance also owns one 16-byte native site block,
 * filled by Module1.CopySiteHandle in the constructors and in the NativeSite setter. destruct,
 * reached through Dispose, OnDispose and OnFinalize, releases that block and clears and nulls
 * every dictionary, and a repeated call does nothing more.
 */
using System;
using System.Collections.Generic;
using System.Runtime.ExceptionServices;
using System.Runtime.InteropServices;

namespace MDT.PRM
{
	public partial class MDTPRMMap : IDisposable
	{
		/// <summary>
		/// ManagedSite returns the Site given to a constructor. It has no setter, and destruct sets
		/// the field to null, so after Dispose it reads null.
		/// </summary>
		public Site ManagedSite
		{
			get
			{
				return _mSite;
			}
		}

		/// <summary>
		/// The getter hands out the owned block itself, not a copy. A caller holding that pointer
		/// must stop using it once the setter replaces the block or destruct deletes it.
		/// </summary>
		public unsafe NativeLayouts.NativeSiteStruct* NativeSite
		{
			get
			{
				return _nSite;
			}
			set
			{
				NativeLayouts.NativeSiteStruct* site;
				// The setter does not store value itself. _nSite takes what Module1.CopySiteHandle returns
				// for a freshly allocated 16-byte block. If that allocation yields null, _nSite
				// becomes null and destruct skips the native release.
				NativeLayouts.NativeSiteStruct* buffer = (NativeLayouts.NativeSiteStruct*)Module1.@new(16uL);
				if (buffer != null)
				{
					site = Module1.CopySiteHandle(buffer, value);
				}
				else
				{
					site = null;
				}
				// The new copy is built before the old block is released. Because of this order,
				// assigning NativeSite its own current value still works: CopySiteHandle reads
				// value while it points at live memory, and only afterwards is the old block
				// destroyed. Reversing the steps would copy from freed memory.
				NativeLayouts.NativeSiteStruct* previous = _nSite;
				_nSite = site;
				if (previous != null)
				{
					// _nSite already points at the new block at this point. If DestroySiteHandle
					// or delete throws, the instance still holds a usable site and only the old
					// block is affected.
					Module1.DestroySiteHandle(previous);
					Module1.delete(previous, 16uL);
				}
				// GC.KeepAlive keeps the instance reachable to the end of the setter, so a
				// finalizer that reaches destruct cannot run while the blocks are being swapped.
				GC.KeepAlive(this);
			}
		}

		/// <summary>
		/// RandomNumberGeneratorState is stored text with no checks. destruct does not touch it, so
		/// it keeps its last value after Dispose.
		/// </summary>
		public string RandomNumberGeneratorState
		{
			get
			{
				return _rngState;
			}
			set
			{
				_rngState = value;
			}
		}

		/// <summary>
		/// Each get_/set_ pair below follows one pattern. The getter passes the key and its
		/// dictionary to the matching Find* lookup. The setter passes the dictionary by ref to the
		/// matching Set* helper, so that helper can create the dictionary on first use. Until then
		/// the field is null when the getter runs.
		/// </summary>
		public unsafe NativeLayouts.NativeGridStruct* get_NativeGrid(Microgrid mappedTo)
		{
			return FindNativeGrid(mappedTo, _gMap);
		}

		/// <summary>
		/// The setter also unmaps. A pointer that Module1.HoldsEngineObject rejects removes
		/// mappedTo from _gMap instead of being stored.
		/// </summary>
		public unsafe void set_NativeGrid(Microgrid mappedTo, NativeLayouts.NativeGridStruct* ng)
		{
			SetGrid(mappedTo, ng, ref _gMap);
		}

		/// <summary>
		/// Buses and nodes share _nMap, and a Bus is used here as a Node key. A handle set through
		/// set_NativeBus is found by get_NativeNode for the same object, and the reverse also
		/// holds.
		/// </summary>
		public unsafe NativeLayouts.NativeBusStruct* get_NativeBus(Bus mappedTo)
		{
			return FindNativeBus(mappedTo, _nMap);
		}

		public unsafe void set_NativeBus(Bus mappedTo, NativeLayouts.NativeBusStruct* nb)
		{
			SetNode(mappedTo, nb, ref _nMap);
		}

		public unsafe NativeLayouts.NativeBusStruct* get_NativeNode(Node mappedTo)
		{
			return FindNativeBus(mappedTo, _nMap);
		}

		/// <summary>
		/// set_NativeNode writes through the same SetNode and _nMap as set_NativeBus. For a given
		/// key, the last call from either setter wins.
		/// </summary>
		public unsafe void set_NativeNode(Node mappedTo, NativeLayouts.NativeBusStruct* nb)
		{
			SetNode(mappedTo, nb, ref _nMap);
		}

		public unsafe NativeLayouts.NativeLineStruct* get_NativeLine(Line mappedTo)
		{
			return FindNativeLine(mappedTo, _lMap);
		}

		public unsafe void set_NativeLine(Line mappedTo, NativeLayouts.NativeLineStruct* nl)
		{
			SetLine(mappedTo, nl, ref _lMap);
		}

		public unsafe NativeLayouts.NativeSwitchStruct* get_NativeSwitch(Switch mappedTo)
		{
			return FindNativeSwitch(mappedTo, _swMap);
		}

		public unsafe void set_NativeSwitch(Switch mappedTo, NativeLayouts.NativeSwitchStruct* nsw)
		{
			SetSwitch(mappedTo, nsw, ref _swMap);
		}

		public unsafe NativeLayouts.NativeTransformerStruct* get_NativeTransformer(Transformer mappedTo)
		{
			return FindNativeTransformer(mappedTo, _tMap);
		}

		public unsafe void set_NativeTransformer(Transformer mappedTo, NativeLayouts.NativeTransformerStruct* nt)
		{
			SetTransformer(mappedTo, nt, ref _tMap);
		}

		/// <summary>
		/// Path entries can also be read and changed directly through PathMap, which returns _pMap
		/// itself.
		/// </summary>
		public unsafe NativeLayouts.NativePathStruct* get_NativePath(Path mappedTo)
		{
			return FindNativePath(mappedTo, _pMap);
		}

		public unsafe void set_NativePath(Path mappedTo, NativeLayouts.NativePathStruct* np)
		{
			SetPath(mappedTo, np, ref _pMap);
		}

		public unsafe NativeLayouts.NativeBatteryStruct* get_NativeBattery(Battery mappedTo)
		{
			return FindNativeBattery(mappedTo, _bMap);
		}

		public unsafe void set_NativeBattery(Battery mappedTo, NativeLayouts.NativeBatteryStruct* nb)
		{
			SetBattery(mappedTo, nb, ref _bMap);
		}

		/// <summary>
		/// UPS entries live only in _uMap. Mapping the same physical part as an inverter or battery
		/// needs its own call on that kind.
		/// </summary>
		public unsafe NativeLayouts.NativeUpsStruct* get_NativeUPS(UninterruptiblePowerSupply mappedTo)
		{
			return FindNativeUps(mappedTo, _uMap);
		}

		public unsafe void set_NativeUPS(UninterruptiblePowerSupply mappedTo, NativeLayouts.NativeUpsStruct* nb)
		{
			SetUps(mappedTo, nb, ref _uMap);
		}

		public unsafe NativeLayouts.NativeInverterStruct* get_NativeInverter(Inverter mappedTo)
		{
			return FindNativeInverter(mappedTo, _iMap);
		}

		public unsafe void set_NativeInverter(Inverter mappedTo, NativeLayouts.NativeInverterStruct* nb)
		{
			SetInverter(mappedTo, nb, ref _iMap);
		}

		public unsafe NativeLayouts.NativeLoadSectionStruct* get_NativeLoadSection(LoadSection mappedTo)
		{
			return FindNativeLoadSection(mappedTo, _lsMap);
		}

		public unsafe void set_NativeLoadSection(LoadSection mappedTo, NativeLayouts.NativeLoadSectionStruct* nls)
		{
			SetLoadSection(mappedTo, nls, ref _lsMap);
		}

		public unsafe NativeLayouts.NativeThermalLoadStruct* get_NativeThermalLoad(ThermalLoad mappedTo)
		{
			return FindNativeThermalLoad(mappedTo, _tlMap);
		}

		public unsafe void set_NativeThermalLoad(ThermalLoad mappedTo, NativeLayouts.NativeThermalLoadStruct* nls)
		{
			SetThermalLoad(mappedTo, nls, ref _tlMap);
		}

		/// <summary>
		/// Diesel generators and diesel tanks have separate dictionaries, _dMap and _dtMap. Setting
		/// one never changes the other.
		/// </summary>
		public unsafe NativeLayouts.NativeDieselGeneratorStruct* get_NativeDieselGenerator(DieselGenerator mappedTo)
		{
			return FindNativeDieselGenerator(mappedTo, _dMap);
		}

		public unsafe void set_NativeDieselGenerator(DieselGenerator mappedTo, NativeLayouts.NativeDieselGeneratorStruct* ngen)
		{
			SetDieselGenerator(mappedTo, ngen, ref _dMap);
		}

		public unsafe NativeLayouts.NativeDieselTankStruct* get_NativeDieselTank(DieselTank mappedTo)
		{
			return FindNativeDieselTank(mappedTo, _dtMap);
		}

		public unsafe void set_NativeDieselTank(DieselTank mappedTo, NativeLayouts.NativeDieselTankStruct* ngen)
		{
			SetDieselTank(mappedTo, ngen, ref _dtMap);
		}

		public unsafe NativeLayouts.NativeNaturalGasGeneratorStruct* get_NativeNaturalGasGenerator(NaturalGasGenerator mappedTo)
		{
			return FindNativeNaturalGasGenerator(mappedTo, _ngMap);
		}

		public unsafe void set_NativeNaturalGasGenerator(NaturalGasGenerator mappedTo, NativeLayouts.NativeNaturalGasGeneratorStruct* ngen)
		{
			SetNaturalGasGenerator(mappedTo, ngen, ref _ngMap);
		}

		public unsafe NativeLayouts.NativeSolarGeneratorStruct* get_NativeSolarGenerator(SolarGenerator mappedTo)
		{
			return FindNativeSolarGenerator(mappedTo, _sMap);
		}

		public unsafe void set_NativeSolarGenerator(SolarGenerator mappedTo, NativeLayouts.NativeSolarGeneratorStruct* ngen)
		{
			SetSolarGenerator(mappedTo, ngen, ref _sMap);
		}

		public unsafe NativeLayouts.NativeWindGeneratorStruct* get_NativeWindGenerator(WindGenerator mappedTo)
		{
			return FindNativeWindGenerator(mappedTo, _wMap);
		}

		public unsafe void set_NativeWindGenerator(WindGenerator mappedTo, NativeLayouts.NativeWindGeneratorStruct* ngen)
		{
			SetWindGenerator(mappedTo, ngen, ref _wMap);
		}

		/// <summary>
		/// When adding another kind, it needs a field, EnsureMap, Set* and ClearMap overloads, a
		/// Find* lookup and a ClearMap call in destruct. Without that last call, its dictionary
		/// survives destruct.
		/// </summary>
		public unsafe NativeLayouts.NativeHydroGeneratorStruct* get_NativeHydroGenerator(HydroGenerator mappedTo)
		{
			return FindNativeHydroGenerator(mappedTo, _hMap);
		}

		public unsafe void set_NativeHydroGenerator(HydroGenerator mappedTo, NativeLayouts.NativeHydroGeneratorStruct* ngen)
		{
			SetHydroGenerator(mappedTo, ngen, ref _hMap);
		}

		/// <summary>
		/// This returns the live path dictionary, not a copy. It is null before the first path is
		/// set and again after destruct. Entries added through it skip the Module1.HoldsEngineObject check that
		/// SetPath applies.
		/// </summary>
		internal Dictionary<Path, Utilities.PathHandle> PathMap
		{
			get
			{
				return _pMap;
			}
		}

		/// <summary>
		/// A dictionary is created only when the field is still null, with an initial capacity of
		/// 10 and UniquelyIdentifiedComparer as the key comparer. Keys match by that comparer's
		/// Equals and GetHashCode rather than the key type's own, so two objects it treats as equal
		/// share one entry. The capacity of 10 is only a starting size, and the dictionary grows
		/// past it.
		/// </summary>
		private static void EnsureMap(ref Dictionary<Microgrid, Utilities.GridHandle> map)
		{
			if (map == null)
			{
				map = new Dictionary<Microgrid, Utilities.GridHandle>(10, Common.Identified.UniquelyIdentifiedComparer<Microgrid>.INSTANCE);
			}
		}

		private static void EnsureMap(ref Dictionary<Node, Utilities.BusHandle> map)
		{
			if (map == null)
			{
				map = new Dictionary<Node, Utilities.BusHandle>(10, Common.Identified.UniquelyIdentifiedComparer<Node>.INSTANCE);
			}
		}

		private static void EnsureMap(ref Dictionary<Line, Utilities.LineHandle> map)
		{
			if (map == null)
			{
				map = new Dictionary<Line, Utilities.LineHandle>(10, Common.Identified.UniquelyIdentifiedComparer<Line>.INSTANCE);
			}
		}

		private static void EnsureMap(ref Dictionary<Switch, Utilities.SwitchHandle> map)
		{
			if (map == null)
			{
				map = new Dictionary<Switch, Utilities.SwitchHandle>(10, Common.Identified.UniquelyIdentifiedComparer<Switch>.INSTANCE);
			}
		}

		private static void EnsureMap(ref Dictionary<Transformer, Utilities.TransformerHandle> map)
		{
			if (map == null)
			{
				map = new Dictionary<Transformer, Utilities.TransformerHandle>(10, Common.Identified.UniquelyIdentifiedComparer<Transformer>.INSTANCE);
			}
		}

		private static void EnsureMap(ref Dictionary<Path, Utilities.PathHandle> map)
		{
			if (map == null)
			{
				map = new Dictionary<Path, Utilities.PathHandle>(10, Common.Identified.UniquelyIdentifiedComparer<Path>.INSTANCE);
			}
		}

		private static void EnsureMap(ref Dictionary<Battery, Utilities.BatteryHandle> map)
		{
			if (map == null)
			{
				map = new Dictionary<Battery, Utilities.BatteryHandle>(10, Common.Identified.UniquelyIdentifiedComparer<Battery>.INSTANCE);
			}
		}

		private static void EnsureMap(ref Dictionary<UninterruptiblePowerSupply, Utilities.UpsHandle> map)
		{
			if (map == null)
			{
				map = new Dictionary<UninterruptiblePowerSupply, Utilities.UpsHandle>(10, Common.Identified.UniquelyIdentifiedComparer<UninterruptiblePowerSupply>.INSTANCE);
			}
		}

		private static void EnsureMap(ref Dictionary<Inverter, Utilities.InverterHandle> map)
		{
			if (map == null)
			{
				map = new Dictionary<Inverter, Utilities.InverterHandle>(10, Common.Identified.UniquelyIdentifiedComparer<Inverter>.INSTANCE);
			}
		}

		private static void EnsureMap(ref Dictionary<LoadSection, Utilities.LoadSectionHandle> map)
		{
			if (map == null)
			{
				map = new Dictionary<LoadSection, Utilities.LoadSectionHandle>(10, Common.Identified.UniquelyIdentifiedComparer<LoadSection>.INSTANCE);
			}
		}

		private static void EnsureMap(ref Dictionary<ThermalLoad, Utilities.ThermalLoadHandle> map)
		{
			if (map == null)
			{
				map = new Dictionary<ThermalLoad, Utilities.ThermalLoadHandle>(10, Common.Identified.UniquelyIdentifiedComparer<ThermalLoad>.INSTANCE);
			}
		}

		private static void EnsureMap(ref Dictionary<DieselGenerator, Utilities.DieselGeneratorHandle> map)
		{
			if (map == null)
			{
				map = new Dictionary<DieselGenerator, Utilities.DieselGeneratorHandle>(10, Common.Identified.UniquelyIdentifiedComparer<DieselGenerator>.INSTANCE);
			}
		}

		private static void EnsureMap(ref Dictionary<DieselTank, Utilities.DieselTankHandle> map)
		{
			if (map == null)
			{
				map = new Dictionary<DieselTank, Utilities.DieselTankHandle>(10, Common.Identified.UniquelyIdentifiedComparer<DieselTank>.INSTANCE);
			}
		}

		private static void EnsureMap(ref Dictionary<NaturalGasGenerator, Utilities.NaturalGasGeneratorHandle> map)
		{
			if (map == null)
			{
				map = new Dictionary<NaturalGasGenerator, Utilities.NaturalGasGeneratorHandle>(10, Common.Identified.UniquelyIdentifiedComparer<NaturalGasGenerator>.INSTANCE);
			}
		}

		private static void EnsureMap(ref Dictionary<SolarGenerator, Utilities.SolarGeneratorHandle> map)
		{
			if (map == null)
			{
				map = new Dictionary<SolarGenerator, Utilities.SolarGeneratorHandle>(10, Common.Identified.UniquelyIdentifiedComparer<SolarGenerator>.INSTANCE);
			}
		}

		private static void EnsureMap(ref Dictionary<WindGenerator, Utilities.WindGeneratorHandle> map)
		{
			if (map == null)
			{
				map = new Dictionary<WindGenerator, Utilities.WindGeneratorHandle>(10, Common.Identified.UniquelyIdentifiedComparer<WindGenerator>.INSTANCE);
			}
		}

		private static void EnsureMap(ref Dictionary<HydroGenerator, Utilities.HydroGeneratorHandle> map)
		{
			if (map == null)
			{
				map = new Dictionary<HydroGenerator, Utilities.HydroGeneratorHandle>(10, Common.Identified.UniquelyIdentifiedComparer<HydroGenerator>.INSTANCE);
			}
		}

		/// <summary>
		/// These overloads do the same with a capacity the caller chooses. An existing dictionary
		/// is left as it is, so initSize has no effect once the map exists. A negative initSize
		/// makes the Dictionary constructor throw ArgumentOutOfRangeException.
		/// </summary>
		private static void EnsureMap(ref Dictionary<Microgrid, Utilities.GridHandle> map, int initSize)
		{
			if (map == null)
			{
				map = new Dictionary<Microgrid, Utilities.GridHandle>(initSize, Common.Identified.UniquelyIdentifiedComparer<Microgrid>.INSTANCE);
			}
		}

		private static void EnsureMap(ref Dictionary<Node, Utilities.BusHandle> map, int initSize)
		{
			if (map == null)
			{
				map = new Dictionary<Node, Utilities.BusHandle>(initSize, Common.Identified.UniquelyIdentifiedComparer<Node>.INSTANCE);
			}
		}

		private static void EnsureMap(ref Dictionary<Line, Utilities.LineHandle> map, int initSize)
		{
			if (map == null)
			{
				map = new Dictionary<Line, Utilities.LineHandle>(initSize, Common.Identified.UniquelyIdentifiedComparer<Line>.INSTANCE);
			}
		}

		private static void EnsureMap(ref Dictionary<Switch, Utilities.SwitchHandle> map, int initSize)
		{
			if (map == null)
			{
				map = new Dictionary<Switch, Utilities.SwitchHandle>(initSize, Common.Identified.UniquelyIdentifiedComparer<Switch>.INSTANCE);
			}
		}

		private static void EnsureMap(ref Dictionary<Transformer, Utilities.TransformerHandle> map, int initSize)
		{
			if (map == null)
			{
				map = new Dictionary<Transformer, Utilities.TransformerHandle>(initSize, Common.Identified.UniquelyIdentifiedComparer<Transformer>.INSTANCE);
			}
		}

		private static void EnsureMap(ref Dictionary<Path, Utilities.PathHandle> map, int initSize)
		{
			if (map == null)
			{
				map = new Dictionary<Path, Utilities.PathHandle>(initSize, Common.Identified.UniquelyIdentifiedComparer<Path>.INSTANCE);
			}
		}

		private static void EnsureMap(ref Dictionary<Battery, Utilities.BatteryHandle> map, int initSize)
		{
			if (map == null)
			{
				map = new Dictionary<Battery, Utilities.BatteryHandle>(initSize, Common.Identified.UniquelyIdentifiedComparer<Battery>.INSTANCE);
			}
		}

		private static void EnsureMap(ref Dictionary<UninterruptiblePowerSupply, Utilities.UpsHandle> map, int initSize)
		{
			if (map == null)
			{
				map = new Dictionary<UninterruptiblePowerSupply, Utilities.UpsHandle>(initSize, Common.Identified.UniquelyIdentifiedComparer<UninterruptiblePowerSupply>.INSTANCE);
			}
		}

		private static void EnsureMap(ref Dictionary<Inverter, Utilities.InverterHandle> map, int initSize)
		{
			if (map == null)
			{
				map = new Dictionary<Inverter, Utilities.InverterHandle>(initSize, Common.Identified.UniquelyIdentifiedComparer<Inverter>.INSTANCE);
			}
		}

		private static void EnsureMap(ref Dictionary<LoadSection, Utilities.LoadSectionHandle> map, int initSize)
		{
			if (map == null)
			{
				map = new Dictionary<LoadSection, Utilities.LoadSectionHandle>(initSize, Common.Identified.UniquelyIdentifiedComparer<LoadSection>.INSTANCE);
			}
		}

		private static void EnsureMap(ref Dictionary<ThermalLoad, Utilities.ThermalLoadHandle> map, int initSize)
		{
			if (map == null)
			{
				map = new Dictionary<ThermalLoad, Utilities.ThermalLoadHandle>(initSize, Common.Identified.UniquelyIdentifiedComparer<ThermalLoad>.INSTANCE);
			}
		}

		private static void EnsureMap(ref Dictionary<DieselGenerator, Utilities.DieselGeneratorHandle> map, int initSize)
		{
			if (map == null)
			{
				map = new Dictionary<DieselGenerator, Utilities.DieselGeneratorHandle>(initSize, Common.Identified.UniquelyIdentifiedComparer<DieselGenerator>.INSTANCE);
			}
		}

		private static void EnsureMap(ref Dictionary<DieselTank, Utilities.DieselTankHandle> map, int initSize)
		{
			if (map == null)
			{
				map = new Dictionary<DieselTank, Utilities.DieselTankHandle>(initSize, Common.Identified.UniquelyIdentifiedComparer<DieselTank>.INSTANCE);
			}
		}

		private static void EnsureMap(ref Dictionary<NaturalGasGenerator, Utilities.NaturalGasGeneratorHandle> map, int initSize)
		{
			if (map == null)
			{
				map = new Dictionary<NaturalGasGenerator, Utilities.NaturalGasGeneratorHandle>(initSize, Common.Identified.UniquelyIdentifiedComparer<NaturalGasGenerator>.INSTANCE);
			}
		}

		private static void EnsureMap(ref Dictionary<SolarGenerator, Utilities.SolarGeneratorHandle> map, int initSize)
		{
			if (map == null)
			{
				map = new Dictionary<SolarGenerator, Utilities.SolarGeneratorHandle>(initSize, Common.Identified.UniquelyIdentifiedComparer<SolarGenerator>.INSTANCE);
			}
		}

		private static void EnsureMap(ref Dictionary<WindGenerator, Utilities.WindGeneratorHandle> map, int initSize)
		{
			if (map == null)
			{
				map = new Dictionary<WindGenerator, Utilities.WindGeneratorHandle>(initSize, Common.Identified.UniquelyIdentifiedComparer<WindGenerator>.INSTANCE);
			}
		}

		private static void EnsureMap(ref Dictionary<HydroGenerator, Utilities.HydroGeneratorHandle> map, int initSize)
		{
			if (map == null)
			{
				map = new Dictionary<HydroGenerator, Utilities.HydroGeneratorHandle>(initSize, Common.Identified.UniquelyIdentifiedComparer<HydroGenerator>.INSTANCE);
			}
		}

		/// <summary>
		/// When Module1.HoldsEngineObject rejects value, the key is removed instead of mapped. A map that was
		/// never created stays null rather than being created just to remove from it. On acceptance
		/// the indexer overwrites any earlier handle for the key, so setting the same part twice
		/// never throws.
		/// </summary>
		private unsafe static void SetGrid(Microgrid key, NativeLayouts.NativeGridStruct* value, ref Dictionary<Microgrid, Utilities.GridHandle> map)
		{
			if (!Module1.HoldsEngineObject(value))
			{
				if (map != null)
				{
					map.Remove(key);
				}
			}
			else
			{
				MDTPRMMap.EnsureMap(ref map);
				map[key] = new Utilities.GridHandle(value);
			}
		}

		/// <summary>
		/// SetNode keeps the same rule as SetGrid. Example: bus B is mapped to p1, and SetNode(B,
		/// p2) with p2 accepted replaces p1, so the count stays 1. Then SetNode(B, q) with q
		/// rejected removes B, leaving a count of 0. The empty dictionary stays allocated instead
		/// of going back to null.
		/// </summary>
		private unsafe static void SetNode(Node key, NativeLayouts.NativeBusStruct* value, ref Dictionary<Node, Utilities.BusHandle> map)
		{
			if (!Module1.HoldsEngineObject(value))
			{
				if (map != null)
				{
					map.Remove(key);
				}
			}
			else
			{
				MDTPRMMap.EnsureMap(ref map);
				map[key] = new Utilities.BusHandle(value);
			}
		}

		/// <summary>
		/// Dictionary.Remove on an absent key returns false, and the result is ignored here.
		/// Unmapping a line that was never mapped therefore changes nothing and does not throw.
		/// </summary>
		private unsafe static void SetLine(Line key, NativeLayouts.NativeLineStruct* value, ref Dictionary<Line, Utilities.LineHandle> map)
		{
			if (!Module1.HoldsEngineObject(value))
			{
				if (map != null)
				{
					map.Remove(key);
				}
			}
			else
			{
				MDTPRMMap.EnsureMap(ref map);
				map[key] = new Utilities.LineHandle(value);
			}
		}

		private unsafe static void SetSwitch(Switch key, NativeLayouts.NativeSwitchStruct* value, ref Dictionary<Switch, Utilities.SwitchHandle> map)
		{
			if (!Module1.HoldsEngineObject(value))
			{
				if (map != null)
				{
					map.Remove(key);
				}
			}
			else
			{
				MDTPRMMap.EnsureMap(ref map);
				map[key] = new Utilities.SwitchHandle(value);
			}
		}

		private unsafe static void SetTransformer(Transformer key, NativeLayouts.NativeTransformerStruct* value, ref Dictionary<Transformer, Utilities.TransformerHandle> map)
		{
			if (!Module1.HoldsEngineObject(value))
			{
				if (map != null)
				{
					map.Remove(key);
				}
			}
			else
			{
				MDTPRMMap.EnsureMap(ref map);
				map[key] = new Utilities.TransformerHandle(value);
			}
		}

		private unsafe static void SetPath(Path key, NativeLayouts.NativePathStruct* value, ref Dictionary<Path, Utilities.PathHandle> map)
		{
			if (!Module1.HoldsEngineObject(value))
			{
				if (map != null)
				{
					map.Remove(key);
				}
			}
			else
			{
				MDTPRMMap.EnsureMap(ref map);
				map[key] = new Utilities.PathHandle(value);
			}
		}

		private unsafe static void SetBattery(Battery key, NativeLayouts.NativeBatteryStruct* value, ref Dictionary<Battery, Utilities.BatteryHandle> map)
		{
			if (!Module1.HoldsEngineObject(value))
			{
				if (map != null)
				{
					map.Remove(key);
				}
			}
			else
			{
				MDTPRMMap.EnsureMap(ref map);
				map[key] = new Utilities.BatteryHandle(value);
			}
		}

		private unsafe static void SetUps(UninterruptiblePowerSupply key, NativeLayouts.NativeUpsStruct* value, ref Dictionary<UninterruptiblePowerSupply, Utilities.UpsHandle> map)
		{
			if (!Module1.HoldsEngineObject(value))
			{
				if (map != null)
				{
					map.Remove(key);
				}
			}
			else
			{
				MDTPRMMap.EnsureMap(ref map);
				map[key] = new Utilities.UpsHandle(value);
			}
		}

		private unsafe static void SetInverter(Inverter key, NativeLayouts.NativeInverterStruct* value, ref Dictionary<Inverter, Utilities.InverterHandle> map)
		{
			if (!Module1.HoldsEngineObject(value))
			{
				if (map != null)
				{
					map.Remove(key);
				}
			}
			else
			{
				MDTPRMMap.EnsureMap(ref map);
				map[key] = new Utilities.InverterHandle(value);
			}
		}

		private unsafe static void SetLoadSection(LoadSection key, NativeLayouts.NativeLoadSectionStruct* value, ref Dictionary<LoadSection, Utilities.LoadSectionHandle> map)
		{
			if (!Module1.HoldsEngineObject(value))
			{
				if (map != null)
				{
					map.Remove(key);
				}
			}
			else
			{
				MDTPRMMap.EnsureMap(ref map);
				map[key] = new Utilities.LoadSectionHandle(value);
			}
		}

		private unsafe static void SetThermalLoad(ThermalLoad key, NativeLayouts.NativeThermalLoadStruct* value, ref Dictionary<ThermalLoad, Utilities.ThermalLoadHandle> map)
		{
			if (!Module1.HoldsEngineObject(value))
			{
				if (map != null)
				{
					map.Remove(key);
				}
			}
			else
			{
				MDTPRMMap.EnsureMap(ref map);
				map[key] = new Utilities.ThermalLoadHandle(value);
			}
		}

		private unsafe static void SetDieselGenerator(DieselGenerator key, NativeLayouts.NativeDieselGeneratorStruct* value, ref Dictionary<DieselGenerator, Utilities.DieselGeneratorHandle> map)
		{
			if (!Module1.HoldsEngineObject(value))
			{
				if (map != null)
				{
					map.Remove(key);
				}
			}
			else
			{
				MDTPRMMap.EnsureMap(ref map);
				map[key] = new Utilities.DieselGeneratorHandle(value);
			}
		}

		private unsafe static void SetDieselTank(DieselTank key, NativeLayouts.NativeDieselTankStruct* value, ref Dictionary<DieselTank, Utilities.DieselTankHandle> map)
		{
			if (!Module1.HoldsEngineObject(value))
			{
				if (map != null)
				{
					map.Remove(key);
				}
			}
			else
			{
				MDTPRMMap.EnsureMap(ref map);
				map[key] = new Utilities.DieselTankHandle(value);
			}
		}

		private unsafe static void SetNaturalGasGenerator(NaturalGasGenerator key, NativeLayouts.NativeNaturalGasGeneratorStruct* value, ref Dictionary<NaturalGasGenerator, Utilities.NaturalGasGeneratorHandle> map)
		{
			if (!Module1.HoldsEngineObject(value))
			{
				if (map != null)
				{
					map.Remove(key);
				}
			}
			else
			{
				MDTPRMMap.EnsureMap(ref map);
				map[key] = new Utilities.NaturalGasGeneratorHandle(value);
			}
		}

		private unsafe static void SetSolarGenerator(SolarGenerator key, NativeLayouts.NativeSolarGeneratorStruct* value, ref Dictionary<SolarGenerator, Utilities.SolarGeneratorHandle> map)
		{
			if (!Module1.HoldsEngineObject(value))
			{
				if (map != null)
				{
					map.Remove(key);
				}
			}
			else
			{
				MDTPRMMap.EnsureMap(ref map);
				map[key] = new Utilities.SolarGeneratorHandle(value);
			}
		}

		private unsafe static void SetWindGenerator(WindGenerator key, NativeLayouts.NativeWindGeneratorStruct* value, ref Dictionary<WindGenerator, Utilities.WindGeneratorHandle> map)
		{
			if (!Module1.HoldsEngineObject(value))
			{
				if (map != null)
				{
					map.Remove(key);
				}
			}
			else
			{
				MDTPRMMap.EnsureMap(ref map);
				map[key] = new Utilities.WindGeneratorHandle(value);
			}
		}

		private unsafe static void SetHydroGenerator(HydroGenerator key, NativeLayouts.NativeHydroGeneratorStruct* value, ref Dictionary<HydroGenerator, Utilities.HydroGeneratorHandle> map)
		{
			if (!Module1.HoldsEngineObject(value))
			{
				if (map != null)
				{
					map.Remove(key);
				}
			}
			else
			{
				MDTPRMMap.EnsureMap(ref map);
				map[key] = new Utilities.HydroGeneratorHandle(value);
			}
		}

		/// <summary>
		/// ClearMap empties the dictionary, then drops it by setting the field to null through ref.
		/// Afterwards PathMap returns null for paths, and the next Set* call builds a fresh
		/// dictionary through EnsureMap. Clearing before nulling means anyone still holding the old
		/// dictionary, such as a PathMap caller, sees it empty rather than with stale entries. A
		/// null field is left alone, which is what lets destruct run more than once.
		/// </summary>
		private static void ClearMap(ref Dictionary<Microgrid, Utilities.GridHandle> map)
		{
			if (map != null)
			{
				map.Clear();
				map = null;
			}
		}

		private static void ClearMap(ref Dictionary<Node, Utilities.BusHandle> map)
		{
			if (map != null)
			{
				map.Clear();
				map = null;
			}
		}

		private static void ClearMap(ref Dictionary<Line, Utilities.LineHandle> map)
		{
			if (map != null)
			{
				map.Clear();
				map = null;
			}
		}

		private static void ClearMap(ref Dictionary<Switch, Utilities.SwitchHandle> map)
		{
			if (map != null)
			{
				map.Clear();
				map = null;
			}
		}

		private static void ClearMap(ref Dictionary<Battery, Utilities.BatteryHandle> map)
		{
			if (map != null)
			{
				map.Clear();
				map = null;
			}
		}

		private static void ClearMap(ref Dictionary<Inverter, Utilities.InverterHandle> map)
		{
			if (map != null)
			{
				map.Clear();
				map = null;
			}
		}

		private static void ClearMap(ref Dictionary<DieselGenerator, Utilities.DieselGeneratorHandle> map)
		{
			if (map != null)
			{
				map.Clear();
				map = null;
			}
		}

		private static void ClearMap(ref Dictionary<DieselTank, Utilities.DieselTankHandle> map)
		{
			if (map != null)
			{
				map.Clear();
				map = null;
			}
		}

		private static void ClearMap(ref Dictionary<NaturalGasGenerator, Utilities.NaturalGasGeneratorHandle> map)
		{
			if (map != null)
			{
				map.Clear();
				map = null;
			}
		}

		private static void ClearMap(ref Dictionary<SolarGenerator, Utilities.SolarGeneratorHandle> map)
		{
			if (map != null)
			{
				map.Clear();
				map = null;
			}
		}

		private static void ClearMap(ref Dictionary<WindGenerator, Utilities.WindGeneratorHandle> map)
		{
			if (map != null)
			{
				map.Clear();
				map = null;
			}
		}

		private static void ClearMap(ref Dictionary<HydroGenerator, Utilities.HydroGeneratorHandle> map)
		{
			if (map != null)
			{
				map.Clear();
				map = null;
			}
		}

		private static void ClearMap(ref Dictionary<LoadSection, Utilities.LoadSectionHandle> map)
		{
			if (map != null)
			{
				map.Clear();
				map = null;
			}
		}

		private static void ClearMap(ref Dictionary<Transformer, Utilities.TransformerHandle> map)
		{
			if (map != null)
			{
				map.Clear();
				map = null;
			}
		}

		private static void ClearMap(ref Dictionary<UninterruptiblePowerSupply, Utilities.UpsHandle> map)
		{
			if (map != null)
			{
				map.Clear();
				map = null;
			}
		}

		private static void ClearMap(ref Dictionary<Path, Utilities.PathHandle> map)
		{
			if (map != null)
			{
				map.Clear();
				map = null;
			}
		}

		/// <summary>
		/// destruct uses this overload for _fmMap, the one dictionary here keyed by a number
		/// instead of a model object.
		/// </summary>
		private static void ClearMap(ref Dictionary<ulong, FailureMode> map)
		{
			if (map != null)
			{
				map.Clear();
				map = null;
			}
		}

		private static void ClearMap(ref Dictionary<ThermalLoad, Utilities.ThermalLoadHandle> map)
		{
			if (map != null)
			{
				map.Clear();
				map = null;
			}
		}

		/// <summary>
		/// destruct releases the native site block and then clears every dictionary. It can be
		/// repeated: after the first run _nSite and all maps are null. A second call, for example
		/// Dispose followed by an explicit OnFinalize, skips the native release and every ClearMap
		/// and only assigns null again.
		/// </summary>
		private unsafe void destruct()
		{
			NativeLayouts.NativeSiteStruct* site = _nSite;
			if (site != null)
			{
				// Module1.DestroySiteHandle runs while the site's 16-byte block is still allocated. Moving it
				// after delete would make it work on freed memory.
				Module1.DestroySiteHandle(site);
				Module1.delete(site, 16uL);
			}
			// Setting _nSite to null right after delete stops the NativeSite getter from handing
			// out the freed block. It also stops a repeated destruct from deleting the block
			// twice.
			_nSite = null;
			_mSite = null;
			// The dictionaries are cleared after the site is released. Their order among
			// themselves does not matter, since each ClearMap touches only its own field.
			ClearMap(ref _gMap);
			ClearMap(ref _nMap);
			ClearMap(ref _lMap);
			ClearMap(ref _swMap);
			ClearMap(ref _bMap);
			ClearMap(ref _iMap);
			ClearMap(ref _dMap);
			ClearMap(ref _dtMap);
			ClearMap(ref _ngMap);
			ClearMap(ref _sMap);
			ClearMap(ref _wMap);
			ClearMap(ref _hMap);
			ClearMap(ref _lsMap);
			ClearMap(ref _tMap);
			ClearMap(ref _uMap);
			ClearMap(ref _pMap);
			ClearMap(ref _fmMap);
			ClearMap(ref _tlMap);
			// Keeps the instance reachable until every field above has been reset.
			GC.KeepAlive(this);
		}

		public unsafe MDTPRMMap(NativeLayouts.NativeSiteStruct* nSite, Site mSite)
		{
			NativeLayouts.NativeSiteStruct* site;
			// This is the same 16-byte allocation as the NativeSite setter. A null buffer leaves
			// _nSite null instead of reaching Module1.CopySiteHandle.
			NativeLayouts.NativeSiteStruct* buffer = (NativeLayouts.NativeSiteStruct*)Module1.@new(16uL);
			if (buffer != null)
			{
				site = Module1.CopySiteHandle(buffer, nSite);
			}
			else
			{
				site = null;
			}
			// From here on the block is owned by this instance. It is replaced only by the
			// NativeSite setter and released by the setter or by destruct.
			_nSite = site;
			_mSite = mSite;
			GC.KeepAlive(this);
		}

		/// <summary>
		/// Builds the same owned 16-byte site block as the other constructor, so destruct and the
		/// NativeSite setter release it the same way.
		/// </summary>
		public unsafe MDTPRMMap(Site mSite)
		{
			NativeLayouts.NativeSiteStruct* site;
			NativeLayouts.NativeSiteStruct* buffer = (NativeLayouts.NativeSiteStruct*)Module1.@new(16uL);
			if (buffer != null)
			{
				// Unlike the other constructor, Module1.CopySiteHandle receives null here instead of a
				// caller's site.
				site = Module1.CopySiteHandle(buffer, null);
			}
			else
			{
				site = null;
			}
			_nSite = site;
			// mSite is stored as given and not checked for null, so ManagedSite may return null
			// from the start.
			_mSite = mSite;
			GC.KeepAlive(this);
		}

		/// <summary>
		/// OnDispose and OnFinalize both just call destruct, so the work on either path is the
		/// same.
		/// </summary>
		private void OnDispose()
		{
			this.destruct();
		}

		private void OnFinalize()
		{
			this.destruct();
		}

		/// <summary>
		/// HandleProcessCorruptedStateExceptions lets corrupted-state exceptions reach handlers in
		/// this method, and MarshalAs U1 marshals disposing as a one-byte bool. Both branches call
		/// destruct, so true and false release the site block and clear the dictionaries alike.
		/// </summary>
		[HandleProcessCorruptedStateExceptions]
		protected virtual void Dispose([MarshalAs(UnmanagedType.U1)] bool disposing)
		{
			if (disposing)
			{
				this.destruct();
			}
			else
			{
				this.destruct();
			}
		}

		/// <summary>
		/// Runs destruct and then calls GC.SuppressFinalize, so the runtime does not finalize an
		/// object already released. If destruct throws, SuppressFinalize is not reached and
		/// finalization stays possible.
		/// </summary>
		public void Dispose()
		{
			this.Dispose(true);
			GC.SuppressFinalize(this);
		}

		/// <summary>
		/// Each model-keyed dictionary below starts null and is created on the first accepted Set*
		/// call. destruct clears and nulls it again.
		/// </summary>
		private Dictionary<Microgrid, Utilities.GridHandle> _gMap;

		/// <summary>
		/// _nMap holds both buses and nodes, written by set_NativeBus and set_NativeNode alike.
		/// </summary>
		private Dictionary<Node, Utilities.BusHandle> _nMap;

		private Dictionary<Line, Utilities.LineHandle> _lMap;

		private Dictionary<Switch, Utilities.SwitchHandle> _swMap;

		private Dictionary<Battery, Utilities.BatteryHandle> _bMap;

		private Dictionary<Inverter, Utilities.InverterHandle> _iMap;

		private Dictionary<DieselGenerator, Utilities.DieselGeneratorHandle> _dMap;

		private Dictionary<DieselTank, Utilities.DieselTankHandle> _dtMap;

		private Dictionary<NaturalGasGenerator, Utilities.NaturalGasGeneratorHandle> _ngMap;

		private Dictionary<SolarGenerator, Utilities.SolarGeneratorHandle> _sMap;

		private Dictionary<WindGenerator, Utilities.WindGeneratorHandle> _wMap;

		private Dictionary<HydroGenerator, Utilities.HydroGeneratorHandle> _hMap;

		private Dictionary<LoadSection, Utilities.LoadSectionHandle> _lsMap;

		private Dictionary<Transformer, Utilities.TransformerHandle> _tMap;

		private Dictionary<UninterruptiblePowerSupply, Utilities.UpsHandle> _uMap;

		/// <summary>
		/// _pMap is handed out live through PathMap, so changes made there show up in
		/// get_NativePath.
		/// </summary>
		private Dictionary<Path, Utilities.PathHandle> _pMap;

		/// <summary>
		/// _fmMap maps ulong keys directly to FailureMode values rather than to handle wrappers.
		/// destruct clears it with the others.
		/// </summary>
		private Dictionary<ulong, FailureMode> _fmMap;

		private Dictionary<ThermalLoad, Utilities.ThermalLoadHandle> _tlMap;

		/// <summary>
		/// _nSite points at the 16-byte block this instance allocated. It is null when that
		/// allocation failed and after destruct.
		/// </summary>
		private unsafe NativeLayouts.NativeSiteStruct* _nSite;

		/// <summary>
		/// _mSite is set once by a constructor and cleared by destruct.
		/// </summary>
		private Site _mSite;

		/// <summary>
		/// _rngState backs RandomNumberGeneratorState and is null until first set.
		/// </summary>
		private string _rngState;
	}
}

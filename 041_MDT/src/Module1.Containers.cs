internal partial class Module1 {
    /// <summary>
    /// Always runs the destructor. Bit 0 of A_0 decides whether the 64-byte block is also freed, so
    /// a caller that passes an even flag keeps the storage for reuse. The pointer is returned
    /// either way. After a freeing call it must not be dereferenced. The same rule holds for every
    /// Delete method below.
    /// </summary>
    internal static unsafe void* DeleteLayout086Size64(NativeLayouts.Layout086Size64* a, uint A_0) {
        // The destructor runs before any free, so it still works on live storage; freeing first
        // would hand it a released block.
        DestructLayout086Size64(a);
        // Only bit 0 is tested, so a flag of 3 frees the block just as 1 does, while 0 or 2 leave
        // the 64 bytes allocated.
        if ((A_0 & 1u) != 0u) {
            delete(a, 64ul);
        }
        // Returning a even after a free lets the caller compare or log the address, but it no
        // longer points at usable memory.
        return a;
    }
    /// <summary>
    /// Same destruct-then-maybe-free sequence as the method above, with the same 64-byte size
    /// passed to delete.
    /// </summary>
    internal static unsafe void* DeleteLayout033Size64(NativeLayouts.Layout033Size64* a, uint A_0) {
        DestructLayout033Size64(a);
        if ((A_0 & 1u) != 0u) {
            // The size given to delete is the fixed 64 for every type in this group, so each type
            // freed here must occupy exactly that block.
            delete(a, 64ul);
        }
        return a;
    }
    internal static unsafe void* DeleteLayout133Size64(NativeLayouts.Layout133Size64* a, uint A_0) {
        DestructLayout133Size64(a);
        if ((A_0 & 1u) != 0u) {
            delete(a, 64ul);
        }
        return a;
    }
    internal static unsafe void* DeleteLayout058Size64(NativeLayouts.Layout058Size64* a, uint A_0) {
        DestructLayout058Size64(a);
        if ((A_0 & 1u) != 0u) {
            delete(a, 64ul);
        }
        return a;
    }
    internal static unsafe void* DeleteLayout085Size64(NativeLayouts.Layout085Size64* a, uint A_0) {
        DestructLayout085Size64(a);
        if ((A_0 & 1u) != 0u) {
            delete(a, 64ul);
        }
        return a;
    }
    /// <summary>
    /// The NativeRecord types are released the same way as the Layout types, with the same 64-byte
    /// size.
    /// </summary>
    internal static unsafe void* DeleteNativeRecord103(NativeLayouts.NativeRecord103* a, uint A_0) {
        DestructNativeRecord103(a);
        if ((A_0 & 1u) != 0u) {
            // A flag of 1 frees the record here; after that only the returned address value is
            // left, never its contents.
            delete(a, 64ul);
        }
        return a;
    }
    internal static unsafe void* DeleteNativeRecord017(NativeLayouts.NativeRecord017* a, uint A_0) {
        DestructNativeRecord017(a);
        if ((A_0 & 1u) != 0u) {
            delete(a, 64ul);
        }
        return a;
    }
    internal static unsafe void* DeleteNativeRecord024(NativeLayouts.NativeRecord024* a, uint A_0) {
        DestructNativeRecord024(a);
        if ((A_0 & 1u) != 0u) {
            delete(a, 64ul);
        }
        return a;
    }
    /// <summary>
    /// Repeats the shared pattern; any new Delete method for a 64-byte type can follow the same
    /// three steps in the same order.
    /// </summary>
    internal static unsafe void* DeleteLayout074Size64(NativeLayouts.Layout074Size64* a, uint A_0) {
        DestructLayout074Size64(a);
        if ((A_0 & 1u) != 0u) {
            delete(a, 64ul);
        }
        return a;
    }
    internal static unsafe void* DeleteLayout049Size64(NativeLayouts.Layout049Size64* a, uint A_0) {
        DestructLayout049Size64(a);
        if ((A_0 & 1u) != 0u) {
            delete(a, 64ul);
        }
        return a;
    }
    internal static unsafe void* DeleteNativeRecord105(NativeLayouts.NativeRecord105* a, uint A_0) {
        DestructNativeRecord105(a);
        if ((A_0 & 1u) != 0u) {
            delete(a, 64ul);
        }
        return a;
    }
    internal static unsafe void* DeleteLayout060Size64(NativeLayouts.Layout060Size64* a, uint A_0) {
        DestructLayout060Size64(a);
        if ((A_0 & 1u) != 0u) {
            delete(a, 64ul);
        }
        return a;
    }
    internal static unsafe void* DeleteLayout048Size64(NativeLayouts.Layout048Size64* a, uint A_0) {
        DestructLayout048Size64(a);
        if ((A_0 & 1u) != 0u) {
            delete(a, 64ul);
        }
        return a;
    }
    /// <summary>
    /// The destructor is matched by name to the record type, so a pointer of another type cannot
    /// reach the wrong destructor through this method.
    /// </summary>
    internal static unsafe void* DeleteNativeRecord039(NativeLayouts.NativeRecord039* a, uint A_0) {
        DestructNativeRecord039(a);
        if ((A_0 & 1u) != 0u) {
            delete(a, 64ul);
        }
        return a;
    }
    internal static unsafe void* DeleteNativeRecord021(NativeLayouts.NativeRecord021* a, uint A_0) {
        DestructNativeRecord021(a);
        if ((A_0 & 1u) != 0u) {
            delete(a, 64ul);
        }
        return a;
    }
    internal static unsafe void* DeleteLayout010Size64(NativeLayouts.Layout010Size64* a, uint A_0) {
        DestructLayout010Size64(a);
        if ((A_0 & 1u) != 0u) {
            delete(a, 64ul);
        }
        return a;
    }
    internal static unsafe void* DeleteLayout103Size64(NativeLayouts.Layout103Size64* a, uint A_0) {
        DestructLayout103Size64(a);
        if ((A_0 & 1u) != 0u) {
            delete(a, 64ul);
        }
        return a;
    }
    internal static unsafe void* DeleteNativeRecord058(NativeLayouts.NativeRecord058* a, uint A_0) {
        DestructNativeRecord058(a);
        if ((A_0 & 1u) != 0u) {
            delete(a, 64ul);
        }
        return a;
    }
    /// <summary>
    /// Like every Delete here, a flag with bit 0 clear ends after the destructor and leaves the
    /// storage to the caller.
    /// </summary>
    internal static unsafe void* DeleteLayout104Size64(NativeLayouts.Layout104Size64* a, uint A_0) {
        DestructLayout104Size64(a);
        if ((A_0 & 1u) != 0u) {
            delete(a, 64ul);
        }
        return a;
    }
    internal static unsafe void* DeleteNativeRecord007(NativeLayouts.NativeRecord007* a, uint A_0) {
        DestructNativeRecord007(a);
        if ((A_0 & 1u) != 0u) {
            delete(a, 64ul);
        }
        return a;
    }
    internal static unsafe void* DeleteLayout008Size64(NativeLayouts.Layout008Size64* a, uint A_0) {
        DestructLayout008Size64(a);
        if ((A_0 & 1u) != 0u) {
            delete(a, 64ul);
        }
        return a;
    }
    internal static unsafe void* DeleteLayout082Size64(NativeLayouts.Layout082Size64* a, uint A_0) {
        DestructLayout082Size64(a);
        if ((A_0 & 1u) != 0u) {
            delete(a, 64ul);
        }
        return a;
    }
    internal static unsafe void* DeleteNativeRecord117(NativeLayouts.NativeRecord117* a, uint A_0) {
        DestructNativeRecord117(a);
        if ((A_0 & 1u) != 0u) {
            delete(a, 64ul);
        }
        return a;
    }
    internal static unsafe void* DeleteNativeRecord052(NativeLayouts.NativeRecord052* a, uint A_0) {
        DestructNativeRecord052(a);
        if ((A_0 & 1u) != 0u) {
            delete(a, 64ul);
        }
        return a;
    }
    internal static unsafe void* DeleteLayout096Size64(NativeLayouts.Layout096Size64* a, uint A_0) {
        DestructLayout096Size64(a);
        if ((A_0 & 1u) != 0u) {
            delete(a, 64ul);
        }
        return a;
    }
    internal static unsafe void* DeleteNativeRecord046(NativeLayouts.NativeRecord046* a, uint A_0) {
        DestructNativeRecord046(a);
        if ((A_0 & 1u) != 0u) {
            delete(a, 64ul);
        }
        return a;
    }
    internal static unsafe void* DeleteNativeRecord055(NativeLayouts.NativeRecord055* a, uint A_0) {
        DestructNativeRecord055(a);
        if ((A_0 & 1u) != 0u) {
            delete(a, 64ul);
        }
        return a;
    }
    /// <summary>
    /// Last of the 64-byte group; its body is the same as the first, so the rule in the shared
    /// summary applies unchanged.
    /// </summary>
    internal static unsafe void* DeleteLayout027Size64(NativeLayouts.Layout027Size64* a, uint A_0) {
        DestructLayout027Size64(a);
        if ((A_0 & 1u) != 0u) {
            delete(a, 64ul);
        }
        return a;
    }
    internal static unsafe double ReadFixedValue(MDT.PRM.Utilities.@fixed* a, NativeLayouts.FixedTag* A_0, double A_1) {
        // Only the first 8 bytes of the fixed value are read, as a double. A_0 and A_1 are
        // ignored.
        return *(double*)a;
    }
    /// <summary>
    /// Each of the six getters hands the part pointer to its matching Resolve call and only retypes
    /// the result; a null result reaches the caller as null.
    /// </summary>
    internal static unsafe PRM.RenewableGeneratorStatistics* GetRenewableStatisticsA1(PRM.RenewableStatisticsPartA* a) {
        return (PRM.RenewableGeneratorStatistics*)ResolveRenewableStatisticsA1(a);
    }
    /// <summary>
    /// The A part yields two statistics pointers, the first through ResolveRenewableStatisticsA1
    /// and the second through this one.
    /// </summary>
    internal static unsafe PRM.RenewableGeneratorStatistics* GetRenewableStatisticsA2(PRM.RenewableStatisticsPartA* a) {
        return (PRM.RenewableGeneratorStatistics*)ResolveRenewableStatisticsA2(a);
    }
    /// <summary>
    /// The B part follows the same pairing, with one resolver for each of its two statistics
    /// pointers.
    /// </summary>
    internal static unsafe PRM.RenewableGeneratorStatistics* GetRenewableStatisticsB1(PRM.RenewableStatisticsPartB* a) {
        return (PRM.RenewableGeneratorStatistics*)ResolveRenewableStatisticsB1(a);
    }
    internal static unsafe PRM.RenewableGeneratorStatistics* GetRenewableStatisticsB2(PRM.RenewableStatisticsPartB* a) {
        return (PRM.RenewableGeneratorStatistics*)ResolveRenewableStatisticsB2(a);
    }
    /// <summary>
    /// The C part completes the set; all six getters return the same RenewableGeneratorStatistics
    /// pointer type.
    /// </summary>
    internal static unsafe PRM.RenewableGeneratorStatistics* GetRenewableStatisticsC1(PRM.RenewableStatisticsPartC* a) {
        return (PRM.RenewableGeneratorStatistics*)ResolveRenewableStatisticsC1(a);
    }
    internal static unsafe PRM.RenewableGeneratorStatistics* GetRenewableStatisticsC2(PRM.RenewableStatisticsPartC* a) {
        return (PRM.RenewableGeneratorStatistics*)ResolveRenewableStatisticsC2(a);
    }
    /// <summary>
    /// The size argument is ignored, so the caller must already have made _Where large enough for
    /// the object built there.
    /// </summary>
    internal static unsafe void* PlacementNew(ulong __unnamed000, void* _Where, PlacementTagsA.__clr_placement_new_t __unnamed002) {
        // Placement form: no memory is allocated, and the caller's _Where is returned as the
        // object address.
        return _Where;
    }

    /// <summary>
    /// Pairs with the placement new above. It releases nothing, because the storage belongs to the
    /// caller.
    /// </summary>
    internal static unsafe void delete(void* A_0, void* A_1, PlacementTagsA.__clr_placement_new_t A_2) {
    }

    /// <summary>
    /// VUT.Enforce reaches this overload only with a non-null configuration, since it returns early
    /// when given null.
    /// </summary>
    internal static MDT.SiteUpgradeConfiguration EnsurePrmEvaluated(MDT.SiteUpgradeConfiguration siteConfig) {
        // Evaluation goes through the shared INSTANCE. The same configuration object is returned
        // so calls can be chained.
        MDT.PRM.PRMEvaluator.INSTANCE.EnsurePRMEvaluated(siteConfig);
        return siteConfig;
    }

    /// <summary>
    /// Accepts the broader DRANONO configuration type, so callers holding that type can use the
    /// same entry point; only a SiteUpgradeConfiguration survives the cast.
    /// </summary>
    internal static MDT.SiteUpgradeConfiguration EnsurePrmEvaluated(DRANONO.SOSUpgradeConfiguration siteConfig) {
        // The "as" cast yields null when siteConfig is not a SiteUpgradeConfiguration. In that
        // case null is both passed to the evaluator and returned.
        MDT.SiteUpgradeConfiguration a = (object)siteConfig as MDT.SiteUpgradeConfiguration;
        // The cast result goes to the evaluator as it is, with no null test in between, so a
        // non-site configuration arrives there as null.
        MDT.PRM.PRMEvaluator.INSTANCE.EnsurePRMEvaluated(a);
        return a;
    }

    /// <summary>
    /// Same placement rule as the first overload: _Where is returned unchanged.
    /// </summary>
    internal static unsafe void* PlacementNew(ulong __unnamed000, void* _Where, PlacementTagsB.__clr_placement_new_t __unnamed002) {
        // As with the first placement form, nothing is allocated and the size is not read.
        return _Where;
    }

    /// <summary>
    /// No release happens here. The caller still owns the storage.
    /// </summary>
    internal static unsafe void delete(void* A_0, void* A_1, PlacementTagsB.__clr_placement_new_t A_2) {
    }

    internal static double GetDoubleMax() {
        // Returns double.MaxValue.
        return double.MaxValue;
    }

    /// <summary>
    /// Neither the iterator nor A_0 is touched, so no iterator is recorded with any container by
    /// this call.
    /// </summary>
    internal static unsafe void AdoptIterator(NativeLayouts._Iterator_base0* a, void* A_0) {
    }

    /// <summary>
    /// The cast only retypes the pointer, so the proxy base must sit at the very start of the owner
    /// for this teardown to reach it.
    /// </summary>
    internal static unsafe void DestroyContainerProxyOwner(NativeLayouts.ContainerProxyOwner* a) {
        // Teardown goes through the base part of the proxy owner.
        DestroyContainerProxyBase(checked((NativeLayouts.ContainerProxyBase*)a));
    }

    /// <summary>
    /// Same pattern as the proxy owner: the base part is torn down at the owner's own address.
    /// </summary>
    internal static unsafe void DestroyIteratorOwner(NativeLayouts.IteratorOwner* a) {
        DestroyIteratorOwnerBase(checked((NativeLayouts.IteratorOwnerBase*)a));
    }

    /// <summary>
    /// No bytes are copied from A_0; the target is returned as it was, so any data it holds stays
    /// unchanged.
    /// </summary>
    internal static unsafe boost.container.ContainerOptions* AssignContainerOptions(boost.container.ContainerOptions* a, boost.container.ContainerOptions* A_0) {
        return a;
    }

    /// <summary>
    /// The sample argument is discarded and nothing in the accumulator base is written.
    /// </summary>
    internal static unsafe void IgnoreSample(boost.accumulators.accumulator_base* a, boost.accumulators.dont_care A_0) {
    }

    /// <summary>
    /// Dropping works the same way as sampling above: both arguments are ignored.
    /// </summary>
    internal static unsafe void IgnoreDrop(boost.accumulators.accumulator_base* a, boost.accumulators.dont_care A_0) {
    }

    /// <summary>
    /// Assignment copies nothing from A_0 and just returns the target.
    /// </summary>
    internal static unsafe boost.parameter.aux.use_default_tag* AssignUseDefaultTag(boost.parameter.aux.use_default_tag* a, boost.parameter.aux.use_default_tag* A_0) {
        return a;
    }

    /// <summary>
    /// Construction writes nothing, so the returned pointer refers to the same untouched storage.
    /// </summary>
    internal static unsafe boost.fusion.nil_* InitFusionNil(boost.fusion.nil_* a) {
        return a;
    }

    /// <summary>
    /// The nil iterator is built the same way, with no fields set.
    /// </summary>
    internal static unsafe boost.fusion.nil_iterator* InitFusionNilIterator(boost.fusion.nil_iterator* a) {
        return a;
    }

    /// <summary>
    /// The default form of the cons cell writes nothing into a.
    /// </summary>
    internal static unsafe boost.fusion.FusionCons* InitFusionCons(boost.fusion.FusionCons* a) {
        return a;
    }

    /// <summary>
    /// The nil argument is not read, so this form leaves a just as the default form does.
    /// </summary>
    internal static unsafe boost.fusion.FusionCons* InitFusionCons(boost.fusion.FusionCons* a, boost.fusion.nil_* A_0) {
        return a;
    }

    /// <summary>
    /// The counter lives in the first 8 bytes of count_impl; the dont_care argument is ignored.
    /// </summary>
    internal static unsafe boost.accumulators.impl.count_impl* InitCount(boost.accumulators.impl.count_impl* a, boost.accumulators.dont_care A_0) {
        *(long*)a = 0L;
        return a;
    }

    /// <summary>
    /// Adds one per call, so after InitCount and three calls the slot holds 3.
    /// </summary>
    internal static unsafe void IncrementCount(boost.accumulators.impl.count_impl* a, boost.accumulators.dont_care A_0) {
        *(long*)a = *(long*)a + 1L;
    }

    /// <summary>
    /// Pairs with InitCount and IncrementCount, which all work on the same first 8 bytes of
    /// count_impl.
    /// </summary>
    internal static unsafe ulong GetCount(boost.accumulators.impl.count_impl* a, boost.accumulators.dont_care A_0) {
        // The count is stored as a signed 64-bit value and reinterpreted as unsigned on read.
        return (ulong)(*(long*)a);
    }

    /// <summary>
    /// The time argument is ignored and the statistics are not changed.
    /// </summary>
    internal static unsafe void OperableStatisticsHookA(PRM.OperableStatistics* a, double time) {
    }

    /// <summary>
    /// Same empty body as the first operable hook, so calling both in either order has no effect.
    /// </summary>
    internal static unsafe void OperableStatisticsHookB(PRM.OperableStatistics* a, double time) {
    }

    /// <summary>
    /// A second case: _Value 9 gives HighestBitIndex(8) = 3, plus 1, which is 4, one more than the
    /// 3 returned for _Value 8.
    /// </summary>
    internal static uint BitWidthOfPredecessor(ulong _Value) {
        // Gives the bit count needed to hold _Value - 1. For example, _Value 8 gives
        // HighestBitIndex(7) = 2, plus 1, which is 3. _Value 0 wraps to ulong.MaxValue before the
        // call.
        return HighestBitIndex(_Value - 1ul) + 1u;
    }

    /// <summary>
    /// The unreliable statistics hooks, like the operable ones, ignore time and write nothing.
    /// </summary>
    internal static unsafe void UnreliableStatisticsHookA(PRM.UnreliableStatistics* a, double time) {
    }

    internal static unsafe void UnreliableStatisticsHookB(PRM.UnreliableStatistics* a, double time) {
    }

    /// <summary>
    /// Only the first byte is copied, so that byte is the whole state carried across a Connectable
    /// assignment.
    /// </summary>
    internal static unsafe PRM.Connectable* AssignConnectable(PRM.Connectable* a, PRM.Connectable* copy) {
        *(byte*)a = *(byte*)copy;
        return a;
    }

    /// <summary>
    /// The enabled flag is marshalled as a single byte but not read, and nothing in the outage
    /// stats is set.
    /// </summary>
    internal static unsafe void VoltageOutageStatsInit(PRM.VoltageNodeStatistics.outage_stats* a, [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.U1)] bool enabled) {
    }

    /// <summary>
    /// Resetting leaves the voltage outage stats exactly as they were.
    /// </summary>
    internal static unsafe void VoltageOutageStatsReset(PRM.VoltageNodeStatistics.outage_stats* a) {
    }

    /// <summary>
    /// Merging reads nothing from other and writes nothing into the stat set.
    /// </summary>
    internal static unsafe void VoltageStatSetMerge(PRM.VoltageNodeStatistics.stat_set* a, PRM.VoltageNodeStatistics.outage_stats* other) {
    }

    /// <summary>
    /// Both pointers are retyped to StatisticsSet at the same addresses, so the stat set's
    /// StatisticsSet part starts at offset 0.
    /// </summary>
    internal static unsafe PRM.VoltageNodeStatistics.stat_set* AssignVoltageStatSet(PRM.VoltageNodeStatistics.stat_set* a, PRM.VoltageNodeStatistics.stat_set* copy) {
        AssignStatisticsSet(checked((PRM.Utility.StatisticsSet*)a), checked((PRM.Utility.StatisticsSet*)copy));
        // The stat set is assigned through its StatisticsSet base.
        return a;
    }

    /// <summary>
    /// The voltage node hooks ignore time and leave the statistics unchanged.
    /// </summary>
    internal static unsafe void VoltageNodeStatisticsHookA(PRM.VoltageNodeStatistics* a, double time) {
    }

    internal static unsafe void VoltageNodeStatisticsHookB(PRM.VoltageNodeStatistics* a, double time) {
    }

    /// <summary>
    /// Resetting the voltage node statistics writes nothing.
    /// </summary>
    internal static unsafe void VoltageNodeStatisticsReset(PRM.VoltageNodeStatistics* a) {
    }

    /// <summary>
    /// The battery outage stats follow the voltage ones: the flag is ignored and nothing is set.
    /// </summary>
    internal static unsafe void BatteryOutageStatsInit(PRM.BatteryStatistics.outage_stats* a, [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.U1)] bool enabled) {
    }

    internal static unsafe void BatteryOutageStatsReset(PRM.BatteryStatistics.outage_stats* a) {
    }

    /// <summary>
    /// Merging battery outage stats into the stat set does nothing, like the voltage form.
    /// </summary>
    internal static unsafe void BatteryStatSetMerge(PRM.BatteryStatistics.stat_set* a, PRM.BatteryStatistics.outage_stats* other) {
    }

    /// <summary>
    /// Both battery hooks ignore time and change nothing.
    /// </summary>
    internal static unsafe void BatteryStatisticsHookA(PRM.BatteryStatistics* a, double time) {
    }

    internal static unsafe void BatteryStatisticsHookB(PRM.BatteryStatistics* a, double time) {
    }

    /// <summary>
    /// A HandleTable is torn down by tidying it as a HandleVector at the same address.
    /// </summary>
    internal static unsafe void DestroyHandleTable(PRM.HandleTable* a) {
        TidyHandleVector(checked((NativeLayouts.HandleVector*)a));
    }

    /// <summary>
    /// The histogram shares the HandleVector teardown with HandleTable, so both must start with a
    /// handle vector.
    /// </summary>
    internal static unsafe void DestroyHistogram(PRM.DieselTankStatistics.Histogram* a) {
        TidyHandleVector(checked((NativeLayouts.HandleVector*)a));
    }

    /// <summary>
    /// An EntryTable is released as the EntryVector it begins with.
    /// </summary>
    internal static unsafe void DestroyEntryTable(PRM.EntryTable* a) {
        TidyEntryVector(checked((NativeLayouts.EntryVector*)a));
    }

    internal static unsafe void DestroyRenewableGeneratorStatistics(PRM.RenewableGeneratorStatistics* a) {
        // Renewable generator statistics are destroyed through their GeneratorStatistics base.
        DestroyGeneratorStatistics(checked((PRM.GeneratorStatistics*)a));
    }

    /// <summary>
    /// Returns the target so assignments can be chained, as the other assign helpers do.
    /// </summary>
    internal static unsafe PRM.SiteStatistics.outage_stats* AssignSiteOutageStats(PRM.SiteStatistics.outage_stats* a, PRM.SiteStatistics.outage_stats* A_0) {
        // Site outage stats are copied as generation outage stats.
        AssignGenerationOutageStats((PRM.generation_outage_stats*)a, (PRM.generation_outage_stats*)A_0);
        return a;
    }

    /// <summary>
    /// The version is a 4-byte integer, copied as it is.
    /// </summary>
    internal static unsafe boost.serialization.version_type* AssignVersionType(boost.serialization.version_type* a, boost.serialization.version_type* t_) {
        *(int*)a = *(int*)t_;
        return a;
    }

    /// <summary>
    /// Zero in the flag byte marks the guard as active, the opposite of the 1 that MoveScopeGuard
    /// writes into a dismissed source.
    /// </summary>
    internal static unsafe void InitScopeGuard(boost.multi_index.detail.scope_guard_impl_base* a) {
        *(sbyte*)a = 0;
    }

    /// <summary>
    /// Copies the other guard's flag byte, then writes 1 (dismissed) into the source, so only the
    /// moved-to guard still runs its rollback.
    /// </summary>
    internal static unsafe boost.multi_index.detail.scope_guard_impl_base* MoveScopeGuard(boost.multi_index.detail.scope_guard_impl_base* a, boost.multi_index.detail.scope_guard_impl_base* other) {
        *(byte*)a = *(byte*)other;
        *(sbyte*)other = 1;
        return a;
    }

    /// <summary>
    /// The collection size is an 8-byte count copied whole.
    /// </summary>
    internal static unsafe boost.serialization.collection_size_type* AssignCollectionSize(boost.serialization.collection_size_type* a, boost.serialization.collection_size_type* t_) {
        *(long*)a = *(long*)t_;
        return a;
    }

    /// <summary>
    /// Nothing is copied from A_0; the helper is returned unchanged.
    /// </summary>
    internal static unsafe boost.multi_index.detail.unbounded_helper* AssignUnboundedHelper(boost.multi_index.detail.unbounded_helper* a, boost.multi_index.detail.unbounded_helper* A_0) {
        return a;
    }

    /// <summary>
    /// Destruction delegates entirely to the tidy step, which holds the release logic.
    /// </summary>
    internal static unsafe void DestroyBufferVector(NativeLayouts.BufferVector* a) {
        TidyBufferVector(a);
    }

    /// <summary>
    /// Same delegation for entry vectors.
    /// </summary>
    internal static unsafe void DestroyEntryVector(NativeLayouts.EntryVector* a) {
        TidyEntryVector(a);
    }

    internal static unsafe PRM.Utility.FullStatistics* FullStatisticsAt(NativeLayouts.FullStatisticsVector* a, ulong _Pos) {
        // Elements are 104 bytes apart from the data pointer held in the first 8 bytes of the
        // vector. For example, _Pos 3 lands at offset 312. There is no bounds check, so _Pos must
        // be below the element count.
        return (PRM.Utility.FullStatistics*)((long)(_Pos * 104ul) + *(long*)a);
    }

    /// <summary>
    /// Returns the same data pointer FullStatisticsAt uses as its base, so element 0 there equals
    /// this value.
    /// </summary>
    internal static unsafe PRM.Utility.FullStatistics* FullStatisticsData(NativeLayouts.FullStatisticsVector* a) {
        return (PRM.Utility.FullStatistics*)(*(long*)a);
    }

    /// <summary>
    /// The statistics vector is released through its own tidy step.
    /// </summary>
    internal static unsafe void DestroyFullStatisticsVector(NativeLayouts.FullStatisticsVector* a) {
        TidyFullStatisticsVector(a);
    }

    internal static unsafe PRM.Utility.MeanStatistics* MeanStatisticsAt(NativeLayouts.MeanStatisticsVector* a, ulong _Pos) {
        // Elements are 40 bytes apart from the stored data pointer. For example, _Pos 2 lands at
        // offset 80. There is no bounds check.
        return (PRM.Utility.MeanStatistics*)((long)(_Pos * 40ul) + *(long*)a);
    }

    /// <summary>
    /// Gives the base that MeanStatisticsAt offsets from, so element 0 there equals this pointer.
    /// </summary>
    internal static unsafe PRM.Utility.MeanStatistics* MeanStatisticsData(NativeLayouts.MeanStatisticsVector* a) {
        return (PRM.Utility.MeanStatistics*)(*(long*)a);
    }

    /// <summary>
    /// Mean statistics vectors are released through their own tidy step.
    /// </summary>
    internal static unsafe void DestroyMeanStatisticsVector(NativeLayouts.MeanStatisticsVector* a) {
        TidyMeanStatisticsVector(a);
    }

    /// <summary>
    /// A native buffer is released through TidyNativeBuffer.
    /// </summary>
    internal static unsafe void DestroyNativeBuffer(NativeLayouts.NativeBuffer* a) {
        TidyNativeBuffer(a);
    }

    /// <summary>
    /// Handle vectors use the same TidyHandleVector call that DestroyHandleTable and
    /// DestroyHistogram reach.
    /// </summary>
    internal static unsafe void DestroyHandleVector(NativeLayouts.HandleVector* a) {
        TidyHandleVector(a);
    }

    /// <summary>
    /// A StatisticsSet is destroyed as the statistics accumulator at its start, the same base
    /// relationship AssignVoltageStatSet depends on.
    /// </summary>
    internal static unsafe void DestroyStatisticsSet(PRM.Utility.StatisticsSet* a) {
        DestroyStatisticsAccumulator(checked((boost.accumulators.StatisticsAccumulator*)a));
    }

    internal static unsafe NativeLayouts.NodeValue* NodeValue(NativeLayouts.NarrowBlock37* a) {
        // The node's value starts 16 bytes past the node address held in the block.
        return (NativeLayouts.NodeValue*)(*(long*)a + 16L);
    }

    /// <summary>
    /// Always returns the exact opposite of IteratorsEqual for the same pair.
    /// </summary>
    [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.U1)]
    internal static unsafe bool IteratorsDiffer(NativeLayouts.NarrowBlock02* a, NativeLayouts.NarrowBlock02* _Right) {
        // Iterators differ when their node pointers differ. No other state is compared.
        return (byte)((byte)(*(long*)a == *(long*)_Right ? 1 : 0) == 0 ? 1 : 0) != 0;
    }

    /// <summary>
    /// The tracked list is released through its own tidy step.
    /// </summary>
    internal static unsafe void DestroyTrackedList(NativeLayouts.TrackedList* a) {
        TidyTrackedList(a);
    }

    /// <summary>
    /// Goes through TidyNodeList below, which destroys the nodes before freeing the head block.
    /// </summary>
    internal static unsafe void DestroyNodeList(NativeLayouts.NodeList* a) {
        TidyNodeList(a);
    }

    /// <summary>
    /// Full statistics are torn down as the full accumulator at their start.
    /// </summary>
    internal static unsafe void DestroyFullStatistics(PRM.Utility.FullStatistics* a) {
        DestroyFullAccumulator(checked((boost.accumulators.FullAccumulator*)a));
    }

    /// <summary>
    /// The address is unchanged, so the extract methods below can read a FullStatistics through
    /// this pointer.
    /// </summary>
    internal static unsafe boost.accumulators.FullAccumulator* AsFullAccumulator(PRM.Utility.FullStatistics* a) {
        return checked((boost.accumulators.FullAccumulator*)a);
    }

    /// <summary>
    /// Count statistics are torn down as their count accumulator.
    /// </summary>
    internal static unsafe void DestroyCountStatistics(PRM.Utility.CountStatistics* a) {
        DestroyCountAccumulator(checked((boost.accumulators.CountAccumulator*)a));
    }

    /// <summary>
    /// Mean statistics are torn down as their mean accumulator.
    /// </summary>
    internal static unsafe void DestroyMeanStatistics(PRM.Utility.MeanStatistics* a) {
        DestroyMeanAccumulator(checked((boost.accumulators.MeanAccumulator*)a));
    }

    /// <summary>
    /// Same address, retyped, so ExtractMean can take a MeanStatistics through its MeanAccumulator
    /// overload.
    /// </summary>
    internal static unsafe boost.accumulators.MeanAccumulator* AsMeanAccumulator(PRM.Utility.MeanStatistics* a) {
        return checked((boost.accumulators.MeanAccumulator*)a);
    }

    internal static unsafe void DestroyBufferVectorHolder(NativeLayouts.BufferVectorHolder* a) {
        // The first 8 bytes hold the owned vector pointer. Zero means nothing is owned and the
        // tidy step is skipped.
        ulong b = (ulong)(*(long*)a);
        if (b != 0ul) {
            // Only the pointed-to vector's contents are tidied; the holder itself is not freed
            // here.
            TidyBufferVector((NativeLayouts.BufferVector*)b);
        }
    }

    /// <summary>
    /// The vector's start serves as its allocator, and the const getter below returns the same
    /// address.
    /// </summary>
    internal static unsafe NativeLayouts.BufferAllocator* GetBufferAllocator(NativeLayouts.BufferVector* a) {
        return checked((NativeLayouts.BufferAllocator*)a);
    }

    internal static unsafe NativeLayouts.BufferAllocator* GetBufferAllocatorConst(NativeLayouts.BufferVector* a) {
        return checked((NativeLayouts.BufferAllocator*)a);
    }

    /// <summary>
    /// _Al is not read, so copying a buffer allocator has no effect.
    /// </summary>
    internal static unsafe NativeLayouts.BufferAllocator* CopyBufferAllocator(NativeLayouts.BufferAllocator* a, NativeLayouts.BufferAllocator* _Al) {
        return a;
    }

    /// <summary>
    /// Neither comparer overload writes into a, so the source comparer or predicate is not read.
    /// </summary>
    internal static unsafe PRM.EntryTable.first_comp* InitEntryComparer(PRM.EntryTable.first_comp* a, PRM.EntryTable.first_comp* copy) {
        return a;
    }

    internal static unsafe PRM.EntryTable.first_comp* InitEntryComparer(PRM.EntryTable.first_comp* a, NativeLayouts.EntryComparer* pred) {
        return a;
    }

    /// <summary>
    /// The cursor's first 8 bytes hold the address of the current double, returned without a null
    /// test.
    /// </summary>
    internal static unsafe double* DoubleCursorValue(NativeLayouts.DoubleCursor* a) {
        return (double*)(*(long*)a);
    }

    /// <summary>
    /// Copying a handle comparer writes nothing into a.
    /// </summary>
    internal static unsafe PRM.HandleTable.first_comp* CopyHandleComparer(PRM.HandleTable.first_comp* a, PRM.HandleTable.first_comp* copy) {
        return a;
    }

    /// <summary>
    /// The data pointer sits in the first 8 bytes, as it does for the statistics vectors.
    /// </summary>
    internal static unsafe NativeLayouts.NativeHandle* HandleVectorData(NativeLayouts.HandleVector* a) {
        return (NativeLayouts.NativeHandle*)(*(long*)a);
    }

    [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.U1)]
    internal static unsafe bool IteratorsEqual(NativeLayouts.NarrowBlock02* a, NativeLayouts.NarrowBlock02* _Right) {
        // Equality is decided by the node pointer alone.
        return (byte)(*(long*)a == *(long*)_Right ? 1 : 0) != 0;
    }

    internal static unsafe NativeLayouts.NodeValue* IteratorValue(NativeLayouts.NarrowBlock02* a) {
        // Like NodeValue, this reads the value 16 bytes into the current node.
        return (NativeLayouts.NodeValue*)(*(long*)a + 16L);
    }

    internal static unsafe void TidyNodeList(NativeLayouts.NodeList* a) {
        // The nodes are destroyed first, using the head pointer read from the list. Only then is
        // the 128-byte head block freed. Reversing the order would walk freed memory.
        DestroyListNodes((NativeLayouts.NodeAllocator*)a, (NativeLayouts.ListNode*)(*(long*)a));
        // The 128 bytes freed here match the per-node size that AllocateListNodes charges.
        delete((void*)(*(long*)a), 128ul);
    }

    /// <summary>
    /// Copies the head node pointer into b, so NodeValue on b then reads 16 bytes into the head
    /// node.
    /// </summary>
    internal static unsafe NativeLayouts.NarrowBlock37* GetListHead(NativeLayouts.NodeList* a, NativeLayouts.NarrowBlock37* b) {
        *(long*)b = *(long*)a;
        return b;
    }

    /// <summary>
    /// _Al is not read; the node allocator is returned unchanged.
    /// </summary>
    internal static unsafe NativeLayouts.NodeAllocator* CopyNodeAllocator(NativeLayouts.NodeAllocator* a, NativeLayouts.NodeAllocator* _Al) {
        return a;
    }

    internal static unsafe void DestroyHandleVectorHolder(NativeLayouts.HandleVectorHolder* a) {
        // A zero pointer means no vector is owned, so there is nothing to tidy.
        ulong b = (ulong)(*(long*)a);
        if (b != 0ul) {
            // As with the buffer holder, only the owned vector's contents are tidied and the
            // holder's storage is left alone.
            TidyHandleVector((NativeLayouts.HandleVector*)b);
        }
    }

    /// <summary>
    /// The storage's start serves as the buffer allocator; the const form returns the same address.
    /// </summary>
    internal static unsafe NativeLayouts.BufferAllocator* GetStorageBufferAllocator(NativeLayouts.BufferVectorStorage* a) {
        return checked((NativeLayouts.BufferAllocator*)a);
    }

    internal static unsafe NativeLayouts.BufferAllocator* GetStorageBufferAllocatorConst(NativeLayouts.BufferVectorStorage* a) {
        return checked((NativeLayouts.BufferAllocator*)a);
    }

    internal static unsafe NativeLayouts.NativeBuffer* AllocateBuffers(NativeLayouts.BufferAllocator* a, ulong _Count) {
        // The limit is ulong.MaxValue / 24, rounded down, so the byte count below cannot wrap.
        // 768614336404564650 * 24 still fits in 64 bits. One more element would not.
        if (_Count > 768614336404564650ul) {
            // For a count above the limit, ThrowLengthError runs before any multiplication takes
            // place.
            ThrowLengthError();
        }
        // For example, 100 buffers take 2400 bytes and go to plain new, while 171 take 4104 bytes
        // and go to the aligned path.
        ulong b = _Count * 24ul;
        void* d;
        // Requests of 4096 bytes or more take the aligned path. Smaller non-zero ones use plain
        // new. A count of zero returns null rather than allocating. Memory from each path must go
        // back through the matching release.
        if (b >= 4096ul) {
            d = AllocateAligned(b);
        } else if (b != 0ul) {
            d = @new(b);
        } else {
            d = null;
        }
        return (NativeLayouts.NativeBuffer*)d;
    }

    /// <summary>
    /// The four container tag assigns copy nothing and return the target.
    /// </summary>
    internal static unsafe boost.container.ContainerTagA* AssignContainerTagA(boost.container.ContainerTagA* a, boost.container.ContainerTagA* A_0) {
        return a;
    }

    internal static unsafe boost.container.ContainerTagB* AssignContainerTagB(boost.container.ContainerTagB* a, boost.container.ContainerTagB* A_0) {
        return a;
    }

    internal static unsafe boost.container.ContainerTagC* AssignContainerTagC(boost.container.ContainerTagC* a, boost.container.ContainerTagC* A_0) {
        return a;
    }

    internal static unsafe boost.container.ContainerTagD* AssignContainerTagD(boost.container.ContainerTagD* a, boost.container.ContainerTagD* A_0) {
        return a;
    }

    /// <summary>
    /// The entry vector's start serves as its allocator.
    /// </summary>
    internal static unsafe NativeLayouts.EntryAllocator* GetEntryAllocator(NativeLayouts.EntryVector* a) {
        return checked((NativeLayouts.EntryAllocator*)a);
    }

    /// <summary>
    /// Nothing is released for any range; A_0 and A_1 are not read.
    /// </summary>
    internal static unsafe void ReleaseEntryRange(NativeLayouts.EntryVector* a, NativeLayouts.VectorEntry* A_0, NativeLayouts.VectorEntry* A_1) {
    }

    /// <summary>
    /// Leaves every entry between _First and _Last as it is; no per-element cleanup happens here.
    /// </summary>
    internal static unsafe void DestroyEntryRange(NativeLayouts.EntryVector* a, NativeLayouts.VectorEntry* _First, NativeLayouts.VectorEntry* _Last) {
    }

    /// <summary>
    /// The full statistics vector's start serves as its allocator.
    /// </summary>
    internal static unsafe NativeLayouts.FullStatisticsAllocator* GetFullStatisticsAllocator(NativeLayouts.FullStatisticsVector* a) {
        return checked((NativeLayouts.FullStatisticsAllocator*)a);
    }

    /// <summary>
    /// Unlike DestroyFullStatistics, this range form runs no accumulator teardown on the elements
    /// between _First and _Last.
    /// </summary>
    internal static unsafe void DestroyFullStatisticsRange(NativeLayouts.FullStatisticsVector* a, PRM.Utility.FullStatistics* _First, PRM.Utility.FullStatistics* _Last) {
    }

    internal static unsafe NativeLayouts.MeanStatisticsAllocator* GetMeanStatisticsAllocator(NativeLayouts.MeanStatisticsVector* a) {
        return checked((NativeLayouts.MeanStatisticsAllocator*)a);
    }

    /// <summary>
    /// The mean statistics range form likewise leaves every element untouched.
    /// </summary>
    internal static unsafe void DestroyMeanStatisticsRange(NativeLayouts.MeanStatisticsVector* a, PRM.Utility.MeanStatistics* _First, PRM.Utility.MeanStatistics* _Last) {
    }

    /// <summary>
    /// The buffer's start doubles as its cursor.
    /// </summary>
    internal static unsafe NativeLayouts.NativeCursor* GetNativeCursor(NativeLayouts.NativeBuffer* a) {
        return checked((NativeLayouts.NativeCursor*)a);
    }

    /// <summary>
    /// Nothing is done for the doubles between _First and _Last.
    /// </summary>
    internal static unsafe void DestroyDoubleRange(NativeLayouts.NativeBuffer* a, double* _First, double* _Last) {
    }

    /// <summary>
    /// The handle vector's start serves as its allocator, in both the const and non-const getter.
    /// </summary>
    internal static unsafe NativeLayouts.HandleAllocator* GetHandleAllocator(NativeLayouts.HandleVector* a) {
        return checked((NativeLayouts.HandleAllocator*)a);
    }

    internal static unsafe NativeLayouts.HandleAllocator* GetHandleAllocatorConst(NativeLayouts.HandleVector* a) {
        return checked((NativeLayouts.HandleAllocator*)a);
    }

    /// <summary>
    /// No per-handle teardown is run for the range.
    /// </summary>
    internal static unsafe void DestroyHandleRange(NativeLayouts.HandleVector* a, NativeLayouts.NativeHandle* _First, NativeLayouts.NativeHandle* _Last) {
    }

    /// <summary>
    /// _Al is not read; copying the handle allocator has no effect.
    /// </summary>
    internal static unsafe NativeLayouts.HandleAllocator* CopyHandleAllocator(NativeLayouts.HandleAllocator* a, NativeLayouts.HandleAllocator* _Al) {
        return a;
    }

    /// <summary>
    /// Stores only the node pointer; _Plist is not recorded, so IteratorsEqual and IteratorsDiffer
    /// compare on the node alone.
    /// </summary>
    internal static unsafe NativeLayouts.NarrowBlock02* InitListIterator(NativeLayouts.NarrowBlock02* a, NativeLayouts.ListNode* _Pnode, NativeLayouts.WideBlock17* _Plist) {
        *(long*)a = (long)_Pnode;
        return a;
    }

    /// <summary>
    /// The node pointer storage's start serves as its allocator.
    /// </summary>
    internal static unsafe NativeLayouts.NodePointerAllocator* GetNodePointerAllocator(NativeLayouts.NodePointerStorage* a) {
        return checked((NativeLayouts.NodePointerAllocator*)a);
    }

    /// <summary>
    /// The list is left unchanged; no iterators are released.
    /// </summary>
    internal static unsafe void ReleaseListIterators(NativeLayouts.WideBlock17* a) {
    }

    /// <summary>
    /// The node list's start serves as its node allocator, the same retyping TidyNodeList uses for
    /// DestroyListNodes.
    /// </summary>
    internal static unsafe NativeLayouts.NodeAllocator* GetNodeAllocator(NativeLayouts.NodeList* a) {
        return checked((NativeLayouts.NodeAllocator*)a);
    }

    internal static unsafe NativeLayouts.NodeAllocator* GetNodeAllocatorConst(NativeLayouts.NodeList* a) {
        return checked((NativeLayouts.NodeAllocator*)a);
    }

    /// <summary>
    /// Each storage getter from here on retypes the storage start as its allocator or cursor,
    /// keeping the address.
    /// </summary>
    internal static unsafe NativeLayouts.EntryAllocator* GetStorageEntryAllocator(NativeLayouts.EntryVectorStorage* a) {
        return checked((NativeLayouts.EntryAllocator*)a);
    }

    internal static unsafe NativeLayouts.FullStatisticsAllocator* GetStorageFullStatisticsAllocator(NativeLayouts.FullStatisticsStorage* a) {
        return checked((NativeLayouts.FullStatisticsAllocator*)a);
    }

    internal static unsafe NativeLayouts.MeanStatisticsAllocator* GetStorageMeanStatisticsAllocator(NativeLayouts.MeanStatisticsStorage* a) {
        return checked((NativeLayouts.MeanStatisticsAllocator*)a);
    }

    internal static unsafe NativeLayouts.NativeCursor* GetStorageNativeCursor(NativeLayouts.DoubleVectorStorage* a) {
        return checked((NativeLayouts.NativeCursor*)a);
    }

    internal static unsafe NativeLayouts.HandleAllocator* GetStorageHandleAllocator(NativeLayouts.HandleVectorStorage* a) {
        return checked((NativeLayouts.HandleAllocator*)a);
    }

    internal static unsafe NativeLayouts.HandleAllocator* GetStorageHandleAllocatorConst(NativeLayouts.HandleVectorStorage* a) {
        return checked((NativeLayouts.HandleAllocator*)a);
    }

    /// <summary>
    /// The size split below means a handle block above 4095 bytes never goes through plain new.
    /// </summary>
    internal static unsafe NativeLayouts.NativeHandle* AllocateHandles(NativeLayouts.HandleAllocator* a, ulong _Count) {
        // The limit is ulong.MaxValue / 16, so _Count * 16 cannot overflow.
        if (_Count > 1152921504606846975ul) {
            ThrowLengthError();
        }
        // For example, 255 handles take 4080 bytes and use new, while 256 take exactly 4096 and
        // use the aligned path.
        ulong b = _Count * 16ul;
        void* d;
        // Same size split as AllocateBuffers: 4096 bytes or more goes to the aligned path, zero
        // gives null.
        if (b >= 4096ul) {
            d = AllocateAligned(b);
        } else if (b != 0ul) {
            d = @new(b);
        } else {
            d = null;
        }
        return (NativeLayouts.NativeHandle*)d;
    }

    internal static unsafe NativeLayouts.NarrowBlock37* AllocateNodePointers(NativeLayouts.NodePointerAllocator* a, ulong _Count) {
        // The limit is ulong.MaxValue / 8, so _Count * 8 cannot overflow. For example, a count of
        // 512 gives 4096 bytes and takes the aligned path.
        if (_Count > 2305843009213693951ul) {
            ThrowLengthError();
        }
        ulong b = _Count * 8ul;
        void* d;
        if (b >= 4096ul) {
            d = AllocateAligned(b);
        } else if (b != 0ul) {
            d = @new(b);
        } else {
            d = null;
        }
        // A zero count returns null, so callers must allow a null node-pointer block for an empty
        // request.
        return (NativeLayouts.NarrowBlock37*)d;
    }

    internal static unsafe NativeLayouts.NodeAllocator* GetStorageNodeAllocator(NativeLayouts.NodeListStorage* a) {
        return checked((NativeLayouts.NodeAllocator*)a);
    }

    internal static unsafe NativeLayouts.NodeAllocator* GetStorageNodeAllocatorConst(NativeLayouts.NodeListStorage* a) {
        return checked((NativeLayouts.NodeAllocator*)a);
    }

    /// <summary>
    /// The accumulator wrapper assigns copy nothing from that and return the target.
    /// </summary>
    internal static unsafe boost.accumulators.detail.AccumulatorWrapperA* AssignAccumulatorWrapperA(boost.accumulators.detail.AccumulatorWrapperA* a, boost.accumulators.detail.AccumulatorWrapperA* that) {
        return a;
    }

    internal static unsafe NativeLayouts.ListNode* AllocateListNodes(NativeLayouts.NodeAllocator* a, ulong _Count) {
        // The limit is ulong.MaxValue / 128, so _Count * 128 cannot overflow. Since each node is
        // 128 bytes, any count of 32 or more reaches the aligned path.
        if (_Count > 144115188075855871ul) {
            ThrowLengthError();
        }
        // For example, 31 nodes give 3968 bytes and go through plain new.
        ulong b = _Count * 128ul;
        void* d;
        // Same 4096-byte split as the other allocators. A count of zero returns null.
        if (b >= 4096ul) {
            d = AllocateAligned(b);
        } else if (b != 0ul) {
            d = @new(b);
        } else {
            d = null;
        }
        return (NativeLayouts.ListNode*)d;
    }

    internal static unsafe boost.accumulators.detail.AccumulatorWrapperB* AssignAccumulatorWrapperB(boost.accumulators.detail.AccumulatorWrapperB* a, boost.accumulators.detail.AccumulatorWrapperB* that) {
        return a;
    }

    internal static unsafe boost.accumulators.detail.AccumulatorWrapperC* AssignAccumulatorWrapperC(boost.accumulators.detail.AccumulatorWrapperC* a, boost.accumulators.detail.AccumulatorWrapperC* that) {
        return a;
    }

    /// <summary>
    /// The overload is chosen by accumulator type: a MeanAccumulator goes to MeanOf, and the
    /// extractor itself is not read.
    /// </summary>
    internal static unsafe double ExtractMean(boost.accumulators.MeanExtractor* a, boost.accumulators.MeanAccumulator* arg1) {
        return MeanOf(arg1);
    }

    /// <summary>
    /// A FullAccumulator goes to FullMeanOf instead, so AsFullAccumulator output can be passed
    /// here.
    /// </summary>
    internal static unsafe double ExtractMean(boost.accumulators.MeanExtractor* a, boost.accumulators.FullAccumulator* arg1) {
        return FullMeanOf(arg1);
    }

    /// <summary>
    /// The full accumulator's count comes back unsigned, the same form GetCount returns.
    /// </summary>
    internal static unsafe ulong ExtractCount(boost.accumulators.CountExtractor* a, boost.accumulators.FullAccumulator* arg1) {
        return FullCountOf(arg1);
    }

    /// <summary>
    /// The value extractor forwards to FullValueOf without reading the extractor.
    /// </summary>
    internal static unsafe double ExtractValue(boost.accumulators.ValueExtractor* a, boost.accumulators.FullAccumulator* arg1) {
        return FullValueOf(arg1);
    }

    internal static unsafe double ExtractStoredValue(boost.accumulators.StoredValueExtractor* a, boost.accumulators.FullAccumulator* arg1) {
        // Reads the stored double directly from the accumulator's stored-value slot.
        boost.accumulators.detail.StoredValue* f = GetStoredValue(arg1);
        return *(double*)f;
    }

    internal static DRANONO.IModelEntity CloneSilentWatchConstraint(MDT.PRM.SilentWatchConstraint toClone, DRANONO.Model forModel, [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.U1)] bool copyUID) {
        // Both null and non-Microgrid models are rejected with ApplicationError. The clone is
        // built only against a Microgrid.
        if (object.ReferenceEquals(forModel, null)) {
            // string.Concat with a single argument returns that string, so the message is just the
            // interpolated text.
            throw new Common.Exceptions.ApplicationError(string.Concat($"Attempt to clone {toClone.GetTypeAndIDString()} for a null model."));
        }
        MDT.Microgrid a = (object)forModel as MDT.Microgrid;
        // forModel is known to be non-null here, so a null result means it is some other model
        // type. Its type and ID are named in the message.
        if (object.ReferenceEquals(a, null)) {
            throw new Common.Exceptions.ApplicationError(string.Concat(string.Concat($"Attempt to clone {toClone.GetTypeAndIDString()} without providing a Microgrid model.  Received a ", forModel.GetTypeAndIDString())));
        }
        // copyUID is forwarded unchanged to the SilentWatchConstraint copy constructor, which
        // decides what the copy keeps.
        return new MDT.PRM.SilentWatchConstraint(toClone, a, copyUID);
    }

    /// <summary>
    /// Each other SilentWatchConstraint on the sender's microgrid yields one entry naming the
    /// sender, its microgrid and the other constraint.
    /// </summary>
    internal static Common.Logging.Log CheckDuplicateSilentWatchConstraints(Common.Logging.Log errLog, MDT.PRM.SilentWatchConstraint sender, int errTag, Common.Logging.LogEntryManager<int> LOGENTMGR) {
        // ValidateLog takes errLog by ref and may replace it. The possibly new log is what gets
        // returned.
        Common.Logging.UtilFuncs.ValidateLog(ref errLog);
        object[] a;
        // The non-generic enumerator yields each item as object, so every constraint has to be
        // cast before use.
        System.Collections.IEnumerator b = sender.Microgrid.Constraints.GetEnumerator();
        System.IDisposable d;
        try {
            while (b.MoveNext()) {
                MDT.PRM.SilentWatchConstraint f;
                object i = b.Current;
                // The constraint being checked is also in the Microgrid's list, so it is skipped
                // by reference to avoid reporting itself.
                if (object.ReferenceEquals(i, sender)) {
                    continue;
                }
                // Constraints of other types, and null items, give null here and are passed over.
                f = i as MDT.PRM.SilentWatchConstraint;
                if (object.ReferenceEquals(f, null)) {
                    continue;
                }
                // One entry is logged for each other silent-watch constraint found. With three in
                // a Microgrid, each check adds two entries. AddEntryIf decides whether an entry is
                // actually written.
                a = new object[3];
                // The three slots fill the message registered under errTag in order: sender,
                // microgrid, other constraint.
                a[0] = Common.Util.UtilFuncs.FirstCharUpper(sender.GetTypeAndIDString());
                a[1] = Common.Util.UtilFuncs.FirstCharUpper(sender.Microgrid.GetTypeAndIDString());
                a[2] = Common.Util.UtilFuncs.FirstCharUpper(f.GetTypeAndIDString());
                LOGENTMGR.AddEntryIf<string>(errTag, errLog, sender, MDT.Driver.LogEntryRegistry, a);
            }
        } finally {
            // The enumerator is disposed in finally, so it is released even when logging throws.
            d = b as System.IDisposable;
            if ((d != null)) {
                d.Dispose();
            }
        }
        return errLog;
    }

    internal static Common.Logging.Log CheckSilentWatchImprovementType(Common.Logging.Log errLog, MDT.PRM.SilentWatchConstraint sender, int errTag, DRANONO.ImprovementType badImpType, Common.Logging.LogEntryManager<int> LOGENTMGR) {
        // The general improvement-type check runs first and may replace errLog. The specific
        // badImpType test then logs into that result.
        errLog = sender.TestImprovementType(sender.ImprovementType, errLog);
        // Only an exact match triggers the entry; any other type leaves the log as
        // TestImprovementType returned it.
        if (sender.ImprovementType == badImpType) {
            object[] a = new object[3];
            a[0] = Common.Util.UtilFuncs.FirstCharUpper(sender.GetTypeAndIDString());
            a[1] = Common.Util.UtilFuncs.FirstCharUpper(sender.Microgrid.GetTypeAndIDString());
            // The third argument is the enum's display name, not the raw value.
            a[2] = Common.Util.UtilFuncs.GetEnumDisplayValue<DRANONO.ImprovementType>(sender.ImprovementType, "Name");
            // The log from TestImprovementType receives this entry too, so both checks report into
            // one log.
            LOGENTMGR.AddEntryIf<string>(errTag, errLog, sender, MDT.Driver.LogEntryRegistry, a);
        }
        return errLog;
    }

    /// <summary>
    /// The pointer comes back unchanged, with no null or range test.
    /// </summary>
    internal static unsafe NativeLayouts.NativeBuffer* UncheckedBuffer(NativeLayouts.NativeBuffer* _Ptr) {
        return _Ptr;
    }

    internal static unsafe NativeLayouts.NativeBuffer* MoveBuffers(NativeLayouts.BufferVector* a, NativeLayouts.NativeBuffer* _First, NativeLayouts.NativeBuffer* _Last, NativeLayouts.NativeBuffer* _Dest) {
        // The move goes into uninitialized storage at _Dest. The vector itself serves as the
        // allocator.
        return UninitializedMoveBuffers(_First, _Last, _Dest, checked((NativeLayouts.BufferAllocator*)a));
    }

    /// <summary>
    /// Reads the 8-byte slot _It points to and returns its content as a node-pointer block.
    /// </summary>
    internal static unsafe NativeLayouts.NarrowBlock37* DereferenceNodePointer(NativeLayouts.NarrowBlock37** _It) {
        return (NativeLayouts.NarrowBlock37*)(*(long*)_It);
    }

    /// <summary>
    /// Stores the accumulator's address in the first 8 bytes of b; the keyword tag a is not read.
    /// </summary>
    internal static unsafe boost.parameter.aux.TaggedArgumentA* BindCountArgument(boost.parameter.KeywordTag* a, boost.parameter.aux.TaggedArgumentA* b, boost.accumulators.CountAccumulator* x) {
        *(long*)b = (long)x;
        return b;
    }

    /// <summary>
    /// The pack holds only the address of its tagged argument, so args must stay valid while the
    /// pack is used.
    /// </summary>
    internal static unsafe boost.accumulators.detail.ArgumentPackHolderA* InitArgumentPackA(boost.accumulators.detail.ArgumentPackHolderA* a, boost.parameter.aux.TaggedArgumentA* args) {
        *(long*)a = (long)args;
        return a;
    }

    /// <summary>
    /// Passes the pointer straight through; the bool is not read or copied.
    /// </summary>
    internal static unsafe bool* ForwardBool(bool* _Arg) {
        return _Arg;
    }

    /// <summary>
    /// Same binding as BindCountArgument, for a basic accumulator.
    /// </summary>
    internal static unsafe boost.parameter.aux.TaggedArgumentB* BindBasicArgument(boost.parameter.KeywordTag* a, boost.parameter.aux.TaggedArgumentB* b, boost.accumulators.BasicAccumulator* x) {
        *(long*)b = (long)x;
        return b;
    }

    /// <summary>
    /// Like the A pack, this holds only the address of args.
    /// </summary>
    internal static unsafe boost.accumulators.detail.ArgumentPackHolderB* InitArgumentPackB(boost.accumulators.detail.ArgumentPackHolderB* a, boost.parameter.aux.TaggedArgumentB* args) {
        *(long*)a = (long)args;
        return a;
    }

    /// <summary>
    /// ForwardEntry and MoveEntry both hand back the same pointer; no entry is copied or moved.
    /// </summary>
    internal static unsafe NativeLayouts.VectorEntry* ForwardEntry(NativeLayouts.VectorEntry* _Arg) {
        return _Arg;
    }

    internal static unsafe NativeLayouts.VectorEntry* MoveEntry(NativeLayouts.VectorEntry* _Arg) {
        return _Arg;
    }

    /// <summary>
    /// Returns the entry pointer unchanged, with no range test.
    /// </summary>
    internal static unsafe NativeLayouts.VectorEntry* UncheckedEntry(NativeLayouts.VectorEntry* _Ptr) {
        return _Ptr;
    }

    internal static unsafe NativeLayouts.NativeHandle* MoveHandles(NativeLayouts.HandleVector* a, NativeLayouts.NativeHandle* _First, NativeLayouts.NativeHandle* _Last, NativeLayouts.NativeHandle* _Dest) {
        // Handles are moved into raw storage at _Dest, using the vector as allocator.
        return UninitializedMoveHandles(_First, _Last, _Dest, checked((NativeLayouts.HandleAllocator*)a));
    }

    /// <summary>
    /// Same binding as BindCountArgument, for a statistics accumulator: only its address is stored
    /// in b.
    /// </summary>
    internal static unsafe boost.parameter.aux.TaggedArgumentC* BindStatisticsArgument(boost.parameter.KeywordTag* a, boost.parameter.aux.TaggedArgumentC* b, boost.accumulators.StatisticsAccumulator* x) {
        *(long*)b = (long)x;
        return b;
    }
}

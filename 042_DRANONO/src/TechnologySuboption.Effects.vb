Partial Public MustInherit Class TechnologySuboption

    Partial Public MustInherit Class EffectDataStructure(Of EntityT As IStringAndUniquelyIdentified)

        ''' <summary>
        ''' Two effect structures are equal when they are of the same type and hold the same values
        ''' for the same entity; <see cref="Equals(EffectDataStructure(Of EntityT), GUIDMapManager)"/> decides.
        ''' </summary>
        Public Shared Operator =(o1 As EffectDataStructure(Of EntityT), o2 As EffectDataStructure(Of EntityT)) As Boolean
            If o1 Is o2 Then Return True
            If o1 Is Nothing OrElse o2 Is Nothing Then Return False
            Return o1.Equals(o2, Nothing)
        End Operator

        ''' <summary>
        ''' Compares type and entity; the entity of <paramref name="other"/> is matched through
        ''' <paramref name="idMap"/> when one is given. Derived structures add their values.
        ''' </summary>
        Public Overridable Overloads Function Equals(other As EffectDataStructure(Of EntityT), idMap As GUIDMapManager) As Boolean
            If other Is Nothing OrElse other.GetType() IsNot Me.GetType() Then Return False
            If Entity Is Nothing OrElse other.Entity Is Nothing Then Return Entity Is Nothing AndAlso other.Entity Is Nothing
            Dim otherID As Guid = other.Entity.GUID
            If idMap IsNot Nothing Then otherID = idMap.ResolvedID(otherID)
            Return Entity.GUID = otherID
        End Function

    End Class

    Partial Public MustInherit Class EffectMatrix(Of EntityT As IStringAndUniquelyIdentified, EffectT)

        Public Shared Operator =(em1 As EffectMatrix(Of EntityT, EffectT), em2 As EffectMatrix(Of EntityT, EffectT)) As Boolean
            If em1 Is em2 Then Return True
            If em1 Is Nothing OrElse em2 Is Nothing Then Return False
            Return em1.Equals(em2, Nothing)
        End Operator

        ''' <summary>Adds the defaults and the three date-by-date effect tables to the base comparison.</summary>
        Public Overrides Function Equals(other As EffectDataStructure(Of EntityT), idMap As GUIDMapManager) As Boolean
            If Not MyBase.Equals(other, idMap) Then Return False
            Dim o = DirectCast(other, EffectMatrix(Of EntityT, EffectT))
            Return Object.Equals(_defImplEff, o._defImplEff) AndAlso Object.Equals(_defSusEff, o._defSusEff) AndAlso
                   Object.Equals(_defSalEff, o._defSalEff) AndAlso
                   SameTable(_implEffs, o._implEffs) AndAlso SameTable(_susEffs, o._susEffs) AndAlso SameTable(_salEffs, o._salEffs)
        End Function

        Private Shared Function SameTable(t1 As Common.Collections.SortedList(Of Date, Common.Collections.SortedList(Of Date, EffectT)), t2 As Common.Collections.SortedList(Of Date, Common.Collections.SortedList(Of Date, EffectT))) As Boolean
            Dim n1 As Integer = If(t1 Is Nothing, 0, t1.Count), n2 As Integer = If(t2 Is Nothing, 0, t2.Count)
            If n1 <> n2 Then Return False
            If n1 = 0 Then Return True
            For Each row In t1
                Dim other As Common.Collections.SortedList(Of Date, EffectT) = Nothing
                If Not t2.TryGetValue(row.Key, other) OrElse row.Value.Count <> other.Count Then Return False
                For Each cell In row.Value
                    Dim v As EffectT = Nothing
                    If Not other.TryGetValue(cell.Key, v) OrElse Not Object.Equals(cell.Value, v) Then Return False
                Next
            Next
            Return True
        End Function

    End Class

    Partial Public MustInherit Class EffectMap(Of EntityT As IStringAndUniquelyIdentified, EffectT)

        ''' <summary>The effects by implementation date: for each, the effect over each date range.</summary>
        Protected _mods As Common.Collections.Dictionary(Of Date, DateRangeMap(Of EffectT))

        Public Shared Operator =(o1 As EffectMap(Of EntityT, EffectT), o2 As EffectMap(Of EntityT, EffectT)) As Boolean
            If o1 Is o2 Then Return True
            If o1 Is Nothing OrElse o2 Is Nothing Then Return False
            Return o1.Equals(o2, Nothing)
        End Operator

        ''' <summary>Adds the default effect and the maps of every implementation date to the base comparison.</summary>
        Public Overrides Function Equals(other As EffectDataStructure(Of EntityT), idMap As GUIDMapManager) As Boolean
            If Not MyBase.Equals(other, idMap) Then Return False
            Dim o = DirectCast(other, EffectMap(Of EntityT, EffectT))
            If Not Object.Equals(_defEff, o._defEff) OrElse _mods.Count <> o._mods.Count Then Return False
            For Each kvp In _mods
                Dim otherMap As DateRangeMap(Of EffectT) = Nothing
                If Not o._mods.TryGetValue(kvp.Key, otherMap) OrElse Not kvp.Value.Equals(otherMap) Then Return False
            Next
            Return True
        End Function

    End Class

    Partial Protected Class EffectMatrixImpl(Of EntityT As IStringAndUniquelyIdentified, EffectT)

        ''' <summary>Sets the effect at <paramref name="atDate"/> of an implementation at <paramref name="implDt"/>.</summary>
        Public Sub SetImplementationEffect(implDt As Date, atDate As Date, eff As EffectT)
            TestImplDates(implDt, atDate)
            SetCell(_implEffs, implDt, atDate, eff)
        End Sub

        ''' <summary>Sets the sustainment effect at <paramref name="sustainDate"/> of an implementation at <paramref name="implDt"/>.</summary>
        Public Sub SetSustainmentEffect(implDt As Date, sustainDate As Date, eff As EffectT)
            TestSustainDates(implDt, sustainDate)
            SetCell(_susEffs, implDt, sustainDate, eff)
        End Sub

        ''' <summary>Sets the salvage effect at <paramref name="salvageDate"/> of an implementation at <paramref name="implDt"/>.</summary>
        Public Sub SetSalvageEffect(implDt As Date, salvageDate As Date, eff As EffectT)
            TestSalvageDates(implDt, salvageDate)
            SetCell(_salEffs, implDt, salvageDate, eff)
        End Sub

        Private Shared Sub SetCell(table As Common.Collections.SortedList(Of Date, Common.Collections.SortedList(Of Date, EffectT)),
                                   implDt As Date, atDate As Date, eff As EffectT)
            Dim row As Common.Collections.SortedList(Of Date, EffectT) = Nothing
            If Not table.TryGetValue(implDt, row) Then
                row = New Common.Collections.SortedList(Of Date, EffectT)()
                table(implDt) = row
            End If
            row(atDate) = eff
        End Sub

    End Class

End Class

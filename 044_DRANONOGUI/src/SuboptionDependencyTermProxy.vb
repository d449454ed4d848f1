' Presents one or more suboption dependency terms through a single Elements list of the suboption
' string IDs they all share, in the first term's order, or an empty list when they differ. Adding
' or removing a term, or an ID or suboption change on a term, rebuilds the list. ID changes always
' raise PropertyChanged, while suboption list changes raise it only when events are not suspended.
' Canceled list edits merge their logs into one change record and count as failures.
Imports Common.Collections
Imports Common.Events

''' <summary>
''' Proxy for a <see cref="SuboptionDependencyTerm"/>.
''' </summary>
Public Class SuboptionDependencyTermProxy
	Inherits EntityProxy(Of SuboptionDependencyTerm)

	''' <summary>
	''' Shared by all tracked terms: the cancel handlers merge logs into it and raise its failure
	''' count, and EventsSuspended gates the suboption notifications.
	''' </summary>
	Private _chngInfo As ChangeInfo
	Private ReadOnly _elems As New List(Of String)(5)

	Public ReadOnly Property Elements As IReadOnlyList(Of String)
		Get
			Return _elems
		End Get
	End Property

	Protected Overrides Sub OnEntityAdded(ent As SuboptionDependencyTerm)
		MyBase.OnEntityAdded(ent)
		RebuildElements()
	End Sub
	Protected Overrides Sub OnEntityRemoved(ent As SuboptionDependencyTerm)
		MyBase.OnEntityRemoved(ent)
		RebuildElements()
	End Sub

	Protected Overrides Sub AddEntityHandlers(ent As SuboptionDependencyTerm)
		MyBase.AddEntityHandlers(ent)
		If ent Is Nothing Then Exit Sub

		' One handler serves both the added and removed events, and one serves both cancel events,
		' so RemoveEntityHandlers must detach exactly this set.
		AddHandler ent.ChangedStringID, AddressOf term_ChangedStringID
		AddHandler ent.AddedSuboption, AddressOf term_AddedRemovedSuboption
		AddHandler ent.AddSuboptionCanceled, AddressOf term_AddRemoveSuboptionCanceled
		AddHandler ent.RemovedSuboption, AddressOf term_AddedRemovedSuboption
		AddHandler ent.RemoveSuboptionCanceled, AddressOf term_AddRemoveSuboptionCanceled
	End Sub
	Protected Overrides Sub RemoveEntityHandlers(ent As SuboptionDependencyTerm)
		MyBase.RemoveEntityHandlers(ent)
		If ent Is Nothing Then Exit Sub

		RemoveHandler ent.ChangedStringID, AddressOf term_ChangedStringID
		RemoveHandler ent.AddedSuboption, AddressOf term_AddedRemovedSuboption
		RemoveHandler ent.AddSuboptionCanceled, AddressOf term_AddRemoveSuboptionCanceled
		RemoveHandler ent.RemovedSuboption, AddressOf term_AddedRemovedSuboption
		RemoveHandler ent.RemoveSuboptionCanceled, AddressOf term_AddRemoveSuboptionCanceled
	End Sub

	Private Sub term_ChangedStringID(sender As Common.Identified.IStringIdentified, args As ModifiedValueWithUndoEventArgs(Of String))
		RebuildElements()
		RaisePropertyChanged("Elements")
	End Sub
	Private Sub term_AddedRemovedSuboption(sender As SuboptionDependencyTerm, args As ModifiedListWithUndoEventArgs(Of TechnologySuboption))
		RebuildElements()
		If Not _chngInfo.EventsSuspended Then RaisePropertyChanged("Elements")
	End Sub
	Private Sub term_AddRemoveSuboptionCanceled(sender As SuboptionDependencyTerm, args As ModifyListCanceledEventArgs(Of TechnologySuboption))
		If _chngInfo.Log IsNot Nothing Then _chngInfo.Log.Merge(args.Log)
		_chngInfo.FailCount += 1
	End Sub

	''' <summary>Rebuilds <see cref="Elements"/> from <see cref="Entities"/>.</summary>
	Private Sub RebuildElements()
		_elems.Clear()
		If Entities.Count = 0 Then Exit Sub
		Dim i, n As Integer

		' If any term has a different suboption count, the sets cannot match, so Elements stays
		' empty.
		n = Entities(0).Suboptions.Count
		For i = 1 To Entities.Count - 1
			If Entities(i).Suboptions.Count <> n Then Exit Sub
		Next
		For Each tp In Entities(0).Suboptions
			_elems.Add(tp.StringID)
		Next

		Dim [rem] As HashSet(Of String) = New HashSet(Of String)(_elems)
		For i = 1 To Entities.Count - 1
			For Each tp In Entities(i).Suboptions
				' Remove fails when a term holds an ID that the first term lacks or repeats an ID.
				' For example, {a,b} against {a,c} fails on c, while {b,a} passes and Elements
				' stays [a,b].
				If Not [rem].Remove(tp.StringID) Then
					' Occurs if not all terms have the same set of suboptions.
					_elems.Clear()
					Exit Sub
				End If
			Next

			CopyTo(_elems, [rem])
		Next
	End Sub

	Sub New(tag As Object)
		MyBase.New(tag)
	End Sub

End Class

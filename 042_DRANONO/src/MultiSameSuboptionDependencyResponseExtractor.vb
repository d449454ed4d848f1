' Finds, in any response set, the suboption dependency that matches a main one, and returns that
' set's response for it. A dependency matches when NonGUIDEquals reports it equal to the main one.
' Each match is cached under the set's owner, so later calls for that owner skip the scan.
Imports Common.Databinding
Imports Common.Entities

Public Class MultiSameSuboptionDependencyResponseExtractor
	Implements IResponseExtractor


	#Region " Private Properties "

	Private ReadOnly _sods As UIDDictionary(Of IEntity, SuboptionDependency)

	#End Region


	#Region " IResponseExtractor "

	Public ReadOnly Property MainSuboptionDependency() As SuboptionDependency
		Get
			Return _sods.First.Value
		End Get
	End Property

	Public ReadOnly Property Response(ByVal respSet As ResponseSet) As Response Implements IResponseExtractor.Response
		Get
			Dim SOD As SuboptionDependency = FindSuboptionDependency(respSet)
			' When the set has no matching dependency, the caller gets Nothing rather than an
			' error.
			If SOD Is Nothing Then Return Nothing Else Return respSet.Response(SOD)
		End Get
	End Property

	#End Region

	#Region " Methods "

	Protected Function FindSuboptionDependency(ByVal respSet As ResponseSet) As SuboptionDependency
		Dim sod As SuboptionDependency = Nothing
		' The constructor seeds the cache with the main dependency under its own owner, so sets
		' owned by that owner return it with no scan.
		If _sods.TryGetValue(respSet.Owner, sod) Then Return sod
		Dim mainSOD As SuboptionDependency = MainSuboptionDependency
		For Each sod In respSet.SuboptionDependencies
			If sod.NonGUIDEquals(mainSOD) Then
				_sods.Add(respSet.Owner, sod)
				Return sod
			End If
		Next sod
		' A miss is not cached, so a set with no match is scanned again on every call.
		Return Nothing
	End Function

	#End Region

	#Region " Constructor "

	Public Sub New(ByVal mainSOD As SuboptionDependency)
		_sods = New UIDDictionary(Of IEntity, SuboptionDependency)(10) From {
			{mainSOD.Owner, mainSOD}
		}
	End Sub

	#End Region

End Class

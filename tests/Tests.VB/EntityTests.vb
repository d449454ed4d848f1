Imports Common.Entities
Imports Common.Identified
Imports Common.Serialization

''' <summary>
''' TestEntity is a minimal concrete Entity for these tests. Each constructor passes a name, or an
''' empty one, to the base with two True flags. Clone builds a copy through the copy constructor,
''' and copyUID decides whether the copy keeps the GUID.
''' </summary>
<Serializable()> Public Class TestEntity
    Inherits Entity
    Public Sub New()
        MyBase.New("", True, True)
    End Sub
    Public Sub New(name As String)
        MyBase.New(name, True, True)
    End Sub
    Public Sub New(copy As TestEntity, copyUID As Boolean)
        MyBase.New(copy, copyUID)
    End Sub
    Public Overrides ReadOnly Property TypeName As String
        Get
            Return "test entity"
        End Get
    End Property
    Public Overrides Function Clone(Optional copyUID As Boolean = False) As IEntity
        Return New TestEntity(Me, copyUID)
    End Function
End Class

Public Class EntityTests
    <Fact> Public Sub EntitySurvivesABinarySaveAndLoad()
        Dim orig As New TestEntity("Pump A")
        orig.Notes = "Check seals. TODO replace gasket"
        ' A GUID in "N" format gives the temp file a unique name on each run. The Finally block
        ' deletes the file even when an assert fails.
        Dim file As String = IO.Path.Combine(IO.Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".bin")
        Try
            Assert.False(New BinarySerializer(file).Save("TEST", orig).HasErrors)
            ' The target starts with an empty name. The Load under the same key "TEST" must bring
            ' back the GUID, name and notes, and Equals must then hold.
            Dim back As New TestEntity()
            Assert.False(New BinarySerializer(file).Load("TEST", back).HasErrors)
            Assert.Equal(orig.GUID, back.GUID)
            Assert.Equal("Pump A", back.StringID)
            Assert.Equal(orig.Notes, back.Notes)
            Assert.True(orig.Equals(back, New GUIDMapManager()))
        Finally
            IO.File.Delete(file)
        End Try
    End Sub

    <Fact> Public Sub EntityComparesWithNothing()
        Dim ent As New TestEntity("Pump A")
        ' Comparing an entity with Nothing must give False for = and True for <>, not throw.
        Assert.False(ent = Nothing)
        Assert.True(ent <> Nothing)
    End Sub

    <Fact> Public Sub ToDoWithAnUnderscoreIsRemoved()
        Dim ent As New TestEntity("Pump A")
        ent.Notes = "Check seals. TODO replace gasket_2"
        Assert.True(ent.RemoveToDo("replace gasket_2"))
        Assert.DoesNotContain("TODO", ent.Notes)
    End Sub

    <Fact> Public Sub GUIDOnlyComparerMatchesByGUIDAlone()
        Dim a As New TestEntity("Pump A"), b As New TestEntity("Pump B")
        ' b takes a's GUID but keeps its own name. The GUID-only comparer must call a and b equal,
        ' and must not match a fresh entity that has a's name and a new GUID.
        b.ResetUID(a.GUID)
        Assert.True(IUniquelyIdentified.GUIDOnlyComparer(Of TestEntity).INSTANCE.Equals(a, b))
        Assert.False(IUniquelyIdentified.GUIDOnlyComparer(Of TestEntity).INSTANCE.Equals(a, New TestEntity("Pump A")))
    End Sub
End Class

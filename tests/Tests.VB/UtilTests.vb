Imports Common.Util

Public Class UtilTests
    <Fact>
    Public Sub RangeKeepsItsBoundsInOrderAndOverlaps()
        ' The bounds are given reversed and stored as Lower 2, Upper 8; 7..12 shares 7..8, 0..3
        ' shares 2..3, and 9..12 starts above 8, so only the last does not overlap.
        Dim r As New Range(Of Integer)(8, 2)
        Assert.Equal(2, r.Lower)
        Assert.Equal(8, r.Upper)
        Assert.True(r.Overlaps(New Range(Of Integer)(7, 12)))
        Assert.True(New Range(Of Integer)(0, 3).Overlaps(r))
        Assert.False(r.Overlaps(New Range(Of Integer)(9, 12)))
        Assert.True(r = New Range(Of Integer)(2, 8))
    End Sub

    <Fact>
    Public Sub TimeAccumulationTextReadsBackTheSameSpan()
        ' Each span is printed and parsed back, and total milliseconds are compared, so the text
        ' may use whatever unit ToString picks as long as the span is the same.
        For Each days In {2.0, 200.0, 366.0}
            Dim t As New Common.Time.TimeAccumulation(days, Common.Time.TimeAccumulation.Units.Days)
            Assert.Equal(t.TotalMilliseconds, Common.Time.TimeAccumulation.Parse(t.ToString()).TotalMilliseconds)
        Next
    End Sub

    ' A node written to JSON is keyed by its name, which is unique among its parent's children, and records its
    ' type inside, so two children of the same type give two distinct members.
    <Fact>
    Public Sub ArchiveNodeJsonKeepsSameTypeChildrenApartByName()
        Dim ver As New Version(1, 0)
        Dim root As New Common.Serialization.ArchiveNodeImpl(GetType(DRANONO.SystemOfSystems), "SOS", ver)
        ' Two children of the same type, told apart only by name.
        root.AddEmptyChildNode(GetType(DRANONO.Model), "Jeep")
        root.AddEmptyChildNode(GetType(DRANONO.Model), "Truck")
        Dim stream As New IO.MemoryStream()
        ' The node is written inside an outer object, and the writer is disposed before the bytes
        ' are read, which flushes what it has buffered into the stream.
        Using writer As New System.Text.Json.Utf8JsonWriter(stream)
            writer.WriteStartObject()
            root.WriteJSON(writer, New System.Text.Json.JsonSerializerOptions())
            writer.WriteEndObject()
        End Using
        Using doc = System.Text.Json.JsonDocument.Parse(stream.ToArray())
            Dim sos = doc.RootElement.GetProperty("SOS")
            ' Members must come in this order: Type, data, then the children in the order they
            ' were added, each keyed by its name.
            Assert.Equal({"Type", "data", "Jeep", "Truck"}, sos.EnumerateObject().Select(Function(p) p.Name).ToArray())
            Assert.Equal(GetType(DRANONO.Model).FullName, sos.GetProperty("Truck").GetProperty("Type").GetString())
        End Using
    End Sub
End Class

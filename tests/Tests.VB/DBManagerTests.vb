Imports System.Reflection
Imports System.Windows.Forms
Imports MDT_DB_Manager

Public Class DBManagerTests
    ' My.Settings' connection string of 039: the SQL Server stand-in on 127.0.0.1,14330.
    Private Const ConnStr As String = "Data Source=127.0.0.1,14330;AttachDbFilename={0};Integrated Security=False;User ID=sa;Password=x"

    ' frmChoosePrevDB lists an earlier version's folder (under UtilFuncs.COM_DOC_PTH: the current directory
    ' under Mono), copies it into this version's folder and updates it; the stand-in is started here unless one runs.
    <Fact>
    Public Sub ChoosePrevDBCopiesAndUpdatesAnEarlierDatabase()
        Dim root = SpecDbServer.Root
        SpecDbServer.Start()
        Dim oldPth = IO.Path.Combine(UtilFuncs.COM_DOC_PTH, "Microgrid Design Tool v1.0.740.0")
        Dim newPth = UtilFuncs.NEW_PTH_PRE & "1.4.2799.0"
        Dim t = GetType(frmChoosePrevDB)
        Dim priv = BindingFlags.NonPublic Or BindingFlags.Instance Or BindingFlags.Static
        Try
            ' The earlier database: the current schema (made by the stand-in) taken back to 1.0.740.0.
            IO.Directory.CreateDirectory(oldPth)
            Using conn As New SqlClient.SqlConnection(String.Format(ConnStr, IO.Path.Combine(oldPth, UtilFuncs.DBFNAME)))
                conn.Open()
                Using cmd As New SqlClient.SqlCommand(IO.File.ReadAllText(IO.Path.Combine(root, "039_MDTDBManager/try/prev-1.0.740.sql")), conn)
                    cmd.ExecuteNonQuery()
                End Using
                ' A natural gas generator whose 25% and 50% fuel use differ: its zero-load value is extrapolated.
                Using cmd As New SqlClient.SqlCommand("INSERT INTO NaturalGasGeneratorSpecs (Id, GUID, StringID, Capacity, StartupTime, StartProbabilities, StartFailMTTRDistStr, Cost, " &
                                                      "Eff25, Eff50, Eff75, Eff100, FUse25, FUse50, FUse75, FUse100, Volume) VALUES (@id, @guid, @name, @one, @zero, @prob, @mttr, @zero, " &
                                                      "@zero, @zero, @zero, @zero, @f25, @f50, @f75, @one, @zero)", conn)
                    For Each p In {New SqlClient.SqlParameter("@id", 1), New SqlClient.SqlParameter("@guid", Guid.NewGuid()), New SqlClient.SqlParameter("@name", "NG 1"),
                                   New SqlClient.SqlParameter("@one", 1.0), New SqlClient.SqlParameter("@zero", 0.0), New SqlClient.SqlParameter("@prob", "1.0"),
                                   New SqlClient.SqlParameter("@mttr", "2;E[0.25;0]"), New SqlClient.SqlParameter("@f25", 0.4), New SqlClient.SqlParameter("@f50", 0.55),
                                   New SqlClient.SqlParameter("@f75", 0.7)}
                        cmd.Parameters.Add(p)
                    Next
                    cmd.ExecuteNonQuery()
                End Using
            End Using
            SqlClient.SqlConnection.ClearAllPools()
            Using frm As New frmChoosePrevDB()
                frm.Show() : Application.DoEvents()
                Dim grid = CType(t.GetProperty("gridPrevDBs", priv).GetValue(frm), C1.Win.C1FlexGrid.C1FlexGrid)
                grid.Row = Enumerable.Range(grid.Rows.Fixed, grid.Rows.Count - grid.Rows.Fixed).First(Function(r) CType(grid.Rows(r).DataSource, PreviousDBEntry).Path = oldPth)
                Assert.Equal(New Version(1, 0, 740, 0), frm.SelectedEntry.Version)
                ' The update's notice on idle values (a message box) is answered as it comes.
                Dim msgs As New List(Of String)
                Dim tmr As New Timer With {.Interval = 200}
                AddHandler tmr.Tick, Sub()
                                         For Each f In Application.OpenForms.Cast(Of Form)().Where(Function(x) x IsNot frm AndAlso x.Visible).ToArray()
                                             msgs.Add(f.Text) : f.Close()
                                         Next
                                     End Sub
                tmr.Start()
                Assert.True(CBool(t.GetMethod("OnAcceptSelection", priv).Invoke(frm, Nothing)))
                tmr.Stop()
                Assert.Single(msgs)
            End Using
            ' This version's copy reads back the new version, columns, tables and values.
            Using conn As New SqlClient.SqlConnection(String.Format(ConnStr, IO.Path.Combine(newPth, UtilFuncs.DBFNAME)))
                Assert.Equal(New Version(1, 4, 2799, 0), CType(t.GetMethod("ReadVersion", priv).Invoke(Nothing, {conn}), Version))
                Assert.True(CBool(t.GetMethod("ContainsColumn", priv).Invoke(Nothing, {conn, "LineSpecs", "Resistance"})))
                Assert.False(CBool(t.GetMethod("ContainsColumn", priv).Invoke(Nothing, {conn, "BatterySpecs", "ChargingEfficiency"})))
                Assert.True(CBool(t.GetMethod("ContainsTable", priv).Invoke(Nothing, {conn, "PropaneGeneratorSpecs"})))
                conn.Open()
                Using cmd As New SqlClient.SqlCommand("SELECT b.ChargeEff50, b.ChargeEff0, d.FUse0 FROM BatterySpecs b, DieselGeneratorSpecs d WHERE b.Id = @id AND d.Id = @id", conn)
                    cmd.Parameters.AddWithValue("@id", 1)
                    Using rd = cmd.ExecuteReader()
                        Assert.True(rd.Read())
                        ' old efficiency copied and extrapolated; idle fuel use set to 22.5% of FUse100 0.3 x Capacity 100
                        Assert.Equal(0.85, CDbl(rd(0)), 5) : Assert.Equal(0.85, CDbl(rd(1)), 5) : Assert.Equal(6.75, CDbl(rd(2)), 5)
                    End Using
                End Using
                ' The line through 0.4 at 25% and 0.55 at 50% meets zero load at 0.25, within the kept idle range.
                Using cmd As New SqlClient.SqlCommand("SELECT FUse0 FROM NaturalGasGeneratorSpecs WHERE Id = @id", conn)
                    cmd.Parameters.AddWithValue("@id", 1)
                    Assert.Equal(0.25, CDbl(cmd.ExecuteScalar()), 5)
                End Using
            End Using
        Finally
            SqlClient.SqlConnection.ClearAllPools()
            For Each folder In {oldPth, newPth}
                If IO.Directory.Exists(folder) Then IO.Directory.Delete(folder, True)
            Next
        End Try
    End Sub
End Class

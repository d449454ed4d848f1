' Finds the folders that earlier versions of the tool left in the common documents folder and
' returns them newest first. FindPreviousDatabases reads each version from the folder name and
' wraps it in a PreviousDBEntry, using HasDBFiles to set the flag that shows whether the database
' files are there.
Imports System.Text.RegularExpressions
Imports System.IO

Public Class UtilFuncs
  Public Const DBFNAME As String = "SpecificationDB.mdf"
  Public Const DBLOGFNAME As String = "SpecificationDB_log.ldf"

  ' Mono on Linux has no common documents folder and gives "" for it: the current directory stands in
  ' (a rooted folder, as Windows gives, is kept as it is).
  Public Shared ReadOnly COM_DOC_PTH As String = Path.Combine(System.Environment.CurrentDirectory, System.Environment.GetFolderPath(System.Environment.SpecialFolder.CommonDocuments))
  Public Shared ReadOnly OLD_PTH_PRE As String = Path.Combine(COM_DOC_PTH, "Microgrid Design Tool v")
  Public Shared ReadOnly NEW_PTH_PRE As String = Path.Combine(COM_DOC_PTH, "Microgrid Design Toolkit v")
  Public Shared ReadOnly VER_PAT As String = "(\d+\.\d+\.\d+\.\d+)"

  ''' <summary>
  ''' Backslashes are doubled so the Windows path separator matches as a literal character in the
  ''' regex, followed by a captured four-part version.
  ''' </summary>
  Public Shared ReadOnly OLD_PTH_PAT As String = OLD_PTH_PRE.Replace("\", "\\") + VER_PAT
  Public Shared ReadOnly NEW_PTH_PAT As String = NEW_PTH_PRE.Replace("\", "\\") + VER_PAT

  Private Class DBEntryComparer
    Implements IComparer(Of PreviousDBEntry)

    Public Function Compare(x As PreviousDBEntry, y As PreviousDBEntry) As Integer Implements IComparer(Of PreviousDBEntry).Compare
      Return 0 - x.Version.CompareTo(y.Version)
    End Function
  End Class

  Public Shared Function FindPreviousDatabases() As List(Of PreviousDBEntry)
    Dim entries As New List(Of PreviousDBEntry)(10)

    For Each pth In Directory.GetDirectories(COM_DOC_PTH)
      Dim mtch As Match = Regex.Match(pth, NEW_PTH_PAT)

      ' The newer folder naming is tried first, and the older one only when it fails.
      If Not mtch.Success Then
        mtch = Regex.Match(pth, OLD_PTH_PAT)
      End If

      If mtch.Success Then
        Dim ver As Version = Version.Parse(mtch.Groups(1).Captures(0).Value)

        ' Only versions strictly below the running application are kept. Folders without database
        ' files are still listed, with the flag set to false.
        If ver < My.Application.Info.Version Then
          entries.Add(New PreviousDBEntry(pth, ver, HasDBFiles(pth)))
        End If
      End If
    Next

    entries.Sort(New DBEntryComparer())

    Return entries
  End Function

  Public Shared Function HasDBFiles(pth As String) As Boolean
    Dim mdfPth As String = Path.Combine(pth, DBFNAME)
    Dim ldfPth As String = Path.Combine(pth, DBLOGFNAME)

    ' Both files must exist, so a data file without its log file gives false.
    Return File.Exists(mdfPth) AndAlso File.Exists(ldfPth)
  End Function
End Class

''' <summary>
''' Holds one found folder. Its values are set once in the constructor and exposed only through
''' read-only properties.
''' </summary>
Public Class PreviousDBEntry
  Private _path As String
  Private _version As Version
  Private _foundFiles As Boolean

  Public ReadOnly Property Path() As String
    Get
      Return _path
    End Get
  End Property

  Public ReadOnly Property Version() As Version
    Get
      Return _version
    End Get
  End Property

  Public ReadOnly Property FoundDBFiles() As Boolean
    Get
      Return _foundFiles
    End Get
  End Property

  Public Sub New(pth As String, ver As Version, foundFiles As Boolean)
    _path = pth
    _version = ver
    _foundFiles = foundFiles
  End Sub
End Class

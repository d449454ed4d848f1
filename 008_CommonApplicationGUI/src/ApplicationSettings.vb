Imports Microsoft.Win32

''' <summary>
''' The application's per-user settings kept under the registry key "Software" &amp; path, where
''' path is "\Company\Product[\Version]": the most-recently-used file list, shown as the drop-down
''' items of a menu item, and the current file. Every change is written back at once.
''' </summary>
Public Class ApplicationSettings

  ''' <summary>
  ''' Raised when one of the recent-file menu items is clicked, with that item's full path.
  ''' </summary>
  Public Event MRUClick(ByVal sFilePath As String)

  Private Const MRU_KEY As String = "MRU"
  Private Const MRU_VALUE As String = "File"
  Private Const CURRENT_FILE_VALUE As String = "CurrentFile"
  ''' <summary>
  ''' Longest path text shown on a menu item; longer paths keep their root and file name.
  ''' </summary>
  Private Const MAX_SHOWN_LENGTH As Integer = 60

  Private ReadOnly _keyPath As String
  Private ReadOnly _owner As Form
  Private ReadOnly _menu As ToolStripMenuItem
  Private ReadOnly _items As New System.Collections.Generic.List(Of String)
  Private _maxItem As Byte
  Private _currFile As String = String.Empty

  ''' <param name="path">The settings path below "Software", e.g. "\Company\Product\1.0".</param>
  ''' <param name="owner">The form whose closing writes the settings back.</param>
  ''' <param name="mruMenu">The menu item that holds one item per recent file.</param>
  ''' <param name="maxItem">The most files kept in the list.</param>
  Public Sub New(ByVal path As String, ByVal owner As Form, ByVal mruMenu As ToolStripMenuItem, ByVal maxItem As Byte)
    ' Empty parts (an empty company or product name) are dropped, so the key never holds "\\".
    _keyPath = "Software\" & String.Join("\", path.Split(New Char() {"\"c}, StringSplitOptions.RemoveEmptyEntries))
    _owner = owner
    _menu = mruMenu
    _maxItem = maxItem
    Load()
    Trim()
    BuildMenu()
    If _owner IsNot Nothing Then AddHandler _owner.FormClosed, AddressOf owner_FormClosed
  End Sub

  ''' <summary>
  ''' The most files kept in the list; lowering it drops the oldest files.
  ''' </summary>
  Public Property MaxItem As Byte
    Get
      Return _maxItem
    End Get
    Set(ByVal value As Byte)
      If value = _maxItem Then Return
      _maxItem = value
      Trim()
      Changed()
    End Set
  End Property

  ''' <summary>
  ''' The number of files now in the list.
  ''' </summary>
  Public ReadOnly Property CurrentCount As Integer
    Get
      Return _items.Count
    End Get
  End Property

  ''' <summary>
  ''' The file last added to the list, or an empty string after <see cref="ClearCurrentFile"/>.
  ''' </summary>
  Public ReadOnly Property CurrentFile As String
    Get
      Return _currFile
    End Get
  End Property

  ''' <summary>
  ''' Puts the file at the top of the list (moving it there if already listed) and makes it the
  ''' current file.
  ''' </summary>
  Public Sub MRUAddItem(ByVal filePath As String)
    If String.IsNullOrEmpty(filePath) Then Return
    Dim at = IndexOf(filePath)
    If at >= 0 Then _items.RemoveAt(at)
    _items.Insert(0, filePath)
    _currFile = filePath
    Trim()
    Changed()
  End Sub

  ''' <summary>
  ''' Takes the file out of the list; the current file is cleared too if it is that file.
  ''' </summary>
  Public Sub MRURemoveItem(ByVal filePath As String)
    Dim at = IndexOf(filePath)
    If at < 0 Then Return
    _items.RemoveAt(at)
    If String.Equals(_currFile, filePath, StringComparison.OrdinalIgnoreCase) Then _currFile = String.Empty
    Changed()
  End Sub

  ''' <summary>
  ''' Forgets the current file (e.g. once it is closed); the list itself is kept.
  ''' </summary>
  Public Sub ClearCurrentFile()
    _currFile = String.Empty
    Save()
  End Sub

  Private Function IndexOf(ByVal filePath As String) As Integer
    Return _items.FindIndex(Function(f) String.Equals(f, filePath, StringComparison.OrdinalIgnoreCase))
  End Function

  Private Sub Trim()
    While _items.Count > _maxItem
      _items.RemoveAt(_items.Count - 1)
    End While
  End Sub

  Private Sub Changed()
    Save()
    BuildMenu()
  End Sub

  Private Sub Load()
    Try
      Using key = Registry.CurrentUser.OpenSubKey(_keyPath)
        If key Is Nothing Then Return
        _currFile = CStr(key.GetValue(CURRENT_FILE_VALUE, String.Empty))
        Using mru = key.OpenSubKey(MRU_KEY)
          If mru Is Nothing Then Return
          Dim i = 1
          Do
            Dim f = TryCast(mru.GetValue(MRU_VALUE & i), String)
            If f Is Nothing Then Exit Do
            If f.Length > 0 AndAlso IndexOf(f) < 0 Then _items.Add(f)
            i += 1
          Loop
        End Using
      End Using
    Catch ex As Exception When TypeOf ex Is System.Security.SecurityException OrElse
                                TypeOf ex Is System.IO.IOException OrElse
                                TypeOf ex Is UnauthorizedAccessException
      ' Settings that cannot be read leave an empty list.
    End Try
  End Sub

  Private Sub Save()
    Try
      Using key = Registry.CurrentUser.CreateSubKey(_keyPath)
        key.SetValue(CURRENT_FILE_VALUE, _currFile)
        key.DeleteSubKeyTree(MRU_KEY, False)
        Using mru = key.CreateSubKey(MRU_KEY)
          For i = 0 To _items.Count - 1
            mru.SetValue(MRU_VALUE & (i + 1), _items(i))
          Next
        End Using
      End Using
    Catch ex As Exception When TypeOf ex Is System.Security.SecurityException OrElse
                                TypeOf ex Is System.IO.IOException OrElse
                                TypeOf ex Is UnauthorizedAccessException
      ' Settings that cannot be written stay in memory for this session.
    End Try
  End Sub

  ''' <summary>
  ''' One drop-down item per file, numbered from 1 with the full path as its tooltip; the menu
  ''' item is disabled while the list is empty.
  ''' </summary>
  Private Sub BuildMenu()
    If _menu Is Nothing Then Return
    For Each old As ToolStripItem In _menu.DropDownItems
      RemoveHandler old.Click, AddressOf item_Click
    Next
    _menu.DropDownItems.Clear()
    For i = 0 To _items.Count - 1
      Dim item As New ToolStripMenuItem("&" & (i + 1) & " " & ShortenPath(_items(i))) With {
        .Tag = _items(i), .ToolTipText = _items(i)}
      AddHandler item.Click, AddressOf item_Click
      _menu.DropDownItems.Add(item)
    Next
    _menu.Enabled = _items.Count > 0
  End Sub

  ''' <summary>
  ''' "C:\a\very\long\folder\name.ext" becomes "C:\...\name.ext" when longer than the limit.
  ''' </summary>
  Private Shared Function ShortenPath(ByVal filePath As String) As String
    If filePath.Length <= MAX_SHOWN_LENGTH Then Return filePath
    Dim root = System.IO.Path.GetPathRoot(filePath)
    Dim name = System.IO.Path.GetFileName(filePath)
    Return root & "..." & System.IO.Path.DirectorySeparatorChar & name
  End Function

  Private Sub item_Click(ByVal sender As Object, ByVal e As EventArgs)
    RaiseEvent MRUClick(CStr(DirectCast(sender, ToolStripItem).Tag))
  End Sub

  Private Sub owner_FormClosed(ByVal sender As Object, ByVal e As FormClosedEventArgs)
    RemoveHandler _owner.FormClosed, AddressOf owner_FormClosed
    Save()
  End Sub

End Class

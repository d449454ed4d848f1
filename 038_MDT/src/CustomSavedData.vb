' Holds a name-keyed bag of arbitrary configuration objects and writes it to, or reads it from, a
' project archive under one fixed tag. Callers fill and query it through the default indexer,
' where assigning Nothing removes a key. Serialize and Deserialize raise their events before
' touching the archive, so handlers run first. An empty bag writes nothing, and reading an archive
' without the tag leaves the bag empty rather than Nothing.
Imports Common.Serialization
Imports Common.Logging
Imports Common.Collections
''' <summary>
''' Represents custom data that will get serialized out along with other new MDT project level classes
''' This can, given appropriate configuation, be saved out to the MDT project file.
''' </summary>
<Serializable>
Public Class CustomSavedData : Implements ISerializable
   Public Event Deserializing As ISerializable.DeserializingEventHandler Implements ISerializable.Deserializing
   Public Event Serializing As ISerializable.SerializingEventHandler Implements ISerializable.Serializing
   Private Const CONFIG_ENT_TAG As String = "ConfigurationEntries"
   ''' <summary>
   ''' Keys use the default string comparer, so lookups are case-sensitive; 10 is only the starting
   ''' capacity.
   ''' </summary>
   Private _configEntries As New Dictionary(Of String, Object)(10)
   Public Sub New()
   End Sub
   Public ReadOnly Property IsEmpty As Boolean
      Get
         Return _configEntries.Count = 0
      End Get
   End Property
   ''' <summary>
   ''' A missing key reads as Nothing, and writing Nothing deletes the key, so a stored Nothing and
   ''' an absent entry cannot be told apart and IsEmpty stays accurate.
   ''' </summary>
   Default Public Property ConfigurationEntry(ByVal byName As String) As Object
      Get
         Dim val As Object = Nothing
         _configEntries.TryGetValue(byName, val)
         Return val
      End Get
      Set(ByVal value As Object)
         If (value Is Nothing) Then
            _configEntries.Remove(byName)
         Else
            _configEntries(byName) = value
         End If
      End Set
   End Property
   Public Overridable Function Serialize(ByVal typeTag As Object, ByVal into As IOutputArchiveNode, ByVal forAppVersion As Version, Optional errLog As Log = Nothing) As Log Implements ISerializable.Serialize
      Common.Logging.UtilFuncs.ValidateLog(errLog)
      RaiseEvent Serializing(Me, New SerializeEventArgs(into, typeTag, forAppVersion, errLog))
      If (Not _configEntries.IsNullOrEmpty) Then
         into.AddObject(CONFIG_ENT_TAG, _configEntries)
      End If
      Return errLog
   End Function
   Public Overridable Function Deserialize(ByVal typeTag As Object, ByVal from As IInputArchiveNode, ByVal forAppVersion As Version, Optional errLog As Log = Nothing) As Log Implements ISerializable.Deserialize
      Common.Logging.UtilFuncs.ValidateLog(errLog)
      RaiseEvent Deserializing(Me, New DeserializeEventArgs(from, typeTag, forAppVersion, errLog))
      _configEntries = from.ExtractObject(Of Dictionary(Of String, Object))(CONFIG_ENT_TAG, Nothing, Nothing, "UI Configuration")
      ' Keeps the dictionary from ever being Nothing, which the indexer and IsEmpty rely on.
      If (_configEntries Is Nothing) Then _configEntries = New Dictionary(Of String, Object)(10)
      Return errLog
   End Function
End Class

Imports Common.Exceptions

''' <summary>
''' Base Class implementation for the <see cref="ISerializable"/> interface.
''' </summary>
Public MustInherit Class BasicSerializable
    Implements ISerializable

    ''' <summary>
    ''' Both interface events are declared here once, so every subclass exposes them without
    ''' redeclaring them.
    ''' </summary>
    Public Event Serializing As ISerializable.SerializingEventHandler Implements ISerializable.Serializing
    Public Event Deserializing As ISerializable.DeserializingEventHandler Implements ISerializable.Deserializing

    ''' <summary>
    ''' Each concrete subclass writes itself into the output node for the given version and returns
    ''' a Logging.Log; errLog is Nothing when omitted.
    ''' </summary>
    Public MustOverride Function Serialize(typeTag As Object, into As IOutputArchiveNode, forVersion As Version, Optional errLog As Logging.Log = Nothing) As Logging.Log Implements ISerializable.Serialize
    ''' <summary>
    ''' Reading counterpart of Serialize, taking the same typeTag, version and optional log.
    ''' </summary>
    Public MustOverride Function Deserialize(typeTag As Object, from As IInputArchiveNode, forVersion As Version, Optional errLog As Logging.Log = Nothing) As Logging.Log Implements ISerializable.Deserialize

End Class

' Holds no data of its own: serializing or deserializing checks the log with ValidateLog and then
' raises an event, so subscribed handlers do the actual writing to or reading from the archive
' node. Change notification goes through a protected helper that derived classes call.
Option Strict On
Imports Common.Identified
Imports Common.Logging
Imports Common.Collections
Imports System.ComponentModel
Imports Common.Serialization
Imports Common.Databinding
Imports Common.Databinding.CollectionViewSource

Public Class LSCEvaluationHelper
    Implements Common.Serialization.ISerializable
    Implements INotifyPropertyChanged


    Public Sub New()

    End Sub

    Public Event Deserializing As ISerializable.DeserializingEventHandler Implements ISerializable.Deserializing
    Public Event Serializing As ISerializable.SerializingEventHandler Implements ISerializable.Serializing
    ''' <summary>
    ''' Overridable so a derived class can add its own fields; handlers get the node, type tag,
    ''' target version and log in the event arguments, and the log variable is returned after they
    ''' run.
    ''' </summary>
    Public Overridable Function Serialize(ByVal typeTag As Object, into As IOutputArchiveNode, forAppVersion As Version, Optional ByVal errLog As Common.Logging.Log = Nothing) As Common.Logging.Log Implements ISerializable.Serialize
        ValidateLog(errLog)

        RaiseEvent Serializing(Me, New SerializeEventArgs(into, typeTag, forAppVersion, errLog))

        Return errLog
    End Function

    Public Overridable Function Deserialize(ByVal typeTag As Object, from As IInputArchiveNode, forAppVersion As Version, Optional ByVal errLog As Common.Logging.Log = Nothing) As Common.Logging.Log Implements ISerializable.Deserialize
        ValidateLog(errLog)

        ' With no subscribers this raises nothing, so nothing is read from the node.
        RaiseEvent Deserializing(Me, New DeserializeEventArgs(from, typeTag, forAppVersion, errLog))

        Return errLog
    End Function


    Public Event PropertyChanged As PropertyChangedEventHandler Implements ComponentModel.INotifyPropertyChanged.PropertyChanged
    ''' <summary>
    ''' Derived classes pass the changed property's name, which goes into the event arguments
    ''' unchanged.
    ''' </summary>
    Protected Sub RaisePropertyChanged(ByVal propName As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propName))
    End Sub
End Class

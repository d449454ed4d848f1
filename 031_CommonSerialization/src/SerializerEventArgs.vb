Imports Common.Logging

''' <summary>
''' Defines parameters used for serialization events.
''' </summary>
Public Class SerializationEventArgs : Inherits EventArgs

    ''' <summary>
    ''' The version of app to save as.
    ''' </summary>
    Public ReadOnly Property ApplicationVersion As Version

    ''' <summary>
    ''' The type of file being saved out.
    ''' </summary>
    Public ReadOnly Property TypeTag As Object

    ''' <summary>
    ''' The log of information.
    ''' </summary>
    Public ReadOnly Property Log As Log

    ''' <summary>
    ''' Creates a new set of serialization event args.
    ''' </summary>
    ''' <param name="typeTag">The type of file being handled.</param>
    ''' <param name="forVersion">The version of the file to save as.</param>
    ''' <param name="errLog">The log to put errors into.</param>
    Public Sub New(typeTag As Object, forVersion As Version, errLog As Log)
        ' The values are fixed at construction and not validated, so Nothing values pass straight
        ' through to handlers.
        Me.ApplicationVersion = forVersion
        Me.TypeTag = typeTag
        Me.Log = errLog
    End Sub

End Class

''' <summary>
''' A type of <see cref="SerializationEventArgs"/> which contains the archive
''' content.
''' </summary>
Public Class SerializeEventArgs : Inherits SerializationEventArgs

    ''' <summary>
    ''' The item being serialized to.
    ''' </summary>
    Public ReadOnly Property ArchiveNode As IOutputArchiveNode

    ''' <summary>
    ''' Creates a new set of event args.
    ''' </summary>
    ''' <param name="node">The node being filled in.</param>
    ''' <param name="typeTag">The type of file being serialized to.</param>
    ''' <param name="forVersion">The version of the file to save as.</param>
    ''' <param name="errLog">The log to add errors to.</param>
    Public Sub New(node As IOutputArchiveNode, typeTag As Object, forVersion As Version, errLog As Log)
        ' The base class holds the tag, version and log. This class adds only the node being
        ' filled.
        MyBase.New(typeTag, forVersion, errLog)
        Me.ArchiveNode = node
    End Sub

End Class

' Answers the log entry viewer's questions about an entry by reading the entry's Tag as a string
' and looking that tag up in Driver.LogEntryRegistry. The same tag drives a per-entry taboo flag
' kept in the registry, which can be read and set.
Option Strict On
Option Explicit On

Imports MDT.GUI
Namespace Global.MDT
    Public Class LogEntryPrototypeProvider
        Implements Common.Logging.GUI.ucLogEntryViewer.IPrototypeProvider

        Public ReadOnly Property IssuerType(forEnt As Common.Logging.LogEntry) As Type Implements Common.Logging.GUI.ucLogEntryViewer.IPrototypeProvider.IssuerType
            Get
                Dim entryTag As String = Me.Tag(forEnt)
                ' An entry with no string tag, or no entry at all, yields Nothing without
                ' consulting the registry.
                If (entryTag Is Nothing) OrElse (forEnt Is Nothing) Then
                    Return Nothing
                Else
                    Return Driver.LogEntryRegistry.FindIssuerType(entryTag)
                End If
            End Get
        End Property

        Public ReadOnly Property Prototype(forEnt As Common.Logging.LogEntry) As Common.Logging.LogEntryPrototype Implements Common.Logging.GUI.ucLogEntryViewer.IPrototypeProvider.Prototype
            Get
                Dim entryTag As String = Me.Tag(forEnt)
                If (entryTag Is Nothing) OrElse (forEnt Is Nothing) Then
                    Return Nothing
                Else
                    Return Driver.LogEntryRegistry.Prototype(entryTag)
                End If
            End Get
        End Property

        ''' <summary>
        ''' Reads False for untagged entries; setting True calls AddTabooTag and False calls
        ''' RemoveTabooTag, while setting it on an untagged entry does nothing.
        ''' </summary>
        Public Property Taboo(le As Common.Logging.LogEntry) As Boolean
            Get
                Dim entryTag As String = Me.Tag(le)
                Return ((entryTag IsNot Nothing) AndAlso Driver.LogEntryRegistry.IsTaboo(entryTag))
            End Get
            Set(value As Boolean)
                Dim entryTag As String = Me.Tag(le)
                If entryTag IsNot Nothing Then
                    If value Then
                        Driver.LogEntryRegistry.AddTabooTag(entryTag)
                    Else
                        Driver.LogEntryRegistry.RemoveTabooTag(entryTag)
                    End If
                End If
            End Set
        End Property

        Protected ReadOnly Property Tag(ByVal le As Common.Logging.LogEntry) As String
            Get
                ' The null-conditional access and TryCast make this Nothing both for a Nothing
                ' entry and for a tag that is not a String, which each caller above checks.
                Return TryCast(le?.Tag, String)
            End Get
        End Property

    End Class
End Namespace

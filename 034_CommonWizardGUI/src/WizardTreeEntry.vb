' Holds one row of a wizard tree: a caption kept in the inherited string identifier, a content
' string, a nesting depth and an optional tag. Two entries are Equal only when they are the same
' object or share a GUID, while NonGUIDEquals compares the visible fields.
Option Strict On

Imports Common.Identified
Imports Common.Collections
Imports Common.Events
Imports Common.Logging
Imports Common.Logging.GUI
Imports Common.Util
Imports Common.GUI.Util
Imports Common.Exceptions

Public Class WizardTreeEntry
  Inherits BasicStringAndUniquelyIdentified

  Public ReadOnly Property Depth As Integer
  Public ReadOnly Property Content As String
  Public Property Tag As Object
  Public Property Caption As String
    Get
      ' Caption is the inherited StringID, so renaming an entry changes its identifier too.
      Return StringID
    End Get
    Set(value As String)
      StringID = value
      RaisePropertyChanged("Caption")
    End Set
  End Property

  '|------------------|
  '|    (UNIQUELY)    |
  '|    IDENTIFIED    |
  '|------------------|
  Public Overrides Function Equals(obj As Object) As Boolean
    If obj Is Me Then Return True
    Dim rhs As WizardTreeEntry = TryCast(obj, WizardTreeEntry)
    Return rhs IsNot Nothing AndAlso GUIDEquals(rhs)
  End Function

  Public Overrides Function NonGUIDEquals(other As Identified.IUniquelyIdentified) As Boolean
    Dim rhs As WizardTreeEntry = TryCast(other, WizardTreeEntry)
    Return rhs IsNot Nothing AndAlso Content = rhs.Content AndAlso Depth = rhs.Depth AndAlso
           StringID = rhs.StringID AndAlso Tag Is rhs.Tag
  End Function


  Public Sub New(caption As String, content As String, depth As Integer, Optional tag As Object = Nothing)
    MyBase.New(caption)
    Me._Depth = depth
    ' Null content becomes empty so Content.Length checks elsewhere never see Nothing.
    Me._Content = If(content, String.Empty)
    Me.Tag = tag
  End Sub

End Class

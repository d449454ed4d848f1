Imports Common
Imports Common.Identified
Imports Common.Logging
Imports Common.Util
Imports Common.Serialization
Imports Common.Entities

''' <summary>
''' Represents wind-resource data
''' </summary>
<TypeNameAttribute("wind resource")>
Public Class WindResource : Inherits SiteDataResource

#Region "Instance Properties and Methods"

  ''' <inheritdoc/>
  Public Overrides ReadOnly Property TypeName As String
    Get
      ' Wind data gets its own type name; all data and behaviour come from SiteDataResource.
      Return Common.Util.UtilFuncs.GetTypeName(Of WindResource)(Me, "Name")
    End Get
  End Property

#End Region

#Region "Constructors and Generators"

  ''' <inheritdoc/>
  Public Sub New()
    ' A wind resource created without a name starts with an empty one.
    Me.New(String.Empty)
  End Sub

  ''' <inheritdoc/>
  Public Sub New(name As String)
    MyBase.New(name)
  End Sub

  ''' <summary>
  ''' Copy constructor to duplicate a wind resource
  ''' </summary>
  ''' <param name="copy">the resource to copy</param>
  ''' <param name="copyUID">If true, copies the unique identifier.  If false creates a new identifier.</param>
  Public Sub New(copy As WindResource, Optional copyUID As Boolean = False)
    ' copyUID defaults to False, so a copy gets a new identifier unless the caller asks
    ' otherwise.
    MyBase.New(copy, copyUID)
  End Sub

#End Region ' Constructors and Generators

#Region "Methods to Support General Implementations"

  ''' <inheritdoc/>
  Public Overrides Function Clone(Optional copyUID As Boolean = False) As IEntity
    ' Clone also defaults to a new identifier, and returns a WindResource rather than the base
    ' type.
    Return New WindResource(Me, copyUID)
  End Function

#End Region 'Methods to Support General Implementations

End Class

''' <summary>
''' Marks a property whose changes are announced by the standard value events of its class:
''' Changing&lt;Name&gt;, AfterChanging&lt;Name&gt;, Changed&lt;Name&gt; and
''' Change&lt;Name&gt;Canceled.  UtilFuncs.VisitAllAffiliatedValueEvents reads it to find those
''' events by name.
''' </summary>
''' <remarks>The name in the event names is EventBaseName, or the property's own name when no
''' base name is given.</remarks>
<AttributeUsage(AttributeTargets.Property, AllowMultiple:=False, Inherited:=True)>
Public Class EventAffiliatedValueAttribute
  Inherits Attribute

  ''' <summary> The name the property's events are built from </summary>
  Private ReadOnly _EventBaseName As String

  ''' <summary>
  ''' The name the property's events are built from; empty when the property's own name is used.
  ''' </summary>
  Public ReadOnly Property EventBaseName As String
    Get
      Return _EventBaseName
    End Get
  End Property ' EventBaseName

  ''' <summary>
  ''' Marks a property whose events are named after the given base name.
  ''' </summary>
  ''' <param name="eventBaseName">[""(default)|any string] The name the events are built from;
  ''' empty to use the property's own name.</param>
  Public Sub New(Optional ByVal eventBaseName As String = "")
    _EventBaseName = eventBaseName
  End Sub ' New ( (string-opt) )

End Class ' EventAffiliatedValueAttribute

''' <summary>
''' Marks the indexed form of an affiliated value property, the one that takes the undo pack of
''' the change as its parameter.  It raises the same events as the plain property, which carries
''' the <see cref="EventAffiliatedValueAttribute"/>, so it is kept apart from that attribute and
''' its events are not visited a second time.
''' </summary>
<AttributeUsage(AttributeTargets.Property, AllowMultiple:=False, Inherited:=True)>
Public Class EventAffiliatedIndexerAttribute
  Inherits Attribute

End Class ' EventAffiliatedIndexerAttribute

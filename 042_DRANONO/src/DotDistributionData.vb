Imports Common.Entities
Imports Common.Serialization
Imports Common.Util

''' <summary>
''' Collection of data that defines the applicability fractions for a technology suboption.
'''   Only one ApplicFracMap should be applicable for each date interval.
''' </summary>
<TypeName("dot distribution data")> Public Class DotDistributionData
Inherits DistributionDataSet

#Region "Properties"
''' <summary>
''' Gets the set type of this object
''' </summary>
Public Overrides ReadOnly Property TypeName As String
  Get
    Return Common.Util.UtilFuncs.GetTypeName(Of DotDistributionData)(Me, "Name")
  End Get
End Property

#End Region ' Properties

#Region "Construction, Copying, and Cloning"

''' <summary>
''' Object cloner
''' </summary>
''' <param name="copyUID">Indicates if the GUID is copied (default: False).</param>
''' <returns></returns>
Public Overrides Function Clone(Optional copyUID As Boolean = False) As Common.Entities.IEntity
  ' The copy stays in the same system of systems and, by default, gets a new UID.
  Return New DotDistributionData(Me, copyUID)
End Function

''' <summary>
''' Clones the data set into a new SOS.
''' </summary>
''' <param name="forSOS">The new parent SOS. Required.</param>
''' <param name="copyUID">True if the UID should be copied, false to generate a new UID. Optional, defaults to False.</param>
''' <returns></returns>
Public Overrides Function Clone(forSOS As SystemOfSystems, Optional copyUID As Boolean = False) As ISOSEntity
  ' copyUID is passed explicitly, so the constructor's default of True applies only to direct
  ' calls. A clone through here gets a new UID unless the caller asks otherwise.
  Return New DotDistributionData(Me, forSOS, copyUID)
End Function

''' <summary>
''' Explicit constructor.
''' </summary>
''' <param name="forSOS">The parent SOS.  Cannot be null.</param>
Public Sub New(forSOS As SystemOfSystems)
  MyBase.New(forSOS)
End Sub

''' <summary>
''' Explicit constructor.
''' </summary>
''' <param name="forSOS">The parent SOS.  Cannot be null.</param>
''' <param name="name">The set name.</param>
Public Sub New(forSOS As SystemOfSystems, name As String)
  MyBase.New(forSOS, name)
End Sub

''' <summary>
''' Provides a deep copy of objects of this class.
''' </summary>
''' <param name="copy">The object to be copied.</param>
''' <param name="copyUID">Boolean indicating if the unique ID should be copied.  Defaults to False.  In general, this should only be true when doing
''' model swapping for model alternatives.</param>
''' <remarks>Copies can be made between SOSs.</remarks>
Public Sub New(copy As DotDistributionData, Optional copyUID As Boolean = False)
  MyBase.New(copy, copyUID)
End Sub

''' <summary>
''' Provides a deep copy of objects of this class into the forSOS, which could be the same
''' as the original or could be a new SOS.
''' </summary>
''' <param name="copy">The object to be copied.</param>
''' <param name="forSOS">The system of systems to which the new cloned object should belong.  Cannot be null.</param>
''' <param name="copyUID">Boolean indicating if the unique ID should be copied.  In general, this must only be true when doing
''' model swapping for model alternatives.  However, if FALSE the setName must be different from the original one.</param>
''' <remarks>Copies can be made between SOSs only if the name IDing the new object does not conflict with
''' an object of the same name in the forSOS.</remarks>
Public Sub New(copy As DotDistributionData, forSOS As SystemOfSystems, Optional copyUID As Boolean = True)
  ' Unlike the same-SOS copy, this constructor defaults to keeping the UID. A direct copy into
  ' another system of systems therefore keeps its identity unless the caller passes False.
  MyBase.New(copy, forSOS, copyUID)
End Sub

#End Region ' Construction, Cloning and Saving
End Class

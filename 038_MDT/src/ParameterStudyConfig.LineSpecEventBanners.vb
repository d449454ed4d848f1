#Region " Imports "

Imports Common.Events
Imports Common.Events.UtilFuncs
Imports MDT.ParameterStudyConfig.TransmissionSockets
Imports DSS = MDT.OpenDSSEngine.DSSEngine
Imports CBE = MDT.OpenDSSEngine.DSSEngine.ControlledByEnum
Imports RegCon = MDT.VRegulator.RegulatedCtrlConfig
Imports UC = MDT.UnitControlSettings

#End Region

#Region " ParameterStudyConfig "

Partial Public Class ParameterStudyConfig

#Region " Delegates, fields and events definitions "

#Region " Transmission socket "

#Region " Events "


    '------------------------------------------  ADDING LINE SPEC EVENT      ------------------------------------------


    '----------------------------------------------------------------------------------------------------


    '------------------------------------------  ADDED LINE SPEC EVENT       ------------------------------------------


    '------------------------------------------  ADD LINE SPEC CANCELED EVENT   ------------------------------------------


    '------------------------------------------  REMOVING LINE SPEC EVENT      ------------------------------------------


    '----------------------------------------------------------------------------------------------------


    '------------------------------------------  REMOVED LINE SPEC EVENT       ------------------------------------------


    '------------------------------------------  REMOVE LINE SPEC CANCELED EVENT   ------------------------------------------

#End Region


#End Region

#Region " Diesel Generator "

#Region " Events "


    '----------------------------------------------------


    '----------------------------------------------------


    '----------------------------------------------------

#End Region

#End Region

#End Region

End Class

#End Region

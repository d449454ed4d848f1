Partial Public NotInheritable Class Driver
  Inherits Common.Entities.Entity

#Region "Enumerations"

  ''' <summary>
  ''' Enumerates type of analysis.
  ''' </summary>
  Public Enum AnalysisTypeEnum
    ''' <summary>
    ''' Model is running as a point design only, looking for reliability resource
    ''' requirements.  It is assumed that any resources can be deployed to succeed.
    ''' </summary>
    ISLANDED = 0

    ''' <summary>
    ''' Model is running with the intent of sizing.
    ''' </summary>
    SIZING = 1

    ''' <summary>
    ''' Parameter study
    ''' </summary>
    PARAMETER_STUDY = 2
  End Enum

  ''' <summary>
  ''' Enumerates the calling interface.
  ''' </summary>
  Public Enum InterfaceEnum
    ''' <summary>
    ''' Used when calling functionality from Python.
    ''' </summary>
    PyMDT = 0

    ''' <summary>
    ''' Used when calling from the command line interactive window.
    ''' </summary>
    COMMAND_LINE = 1

    ''' <summary>
    ''' Used by the primary GUI.
    ''' </summary>
    PRIMARY_GUI = 2
  End Enum

#End Region

End Class

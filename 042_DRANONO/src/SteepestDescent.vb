Imports Common.Collections
Imports Common.Entities
Imports Common.Exceptions
Imports Common.Identified
Imports Common.Serialization
Imports Common.Util

''' <summary>
''' A specific type of local search solver.
''' </summary>
Public MustInherit Class SteepestDescent : Inherits SolverInterface

#Region "Properties"

    ''' <summary>
    ''' Counts steps for CurrentStep; the run log is exposed to subclasses through RunLog only
    ''' while Run is executing.
    ''' </summary>
    Private _itNum As Integer

    Private _runLog As Common.Logging.Log

    Public Overrides ReadOnly Property CurrentStep As Integer
        Get
            Return _itNum
        End Get
    End Property

#End Region

#Region "Public methods"

    Public Overrides Function Run(Optional ByVal errLog As Common.Logging.Log = Nothing) As Common.Logging.Log

        ' The log is held only for the duration of the base run so steps can write to it
        ' through RunLog; it is cleared afterwards.
        _runLog = Common.Logging.UtilFuncs.ValidateLog(errLog)
        MyBase.Run(errLog)
        _runLog = Nothing

        Return errLog

    End Function

    Protected Overrides Function StepOne(ByVal errLog As Common.Logging.Log) As Boolean

        ' Always returns True; the counter only feeds CurrentStep and the take-down events.
        _itNum += 1

        Return True

    End Function

    Public Overrides Function TakeDown(Optional ByVal errLog As Common.Logging.Log = Nothing) As Common.Logging.Log

        errLog = MyBase.TakeDown(errLog)
        ' Both take-down events receive the step count as it stands before Finish.
        Dim noIt As Integer = Me.CurrentStep
        RaiseBeforeTakeDownEvent(noIt)
        RaiseAfterTakeDownEvent(noIt)
        Finish()

        Return errLog

    End Function

#End Region

#Region "Protected methods"

    ''' <summary>
    ''' The log solver operations will be updated in.
    ''' </summary>
    Protected Property RunLog As Common.Logging.Log
        Get
            Return _runLog
        End Get
        Set(value As Common.Logging.Log)
            _runLog = value
        End Set
    End Property

    ''' <summary>
    ''' Constructor taking the name of the solver.
    ''' </summary>
    ''' <param name="name">The name of the solver.</param>
    Protected Sub New(ByVal name As String, forSOS As SystemOfSystems)
        MyBase.New(name, forSOS)
        _itNum = 0
    End Sub

    ''' <summary>
    ''' Constructor creating a copy of the specified solver.
    ''' </summary>
    ''' <param name="copy">The object to be copied.</param>
    ''' <param name="copyUID">Flag indicating whether the UID of the copy
    '''   should be the same as that of the original.</param>
    Protected Sub New(ByVal copy As SteepestDescent, forSOS As SystemOfSystems, Optional ByVal copyUID As Boolean = True)
        MyBase.New(copy, forSOS, copyUID)
        ' A copy starts with no iterations counted, whatever progress the source had made.
        _itNum = 0
    End Sub

    Protected Sub New(ByVal copy As SteepestDescent, Optional ByVal copyUID As Boolean = True)
        Me.New(copy, copy.mySOS, copyUID)
    End Sub

#End Region

End Class

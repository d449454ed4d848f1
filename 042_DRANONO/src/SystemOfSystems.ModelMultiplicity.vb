' Keeps a per-model multiplicity for this system of systems, stored in _modelMults by model GUID,
' along with checks on those values and log-entry registration. Reading a model with no entry
' gives the default of 1. The plain setter builds an undo pack and passes it to the undo-pack
' overload. That overload raises the changing events, honours cancellation, records the undo item,
' updates storage and then announces the change.
Partial Public Class SystemOfSystems
    Inherits StructureNode
    Implements ITimeframeProvider, IDisposable

#Region "Constraints"

#End Region

#Region "Model Mults"

    ''' <summary>
    ''' Returns the Model Multiplicity.
    ''' </summary>
    ''' <returns>int</returns>
    Default Public Overloads Property Multiplicity(ByVal ofModel As Model) As Integer
        Get
            Dim res As Integer = 0
            ' TryGetValue overwrites res when the GUID is found, so the initial 0 is never
            ' returned.
            If _modelMults.TryGetValue(ofModel.GUID, res) Then
                Return res
            Else
                ' A missing entry means the default multiplier; the setter removes entries set to
                ' 1, so both paths agree.
                Return 1
            End If
        End Get

        Set(ByVal newValue As Integer)
            ' An undo pack is built only when the value actually changes.
            If newValue <> Multiplicity(ofModel) Then
                Multiplicity(ofModel, Common.Entities.UtilFuncs.BuildChangeUndoPack("multiplicity", Me, Multiplicity(ofModel), newValue, Common.Undoing.ICompoundUndoable.BehaviorType.Sequential)) = newValue
            End If
        End Set
    End Property

    Default Public Overloads WriteOnly Property Multiplicity(ByVal ofModel As Model, ByVal undos As Common.Undoing.IUndoPack) As Integer
        Set(ByVal newValue As Integer)
            Dim oldValue As Integer = Multiplicity(ofModel)
            ' An unchanged value raises no events and adds no undo item.
            If newValue = oldValue Then Return

            Dim args As New Common.Events.ModifyingDependentValueEventArgs(Of Model, Integer)(oldValue, newValue, ofModel, "Multiplicity change", False)
            RaiseEvent ChangingModelMultiplicty(Me, args)

            RaiseEvent AfterChangingModelMultiplicty(Me, args)
            ' Both the Changing and AfterChanging handlers run before Cancel is read, so a handler
            ' of either event can veto the change.
            If Not args.Cancel Then
                undos.Add(New Common.Undoing.UndoablePropertyChange(Me, MULTIPLICITY_PROP, oldValue, newValue, ofModel)) 'add the undo item for the property change

                ' Only non-default values are stored; for example, setting 3 and then 1 removes
                ' the entry, and the getter falls back to 1.
                If newValue = 1 Then
                    'the default multiplier is 1, so need to entries for 1.
                    _modelMults.Remove(ofModel.GUID)
                Else
                    _modelMults(ofModel.GUID) = newValue
                End If

                RaiseEvent ChangedModelMultiplicty(Me, New Common.Events.ModifiedDependentValueWithUndoEventArgs(Of Model, Integer)(args, undos))

                MyBase.RaisePropertyChanged("Multiplicity")
            Else
                ' On cancellation, neither the undo pack nor the stored value is touched.
                RaiseEvent ChangeModelMultiplicityCanceled(Me, New Common.Events.ModifyDependentValueCanceledEventArgs(Of Model, Integer)(args))
            End If
        End Set

    End Property

    Public Overridable Function CheckMultiplicity(ByVal ofModel As Model, Optional ByVal errLog As Common.Logging.Log = Nothing) As Common.Logging.Log
        ' Checks the effective value, which is 1 when the model has no entry.
        Return TestMultiplicity(Multiplicity(ofModel), errLog)
    End Function

    Public Overridable Function TestMultiplicity(ByVal mult As Integer, Optional ByVal errLog As Common.Logging.Log = Nothing) As Common.Logging.Log
        Common.Logging.UtilFuncs.ValidateLog(errLog)
        ' For example, -2 logs the first error, 0 logs the second, and 5 logs nothing.
        If mult < 0 Then
            errLog.AddEntry(Common.Logging.LogCategories.Error, "Multiplicity values must be greater than or equal to 0", Nothing)
        ElseIf mult = 0 Then
            errLog.AddEntry(Common.Logging.LogCategories.Error, "Multiplicity values should be greater than 0", Nothing)
        End If

        Return errLog
    End Function

#End Region

#Region "Necessitation/Obviation Suboption Dependencies"

#End Region

    Public Overrides ReadOnly Property TypeName As String
        Get
            Return Common.Util.UtilFuncs.GetTypeName(Of SystemOfSystems)(Me, "Name")
        End Get
    End Property
    Public Overrides Sub GetEntryPrototypes(into As Common.Collections.List(Of Common.Logging.LogEntryPrototype))
        MyBase.GetEntryPrototypes(into)
        ' This class's prototypes are appended after those of the base class.
        into.AddRange(LOGENTMGR.AllPrototypes)
    End Sub
    Public Shared Shadows Sub RegisterAllLogEntries(reg As Common.Logging.LogEntryRegistry(Of Integer, String))
        StructureNode.RegisterAllLogEntries(reg)
        LOGENTMGR.RegisterAllEntries(reg)
    End Sub
End Class

' Wraps undo and redo of the base pack so that the supplied handler is detached from the period
' data's ChangedLoadDataList event while the base replays its changes, then reattached.
Imports MDT
Imports MELVARIA.Undoing
Imports MELVARIA.Data
Imports MELVARIA.DB
Imports dbU = MELVARIA.DB.Extensions
Namespace Global.MDT
    Public Class DetachedLoadDataReset
        Inherits Common.Undoing.UndoPack

        Private ReadOnly _rpd As IRegularPeriodData
        ''' <summary>
        ''' Kept so the same delegate can be removed and added back around each replay.
        ''' </summary>
        Private ReadOnly _listenFunc As Common.Events.UtilFuncs.EventHandler(Of IRegularPeriodData, Common.Events.ModifiedValueWithUndoEventArgs(Of Common.Databinding.IListWithUndo(Of Double)))
        Public Overrides Function Undo() As Boolean
            ' Without detaching first, a change the base replay makes to the load data list would
            ' reach this handler; the base result is returned only after reattaching.
            RemoveHandler _rpd.ChangedLoadDataList, _listenFunc
            Dim a = MyBase.Undo()
            AddHandler _rpd.ChangedLoadDataList, _listenFunc
            Return a
        End Function
        Public Overrides Function Redo() As Boolean
            RemoveHandler _rpd.ChangedLoadDataList, _listenFunc
            Dim a = MyBase.Redo()
            AddHandler _rpd.ChangedLoadDataList, _listenFunc
            Return a
        End Function
        
        Public Sub New(
                        rpd As IRegularPeriodData,
                        listenFunc As Common.Events.UtilFuncs.EventHandler(Of IRegularPeriodData, Common.Events.ModifiedValueWithUndoEventArgs(Of Common.Databinding.IListWithUndo(Of Double)))
                      )
        
            MyBase.New("")
            _rpd = rpd
            _listenFunc = listenFunc
        End Sub

    End Class
End Namespace

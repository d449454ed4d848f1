' Holds field-by-field accessors for three response-data fields (relative importance, limit
' stiffness and value beyond objective) across three stores: the cumulative map _cumRespData, the
' period map _periodRespData (both keyed by date range and also queried with a single date), and
' the single-value record _singValRespData. Each field has a plain setter that writes a readable
' description, wraps it in a new UndoPack and forwards to an overload that takes an IUndoPack.
' Date overloads first resolve the stored range for the date. Range and single-value overloads
' copy the current record, or the matching default, into a ResponseDataImpl with one field
' replaced, then store it through the whole-record PeriodResponseData, CumulativeResponseData or
' SingleValueResponseData setter. The Clear methods null every stored entry under one undo pack.
' The Check methods walk every stored record and pass each field to overridable Test hooks, which
' here only validate the log.
Imports System.ComponentModel.DataAnnotations
Imports C = Common

Partial Public MustInherit Class ResponseFunction
    Inherits C.Entities.Entity

#Region "RelativeImportance"

#Region "Period"

    ''' <summary>
    ''' Default is 1.0
    ''' </summary>
    Public Property PeriodRelativeImportance(ByVal atDate As Date) As Double
        Get
            ' The map is queried with a bare date, so the entry found for atDate is used. When no
            ' entry is found, the getter reports the default relative importance of 1 instead of
            ' failing.
            Dim rd As ResponseData = Nothing
            If Me._periodRespData.TryGetValue(atDate, rd) Then
                Return rd.RelativeImportance
            End If
            Return 1
        End Get
        Set(value As Double)
            ' Equal values return before any undo pack is built. For example, setting 1 on a date
            ' with no entry does nothing, because the getter already reports the default 1, so no
            ' record is created.
            If (value = Me.PeriodRelativeImportance(atDate)) Then
                Return
            End If

            ' The change is applied to the whole stored range found for atDate, not to that one
            ' day. The same key is used for the message's old value and for the forwarded
            ' assignment, so both refer to one entry.
            Dim atDateRg = Me._periodRespData.FindMapEntry(atDate).Key

            Dim owner = Me.myOwner
            ' The owner may be Nothing. The message then says <unknown> instead of calling
            ' GetTypeAndIDString on Nothing.
            Dim ownerName = If(owner Is Nothing, "<unknown>", owner.GetTypeAndIDString)

            Dim txt = "Change of period relative importance for " & Me.GetTypeAndIDString &
                " of " & ownerName &
                " in the range " & atDateRg.ToString(Me._dtDisplayFormat) &
                " from " & CStr(Me.PeriodRelativeImportance(atDateRg)) & " to " & CStr(value)

            ' A new pack per call gathers everything the forwarded setter records into one
            ' undoable step, labelled with txt.
            Dim undo As New C.Undoing.UndoPack(txt)
            Me.PeriodRelativeImportance(atDateRg, undo) = value
        End Set
    End Property
    ''' <summary>
    ''' Use this overload when the change must join an undo group the caller already holds. It
    ''' repeats the equality check so direct callers also skip no-op changes before the range
    ''' lookup.
    ''' </summary>
    Public WriteOnly Property PeriodRelativeImportance(ByVal atDate As Date, ByVal undos As C.Undoing.IUndoPack) As Double
        Set(value As Double)
            If (value = Me.PeriodRelativeImportance(atDate)) Then
                Return
            End If

            ' The resolved range key is what reaches the DateRange overload. Every date inside one
            ' stored range therefore edits the same record.
            Dim atDateRg = Me._periodRespData.FindMapEntry(atDate).Key

            Me.PeriodRelativeImportance(atDateRg, undos) = value
        End Set
    End Property
    ''' <summary>
    ''' Lookup by range key. When nothing is found for dr, the default 1 is returned, matching the
    ''' date-based getter.
    ''' </summary>
    Public Property PeriodRelativeImportance(ByVal dr As DateRange) As Double
        Get
            Dim rd As ResponseData = Nothing
            If (Me._periodRespData.TryGetValue(dr, rd)) Then
                Return rd.RelativeImportance
            End If
            Return 1
        End Get
        Set(ByVal value As Double)
            ' Comparing against the effective value, default included, means assigning 1 to an
            ' unset range stores nothing.
            If (value = Me.PeriodRelativeImportance(dr)) Then
                Return
            End If

            Dim owner = Me.myOwner
            Dim ownerName = If(owner Is Nothing, "<unknown>", owner.GetTypeAndIDString)

            Dim txt = "Change of period relative importance for " & Me.GetTypeAndIDString &
                " of " & ownerName &
                " in the range " & dr.ToString(Me._dtDisplayFormat) &
                " from " & CStr(Me.PeriodRelativeImportance(dr)) & " to " & CStr(value)

            ' The pack is built only after the no-op check, so unchanged values leave no empty
            ' undo step behind.
            Dim undo As New C.Undoing.UndoPack(txt)
            Me.PeriodRelativeImportance(dr, undo) = value
        End Set
    End Property
    ''' <summary>
    ''' Every period relative-importance setter ends here. A stored record is never edited in place;
    ''' it is replaced by an altered copy.
    ''' </summary>
    Public WriteOnly Property PeriodRelativeImportance(ByVal dr As DateRange, ByVal undos As C.Undoing.IUndoPack) As Double
        ' MANIPULATORS
        Set(ByVal value As Double)
            ' return if previously set
            If (value = Me.PeriodRelativeImportance(dr)) Then
                Return
            End If

            ' The copy source is the current record for dr, or DefaultPeriodResponseData when the
            ' range has none, so the record's other fields keep their stored or default values.
            ' Example: setting 2.5 on an empty range stores the default record with
            ' RelativeImportance changed to 2.5.
            Dim rd = Me.PeriodResponseData(dr)
            If (rd Is Nothing) Then rd = Me.DefaultPeriodResponseData

            Dim newData As New ResponseDataImpl(rd) With {
                .RelativeImportance = value
               }
            ' Storing through the whole-record setter applies its UsePeriodResponses check and the
            ' SetMapResponseData call with the caller's pack.
            Me.PeriodResponseData(dr, undos) = newData
        End Set
    End Property
#End Region

#Region "Single Value"
    ''' <summary>
    ''' _singValRespData being Nothing means no single-value record has been stored, and the default
    ''' 1 is reported.
    ''' </summary>
    Public Property SingleValueRelativeImportance() As Double
        Get
            If (Me._singValRespData Is Nothing) Then Return 1
            Return Me._singValRespData.RelativeImportance
        End Get
        Set(ByVal value As Double)
            ' Assigning the current effective value, such as 1 while no record exists, returns
            ' without creating a pack or a record.
            If (value = Me.SingleValueRelativeImportance) Then
                Return
            End If

            Dim owner = Me.myOwner
            Dim ownerName = If(owner Is Nothing, "<unknown>", owner.GetTypeAndIDString)

            ' Unlike the period text, this message has no range part, since there is only one
            ' single-value record.
            Dim txt = "Change of single value relative importance for " & Me.GetTypeAndIDString &
                " of " & ownerName &
                " from " & CStr(Me.SingleValueRelativeImportance) & " to " & CStr(value)
            Dim undo As New C.Undoing.UndoPack(txt)
            Me.SingleValueRelativeImportance(undo) = value
        End Set
    End Property
    ''' <summary>
    ''' Same copy-and-replace path as the period variant, applied to the single record, with
    ''' DefaultSingleValueResponseData as the fallback copy source.
    ''' </summary>
    Public WriteOnly Property SingleValueRelativeImportance(ByVal undos As C.Undoing.IUndoPack) As Double
        Set(ByVal value As Double)
            ' return if previously set
            If (value = Me.SingleValueRelativeImportance) Then
                Return
            End If

            ' SingleValueResponseData is read here rather than the field, but the fallback covers
            ' the same no-record case the getter reports as 1.
            Dim rd = Me.SingleValueResponseData
            If (rd Is Nothing) Then rd = Me.DefaultSingleValueResponseData

            Dim newData As New ResponseDataImpl(rd) With {
                .RelativeImportance = value
               }
            ' The copy is assigned through SingleValueResponseData(undos), so the caller's pack
            ' receives this change.
            Me.SingleValueResponseData(undos) = newData
        End Set
    End Property
#End Region

#End Region

#Region "LimitStiffness"

#Region "Cumulative"

    ''' <summary>
    ''' Default is StiffnessLevel.Medium
    ''' </summary>
    Public Property CumulativeLimitStiffness(ByVal atDate As Date) As StiffnessLevel
        Get
            ' Same single-date lookup as the period getters, but on _cumRespData. A date with no
            ' entry reports StiffnessLevel.Medium.
            Dim rd As ResponseData = Nothing
            If Me._cumRespData.TryGetValue(atDate, rd) Then
                Return rd.LimitStiffness
            End If
            Return StiffnessLevel.Medium
        End Get
        Set(value As StiffnessLevel)
            ' Comparison is against the effective value, so assigning Medium to an uncovered date
            ' is a no-op and creates no entry.
            If (value = Me.CumulativeLimitStiffness(atDate)) Then
                Return
            End If

            ' The resolved key makes the message's "from" value and the forwarded change refer to
            ' the same stored cumulative entry.
            Dim atDateRg = Me._cumRespData.FindMapEntry(atDate).Key

            Dim owner = Me.myOwner
            Dim ownerName = If(owner Is Nothing, "<unknown>", owner.GetTypeAndIDString)

            ' Enum values are written with ToString, so the message shows level names rather than
            ' numbers.
            Dim txt = "Change of cumulative limit stiffness for " & Me.GetTypeAndIDString &
                " of " & ownerName &
                " in the range " & atDateRg.ToString(Me._dtDisplayFormat) &
                " from " & Me.CumulativeLimitStiffness(atDateRg).ToString & " to " & value.ToString

            Dim undo As New C.Undoing.UndoPack(txt)
            Me.CumulativeLimitStiffness(atDateRg, undo) = value
        End Set
    End Property
    ''' <summary>
    ''' Caller-pack variant for a date. It forwards to the DateRange overload after resolving the
    ''' range, like the period versions do.
    ''' </summary>
    Public WriteOnly Property CumulativeLimitStiffness(ByVal atDate As Date, ByVal undos As C.Undoing.IUndoPack) As StiffnessLevel
        Set(value As StiffnessLevel)
            If (value = Me.CumulativeLimitStiffness(atDate)) Then
                Return
            End If

            Dim atDateRg = Me._cumRespData.FindMapEntry(atDate).Key

            Me.CumulativeLimitStiffness(atDateRg, undos) = value
        End Set
    End Property
    ''' <summary>
    ''' Range-key read of the cumulative map, defaulting to StiffnessLevel.Medium when no record is
    ''' found for dr.
    ''' </summary>
    Public Property CumulativeLimitStiffness(ByVal dr As DateRange) As StiffnessLevel
        Get
            Dim rd As ResponseData = Nothing
            If (Me._cumRespData.TryGetValue(dr, rd)) Then
                Return rd.LimitStiffness
            End If
            Return StiffnessLevel.Medium
        End Get
        Set(ByVal value As StiffnessLevel)
            ' Equal values return before the owner name and message are built.
            If (value = Me.CumulativeLimitStiffness(dr)) Then
                Return
            End If

            Dim owner = Me.myOwner
            Dim ownerName = If(owner Is Nothing, "<unknown>", owner.GetTypeAndIDString)

            Dim txt = "Change of cumulative limit stiffness for " & Me.GetTypeAndIDString &
                " of " & ownerName &
                " in the range " & dr.ToString(Me._dtDisplayFormat) &
                " from " & Me.CumulativeLimitStiffness(dr).ToString & " to " & value.ToString

            Dim undo As New C.Undoing.UndoPack(txt)
            Me.CumulativeLimitStiffness(dr, undo) = value
        End Set
    End Property
    ''' <summary>
    ''' All cumulative limit-stiffness setters end here. The copy source falls back to
    ''' DefaultCumulativeResponseData, so a first change to an empty range keeps that default's
    ''' other fields.
    ''' </summary>
    Public WriteOnly Property CumulativeLimitStiffness(ByVal dr As DateRange, ByVal undos As C.Undoing.IUndoPack) As StiffnessLevel
        ' MANIPULATORS
        Set(ByVal value As StiffnessLevel)
            ' return if previously set
            If (value = Me.CumulativeLimitStiffness(dr)) Then
                Return
            End If

            ' CumulativeResponseData(dr) is the one-argument getter. It yields Nothing for a
            ' missing range, which triggers the default below.
            Dim rd = Me.CumulativeResponseData(dr)
            If (rd Is Nothing) Then rd = Me.DefaultCumulativeResponseData

            Dim newData As New ResponseDataImpl(rd) With {
                .LimitStiffness = value
               }
            ' The whole-record setter rejects the copy when UseCumulativeResponses is off, so this
            ' throws ApplicationError in that state.
            Me.CumulativeResponseData(dr, undos) = newData
        End Set
    End Property
#End Region

#Region "Period"

    ''' <summary>
    ''' Default is StiffnessLevel.Medium
    ''' </summary>
    Public Property PeriodLimitStiffness(ByVal atDate As Date) As StiffnessLevel
        Get
            ' Period map lookup by date. Without an entry the stiffness defaults to Medium, like
            ' the cumulative and single-value getters.
            Dim rd As ResponseData = Nothing
            If Me._periodRespData.TryGetValue(atDate, rd) Then
                Return rd.LimitStiffness
            End If
            Return StiffnessLevel.Medium
        End Get
        Set(value As StiffnessLevel)
            ' No-op check on the effective value. Setting Medium on an uncovered date changes
            ' nothing.
            If (value = Me.PeriodLimitStiffness(atDate)) Then
                Return
            End If

            ' The change is widened to the stored period range found for atDate.
            Dim atDateRg = Me._periodRespData.FindMapEntry(atDate).Key

            Dim owner = Me.myOwner
            Dim ownerName = If(owner Is Nothing, "<unknown>", owner.GetTypeAndIDString)

            Dim txt = "Change of period limit stiffness for " & Me.GetTypeAndIDString &
                " of " & ownerName &
                " in the range " & atDateRg.ToString(Me._dtDisplayFormat) &
                " from " & Me.PeriodLimitStiffness(atDateRg).ToString & " to " & value.ToString

            Dim undo As New C.Undoing.UndoPack(txt)
            ' The range overload performs the copy and store.
            Me.PeriodLimitStiffness(atDateRg, undo) = value
        End Set
    End Property
    ''' <summary>
    ''' Caller-pack date variant. It resolves the range and defers to the DateRange overload.
    ''' </summary>
    Public WriteOnly Property PeriodLimitStiffness(ByVal atDate As Date, ByVal undos As C.Undoing.IUndoPack) As StiffnessLevel
        Set(value As StiffnessLevel)
            If (value = Me.PeriodLimitStiffness(atDate)) Then
                Return
            End If

            Dim atDateRg = Me._periodRespData.FindMapEntry(atDate).Key

            Me.PeriodLimitStiffness(atDateRg, undos) = value
        End Set
    End Property
    ''' <summary>
    ''' Returns Medium when no period record is found for dr.
    ''' </summary>
    Public Property PeriodLimitStiffness(ByVal dr As DateRange) As StiffnessLevel
        Get
            Dim rd As ResponseData = Nothing
            If (Me._periodRespData.TryGetValue(dr, rd)) Then
                Return rd.LimitStiffness
            End If
            Return StiffnessLevel.Medium
        End Get
        Set(ByVal value As StiffnessLevel)
            If (value = Me.PeriodLimitStiffness(dr)) Then
                Return
            End If

            Dim owner = Me.myOwner
            Dim ownerName = If(owner Is Nothing, "<unknown>", owner.GetTypeAndIDString)

            Dim txt = "Change of period limit stiffness for " & Me.GetTypeAndIDString &
                " of " & ownerName &
                " in the range " & dr.ToString(Me._dtDisplayFormat) &
                " from " & Me.PeriodLimitStiffness(dr).ToString & " to " & value.ToString

            Dim undo As New C.Undoing.UndoPack(txt)
            Me.PeriodLimitStiffness(dr, undo) = value
        End Set
    End Property
    ''' <summary>
    ''' Final period limit-stiffness setter. Only LimitStiffness differs between the stored copy and
    ''' its source record.
    ''' </summary>
    Public WriteOnly Property PeriodLimitStiffness(ByVal dr As DateRange, ByVal undos As C.Undoing.IUndoPack) As StiffnessLevel
        ' MANIPULATORS
        Set(ByVal value As StiffnessLevel)
            ' return if previously set
            If (value = Me.PeriodLimitStiffness(dr)) Then
                Return
            End If

            ' A missing record falls back to DefaultPeriodResponseData, so the copy still carries
            ' valid values for the other fields.
            Dim rd = Me.PeriodResponseData(dr)
            If (rd Is Nothing) Then rd = Me.DefaultPeriodResponseData

            Dim newData As New ResponseDataImpl(rd) With {
                .LimitStiffness = value
               }
            ' This throws ApplicationError when UsePeriodResponses is off, since the copy is never
            ' Nothing.
            Me.PeriodResponseData(dr, undos) = newData
        End Set
    End Property
#End Region

#Region "Single Value"
    ''' <summary>
    ''' Medium is reported when no single-value record exists.
    ''' </summary>
    Public Property SingleValueLimitStiffness() As StiffnessLevel
        Get
            If (Me._singValRespData Is Nothing) Then Return StiffnessLevel.Medium
            Return Me._singValRespData.LimitStiffness
        End Get
        Set(ByVal value As StiffnessLevel)
            ' Assigning the effective value, Medium while no record exists, returns without
            ' creating anything.
            If (value = Me.SingleValueLimitStiffness) Then
                Return
            End If

            Dim owner = Me.myOwner
            Dim ownerName = If(owner Is Nothing, "<unknown>", owner.GetTypeAndIDString)

            Dim txt = "Change of single value limit stiffness for " & Me.GetTypeAndIDString &
                " of " & ownerName &
                " from " & Me.SingleValueLimitStiffness.ToString & " to " & value.ToString
            Dim undo As New C.Undoing.UndoPack(txt)
            Me.SingleValueLimitStiffness(undo) = value
        End Set
    End Property
    ''' <summary>
    ''' Replaces the single-value record with a copy whose LimitStiffness is the new value.
    ''' </summary>
    Public WriteOnly Property SingleValueLimitStiffness(ByVal undos As C.Undoing.IUndoPack) As StiffnessLevel
        Set(ByVal value As StiffnessLevel)
            ' return if previously set
            If (value = Me.SingleValueLimitStiffness) Then
                Return
            End If

            ' The fallback to DefaultSingleValueResponseData gives the first stored record default
            ' values for its other fields.
            Dim rd = Me.SingleValueResponseData
            If (rd Is Nothing) Then rd = Me.DefaultSingleValueResponseData

            Dim newData As New ResponseDataImpl(rd) With {
                .LimitStiffness = value
               }
            Me.SingleValueResponseData(undos) = newData
        End Set
    End Property
#End Region

#End Region

#Region "ValueBeyondObjective"

#Region "Cumulative"

    ''' <summary>
    ''' Default is ValueBeyondObjective.Medium
    ''' </summary>
    Public Property CumulativeValueBeyondObjective(ByVal atDate As Date) As ValueBeyondObjective
        Get
            ' Same date lookup on the cumulative map. ValueBeyondObjective.Medium is the default
            ' for uncovered dates.
            Dim rd As ResponseData = Nothing
            If Me._cumRespData.TryGetValue(atDate, rd) Then
                Return rd.ValueBeyondObjective
            End If
            Return ValueBeyondObjective.Medium
        End Get
        Set(value As ValueBeyondObjective)
            ' The no-op check uses the defaulted value, so Medium on an uncovered date stores
            ' nothing.
            If (value = Me.CumulativeValueBeyondObjective(atDate)) Then
                Return
            End If

            ' The range key for atDate is used for both the message and the change.
            Dim atDateRg = Me._cumRespData.FindMapEntry(atDate).Key

            Dim owner = Me.myOwner
            Dim ownerName = If(owner Is Nothing, "<unknown>", owner.GetTypeAndIDString)

            Dim txt = "Change of cumulative value beyond objective for " & Me.GetTypeAndIDString &
                " of " & ownerName &
                " in the range " & atDateRg.ToString(Me._dtDisplayFormat) &
                " from " & Me.CumulativeValueBeyondObjective(atDateRg).ToString & " to " & value.ToString

            Dim undo As New C.Undoing.UndoPack(txt)
            Me.CumulativeValueBeyondObjective(atDateRg, undo) = value
        End Set
    End Property
    ''' <summary>
    ''' Caller-pack date variant that forwards after resolving the range.
    ''' </summary>
    Public WriteOnly Property CumulativeValueBeyondObjective(ByVal atDate As Date, ByVal undos As C.Undoing.IUndoPack) As ValueBeyondObjective
        Set(value As ValueBeyondObjective)
            If (value = Me.CumulativeValueBeyondObjective(atDate)) Then
                Return
            End If

            Dim atDateRg = Me._cumRespData.FindMapEntry(atDate).Key

            Me.CumulativeValueBeyondObjective(atDateRg, undos) = value
        End Set
    End Property
    ''' <summary>
    ''' Range-key read with the Medium default when nothing is found for dr.
    ''' </summary>
    Public Property CumulativeValueBeyondObjective(ByVal dr As DateRange) As ValueBeyondObjective
        Get
            Dim rd As ResponseData = Nothing
            If (Me._cumRespData.TryGetValue(dr, rd)) Then
                Return rd.ValueBeyondObjective
            End If
            Return ValueBeyondObjective.Medium
        End Get
        Set(ByVal value As ValueBeyondObjective)
            If (value = Me.CumulativeValueBeyondObjective(dr)) Then
                Return
            End If

            Dim owner = Me.myOwner
            Dim ownerName = If(owner Is Nothing, "<unknown>", owner.GetTypeAndIDString)

            Dim txt = "Change of cumulative value beyond objective for " & Me.GetTypeAndIDString &
                " of " & ownerName &
                " in the range " & dr.ToString(Me._dtDisplayFormat) &
                " from " & Me.CumulativeValueBeyondObjective(dr).ToString & " to " & value.ToString

            Dim undo As New C.Undoing.UndoPack(txt)
            Me.CumulativeValueBeyondObjective(dr, undo) = value
        End Set
    End Property
    ''' <summary>
    ''' Final cumulative value-beyond-objective setter. It copies the stored or default cumulative
    ''' record and replaces only ValueBeyondObjective.
    ''' </summary>
    Public WriteOnly Property CumulativeValueBeyondObjective(ByVal dr As DateRange, ByVal undos As C.Undoing.IUndoPack) As ValueBeyondObjective
        'MANIPULATORS
        Set(ByVal value As ValueBeyondObjective)
            ' return if previously set
            If (value = Me.CumulativeValueBeyondObjective(dr)) Then
                Return
            End If

            ' A missing range gives Nothing here, so DefaultCumulativeResponseData becomes the
            ' copy source.
            Dim rd = Me.CumulativeResponseData(dr)
            If (rd Is Nothing) Then rd = Me.DefaultCumulativeResponseData

            Dim newData As New ResponseDataImpl(rd) With {
                .ValueBeyondObjective = value
               }
            Me.CumulativeResponseData(dr, undos) = newData
        End Set
    End Property
#End Region

#Region "Period"

    ''' <summary>
    ''' Default is ValueBeyondObjective.Medium
    ''' </summary>
    Public Property PeriodValueBeyondObjective(ByVal atDate As Date) As ValueBeyondObjective
        Get
            ' Period lookup by date, defaulting to ValueBeyondObjective.Medium.
            Dim rd As ResponseData = Nothing
            If Me._periodRespData.TryGetValue(atDate, rd) Then
                Return rd.ValueBeyondObjective
            End If
            Return ValueBeyondObjective.Medium
        End Get
        Set(value As ValueBeyondObjective)
            ' An unchanged effective value returns before any range lookup or pack.
            If (value = Me.PeriodValueBeyondObjective(atDate)) Then
                Return
            End If

            ' The date is widened to its stored period range.
            Dim atDateRg = Me._periodRespData.FindMapEntry(atDate).Key

            Dim owner = Me.myOwner
            Dim ownerName = If(owner Is Nothing, "<unknown>", owner.GetTypeAndIDString)

            Dim txt = "Change of period value beyond objective for " & Me.GetTypeAndIDString &
                " of " & ownerName &
                " in the range " & atDateRg.ToString(Me._dtDisplayFormat) &
                " from " & Me.PeriodValueBeyondObjective(atDateRg).ToString & " to " & value.ToString

            Dim undo As New C.Undoing.UndoPack(txt)
            Me.PeriodValueBeyondObjective(atDateRg, undo) = value
        End Set
    End Property
    ''' <summary>
    ''' Caller-pack date variant. It resolves the range and defers to the DateRange overload.
    ''' </summary>
    Public WriteOnly Property PeriodValueBeyondObjective(ByVal atDate As Date, ByVal undos As C.Undoing.IUndoPack) As ValueBeyondObjective
        Set(value As ValueBeyondObjective)
            If (value = Me.PeriodValueBeyondObjective(atDate)) Then
                Return
            End If

            Dim atDateRg = Me._periodRespData.FindMapEntry(atDate).Key

            Me.PeriodValueBeyondObjective(atDateRg, undos) = value
        End Set
    End Property
    ''' <summary>
    ''' Returns Medium when no period record is found for dr.
    ''' </summary>
    Public Property PeriodValueBeyondObjective(ByVal dr As DateRange) As ValueBeyondObjective
        Get
            Dim rd As ResponseData = Nothing
            If (Me._periodRespData.TryGetValue(dr, rd)) Then
                Return rd.ValueBeyondObjective
            End If
            Return ValueBeyondObjective.Medium
        End Get
        Set(ByVal value As ValueBeyondObjective)
            If (value = Me.PeriodValueBeyondObjective(dr)) Then
                Return
            End If

            Dim owner = Me.myOwner
            Dim ownerName = If(owner Is Nothing, "<unknown>", owner.GetTypeAndIDString)

            Dim txt = "Change of period value beyond objective for " & Me.GetTypeAndIDString &
                " of " & ownerName &
                " in the range " & dr.ToString(Me._dtDisplayFormat) &
                " from " & Me.PeriodValueBeyondObjective(dr).ToString & " to " & value.ToString

            Dim undo As New C.Undoing.UndoPack(txt)
            Me.PeriodValueBeyondObjective(dr, undo) = value
        End Set
    End Property
    ''' <summary>
    ''' Final period value-beyond-objective setter, following the same copy-and-replace path as the
    ''' other period fields.
    ''' </summary>
    Public WriteOnly Property PeriodValueBeyondObjective(ByVal dr As DateRange, ByVal undos As C.Undoing.IUndoPack) As ValueBeyondObjective
        'MANIPULATORS
        Set(ByVal value As ValueBeyondObjective)
            ' return if previously set
            If (value = Me.PeriodValueBeyondObjective(dr)) Then
                Return
            End If

            ' A missing record is replaced by DefaultPeriodResponseData as the copy source.
            Dim rd = Me.PeriodResponseData(dr)
            If (rd Is Nothing) Then rd = Me.DefaultPeriodResponseData

            Dim newData As New ResponseDataImpl(rd) With {
                .ValueBeyondObjective = value
               }
            Me.PeriodResponseData(dr, undos) = newData
        End Set
    End Property
#End Region

#Region "Single Value"
    ''' <summary>
    ''' Medium is reported when no single-value record exists.
    ''' </summary>
    Public Property SingleValueValueBeyondObjective() As ValueBeyondObjective
        Get
            If (Me._singValRespData Is Nothing) Then Return ValueBeyondObjective.Medium
            Return Me._singValRespData.ValueBeyondObjective
        End Get
        Set(ByVal value As ValueBeyondObjective)
            If (value = Me.SingleValueValueBeyondObjective) Then
                Return
            End If

            Dim owner = Me.myOwner
            Dim ownerName = If(owner Is Nothing, "<unknown>", owner.GetTypeAndIDString)

            Dim txt = "Change of single value value beyond objective for " & Me.GetTypeAndIDString &
                " of " & ownerName &
                " from " & Me.SingleValueValueBeyondObjective.ToString & " to " & value.ToString
            Dim undo As New C.Undoing.UndoPack(txt)
            Me.SingleValueValueBeyondObjective(undo) = value
        End Set
    End Property
    ''' <summary>
    ''' Copy-and-replace on the single record, with the default record as the fallback source.
    ''' </summary>
    Public WriteOnly Property SingleValueValueBeyondObjective(ByVal undos As C.Undoing.IUndoPack) As ValueBeyondObjective
        Set(ByVal value As ValueBeyondObjective)
            ' return if previously set
            If (value = Me.SingleValueValueBeyondObjective) Then
                Return
            End If

            ' SingleValueResponseData may be Nothing when nothing is stored yet; the next line
            ' covers that case.
            Dim rd = Me.SingleValueResponseData
            If (rd Is Nothing) Then rd = Me.DefaultSingleValueResponseData

            Dim newData As New ResponseDataImpl(rd) With {
                .ValueBeyondObjective = value
               }
            Me.SingleValueResponseData(undos) = newData
        End Set
    End Property
#End Region

#End Region

#Region "Common Factorys"

#Region "Period"
    ''''''''''''''''''''''''''''''''''''''''''''''''''''''
    '' Get periodresponsedata associated with InRng
    '' return nothing if not set
    ''''''''''''''''''''''''''''''''''''''''''''''''''''''
    Public Property PeriodResponseData(ByVal inRng As DateRange) As ResponseData
        Get
            ' TryGetValue leaves result as Nothing when no entry is found, which is the documented
            ' "not set" return.
            Dim result As ResponseData = Nothing

            Me._periodRespData.TryGetValue(inRng, result)

            Return result
        End Get
        Set(ByVal value As ResponseData)
            ' return if no effective change
            If (value IsNot Nothing AndAlso value.Equals(Me.PeriodResponseData(inRng))) Then
                ' A non-null value equal to the stored record returns early. Nothing always
                ' proceeds, which is the path the Clear methods use to remove entries.
                Return
            End If

            Dim owner = Me.myOwner
            Dim ownerName = If(owner Is Nothing, "<unknown>", owner.GetTypeAndIDString)

            ' The description names the owner, or <unknown> when there is none, and the range.
            Dim txt = "Change of all period response data for " & Me.GetTypeAndIDString &
                " of " & ownerName &
                " in the range " & inRng.ToString(Me._dtDisplayFormat) & "."
            Dim undo As New C.Undoing.UndoPack(txt)
            Me.PeriodResponseData(inRng, undo) = value
        End Set
    End Property
    ''' <summary>
    ''' Non-null data is refused when UsePeriodResponses is off, but Nothing is still accepted so
    ''' entries can be cleared in that state. Accepted changes go to SetMapResponseData with the
    ''' period map, the changing, changed and canceled events, the property-name constants and the
    ''' caller's pack.
    ''' </summary>
    Public WriteOnly Property PeriodResponseData(ByVal inRng As DateRange, ByVal undos As C.Undoing.IUndoPack) As ResponseData
        Set(ByVal value As ResponseData)
            ' arg check
            If (value IsNot Nothing AndAlso Not Me.UsePeriodResponses) Then
                ' Raised before any change, so a rejected assignment leaves the map untouched.
                Throw New C.Exceptions.ApplicationError("An attempt was made to change the value of the PeriodResponseData property on " & Me.GetTypeAndIDString & " which is not using period response data.")
            End If

            ' return if previously set
            If (value IsNot Nothing AndAlso value.Equals(Me.PeriodResponseData(inRng))) Then
                ' An equal record leaves the map unchanged and raises no change events.
                Return
            End If

            ' modify the collection
            Me.SetMapResponseData(inRng, value, Me._periodRespData, Me.ChangingPeriodResponseDataEvent, Me.ChangedPeriodResponseDataEvent, Me.ChangePeriodResponseDataCanceledEvent, ResponseFunction.PER_RESP_DATA_PROP, ResponseFunction.PER_DATA_PROP, "period response data", NameOf(Me.PeriodResponseData), undos)
        End Set
    End Property
#End Region

#Region "cumulative"
    ''''''''''''''''''''''''''''''''''''''''''''''''''''''
    '' Get cumulativeresponsedata associated with InRng
    '' return nothing if not set
    ''''''''''''''''''''''''''''''''''''''''''''''''''''''
    Public Property CumulativeResponseData(ByVal inRng As DateRange) As ResponseData
        Get
            ' Missing ranges yield Nothing, as in the period getter.
            Dim result As ResponseData = Nothing

            Me._cumRespData.TryGetValue(inRng, result)

            Return result
        End Get
        Set(ByVal value As ResponseData)
            ' return if no effective change
            If (value IsNot Nothing AndAlso value.Equals(Me.CumulativeResponseData(inRng))) Then
                ' As with the period setter, only a non-null equal value counts as no change.
                Return
            End If

            ' Unlike the period text, this description names only this function, not its owner.
            Dim txt = "Change of all cumulative response data for " & Me.GetTypeAndIDString &
                " in the range " & inRng.ToString(Me._dtDisplayFormat) & "."
            Dim undo As New C.Undoing.UndoPack(txt)
            Me.CumulativeResponseData(inRng, undo) = value
        End Set
    End Property
    ''' <summary>
    ''' This overload also has a getter. Its Equals check below still calls the one-argument getter,
    ''' not this one.
    ''' </summary>
    Public Property CumulativeResponseData(ByVal inRng As DateRange, ByVal undos As C.Undoing.IUndoPack) As ResponseData
        Get
            ' Reads by indexer, without the TryGetValue fallback to Nothing used by the
            ' one-argument getter.
            Return Me._cumRespData(inRng)
        End Get
        Set(ByVal value As ResponseData)
            ' arg check
            If (value IsNot Nothing AndAlso Not Me.UseCumulativeResponses) Then
                ' Only non-null data is refused when cumulative responses are off; Nothing still
                ' reaches SetMapResponseData so entries can be cleared.
                Throw New C.Exceptions.ApplicationError("An attempt was made to change the value of the CumulativeResponseData property on " & Me.GetTypeAndIDString & " which is not using cumulative response data.")
            End If

            ' return if previously set
            If (value IsNot Nothing AndAlso value.Equals(Me.CumulativeResponseData(inRng))) Then
                ' A non-null equal record returns without calling SetMapResponseData.
                Return
            End If

            ' modify the collection
            Me.SetMapResponseData(inRng, value, Me._cumRespData, Me.ChangingCumulativeResponseDataEvent, Me.ChangedCumulativeResponseDataEvent, Me.ChangeCumulativeResponseDataCanceledEvent, ResponseFunction.CUM_RESP_DATA_PROP, ResponseFunction.CUM_DATA_PROP, "cumulative response data", NameOf(Me.CumulativeResponseData), undos)
        End Set
    End Property
#End Region

    ''' <summary>
    ''' All per-range removals go into one pack marked Sequential, giving a single undo step for the
    ''' whole clear.
    ''' </summary>
    Public Sub ClearCumulativeResponseData()
        Me.ClearCumulativeResponseData(New C.Undoing.UndoPack("Clear all cumulative response data for " & Me.GetTypeAndIDString, C.Undoing.ICompoundUndoable.BehaviorType.Sequential))
    End Sub
    Public Sub ClearCumulativeResponseData(ByVal undos As C.Undoing.IUndoPack)
        ' The keys are copied into a new list first, because each assignment below changes
        ' _cumRespData and its live key collection would otherwise change during the loop.
        Dim rgs = New C.Collections.List(Of DateRange)(Me._cumRespData.Keys)

        For Each rng In rgs
            ' Nothing skips both the UseCumulativeResponses check and the equality shortcut, so
            ' every stored range reaches SetMapResponseData with this pack. An empty map makes the
            ' loop do nothing.
            Me.CumulativeResponseData(rng, undos) = Nothing
        Next rng
    End Sub

    ''' <summary>
    ''' Same single Sequential pack as the cumulative clear, covering every period range.
    ''' </summary>
    Public Sub ClearPeriodResponseData()
        Me.ClearPeriodResponseData(New C.Undoing.UndoPack("Clear all period response data for " & Me.GetTypeAndIDString, C.Undoing.ICompoundUndoable.BehaviorType.Sequential))
    End Sub
    Public Sub ClearPeriodResponseData(ByVal undos As C.Undoing.IUndoPack)
        ' The snapshot of keys makes the removals below safe to perform while looping.
        Dim rgs = New C.Collections.List(Of DateRange)(Me._periodRespData.Keys)

        For Each rng In rgs
            ' Each range is cleared through the undo overload, so removals are recorded in the
            ' caller's pack even when UsePeriodResponses is off.
            Me.PeriodResponseData(rng, undos) = Nothing
        Next rng
    End Sub

    Public Sub ClearSingleValueResponseData()
        ' There is only one record, so a plain UndoPack without the Sequential behaviour is
        ' enough.
        Me.ClearSingleValueResponseData(New C.Undoing.UndoPack("Clear the single value response data for " & Me.GetTypeAndIDString))
    End Sub

    Public Sub ClearSingleValueResponseData(ByVal undos As C.Undoing.IUndoPack)
        ' Assigning Nothing goes through the same undo-recording setter the field setters use.
        Me.SingleValueResponseData(undos) = Nothing
    End Sub

#End Region

#Region "Limits Check"
    ''' <summary>
    ''' An unselected function returns the log without checking anything. Otherwise records are
    ''' checked in this order: cumulative, then period, then the single value.
    ''' </summary>
    Public Overridable Function CheckAllLimitStiffnesses(Optional ByVal errLog As C.Logging.Log = Nothing) As C.Logging.Log
        ' make sure something is passed back, either what comes in or a new empty list
        C.Logging.UtilFuncs.ValidateLog(errLog)

        If Not Me.IsSelected Then Return errLog

        ' check cumulative Values
        For Each kvp In Me._cumRespData
            ' The return value is discarded, so anything a check finds must be added to the errLog
            ' object passed down.
            Me.CheckLimitStiffness(kvp.Value, kvp.Key, errLog)
        Next kvp

        ' check period Values
        For Each kvp In Me._periodRespData
            ' Period entries get the same range-based context text as cumulative ones.
            Me.CheckLimitStiffness(kvp.Value, kvp.Key, errLog)
        Next kvp

        ' check single Value
        If (Me._singValRespData IsNot Nothing) Then
            ' The String overload is chosen here, so the context reads "for single value" instead
            ' of a date range.
            Me.CheckLimitStiffness(Me._singValRespData, "for single value", errLog)
        End If

        ' With no records stored, the log comes back with nothing added by this method.
        Return errLog
    End Function
    ''' <summary>
    ''' A Nothing range gives an empty context string. Otherwise the context is "in date range "
    ''' followed by the range formatted with _dtDisplayFormat.
    ''' </summary>
    Public Overridable Function CheckLimitStiffness(ByVal rd As ResponseData, Optional ByVal dr As DateRange = Nothing, Optional ByVal errLog As C.Logging.Log = Nothing) As C.Logging.Log
        Dim context = String.Empty
        If dr IsNot Nothing Then context = "in date range " & dr.ToString(Me._dtDisplayFormat)

        Return Me.TestLimitStiffness(rd.LimitStiffness, context, errLog)
    End Function

    ''' <summary>
    ''' Lets callers give any context text, as CheckAllLimitStiffnesses does for the single-value
    ''' record.
    ''' </summary>
    Public Overridable Function CheckLimitStiffness(ByVal rd As ResponseData, ByVal context As String, Optional ByVal errLog As C.Logging.Log = Nothing) As C.Logging.Log
        Return Me.TestLimitStiffness(rd.LimitStiffness, context, errLog)
    End Function

    ''' <summary>
    ''' The base hook adds no entries and only returns the validated log. Every Check path funnels
    ''' here, so overriding classes supply the real stiffness rules in this one place.
    ''' </summary>
    Public Overridable Function TestLimitStiffness(ByVal potential As StiffnessLevel, ByVal context As String, Optional ByVal errLog As C.Logging.Log = Nothing) As C.Logging.Log
        Return C.Logging.UtilFuncs.ValidateLog(errLog)
    End Function
#End Region

#Region "Value Beyond Objective Check"
    ''' <summary>
    ''' Same selection guard and cumulative, period, single-value order as CheckAllLimitStiffnesses,
    ''' applied to ValueBeyondObjective.
    ''' </summary>
    Public Overridable Function CheckAllValueBeyondObjectives(Optional ByVal errLog As C.Logging.Log = Nothing) As C.Logging.Log
        ' make sure something is passed back, either what comes in or a new empty list
        C.Logging.UtilFuncs.ValidateLog(errLog)

        If Not Me.IsSelected Then Return errLog

        ' check cumulative Values
        For Each kvp In Me._cumRespData
            ' The result is discarded; findings must be written into errLog itself.
            Me.CheckValueBeyondObjective(kvp.Value, kvp.Key, errLog)
        Next kvp

        ' check period Values
        For Each kvp In Me._periodRespData
            Me.CheckValueBeyondObjective(kvp.Value, kvp.Key, errLog)
        Next kvp

        ' check single Value
        If (Me._singValRespData IsNot Nothing) Then
            ' The String overload is used here, with the context "for single value".
            Me.CheckValueBeyondObjective(Me._singValRespData, "for single value", errLog)
        End If

        Return errLog
    End Function
    ''' <summary>
    ''' Builds the same range context text as the stiffness check; an empty context is used when dr
    ''' is Nothing.
    ''' </summary>
    Public Overridable Function CheckValueBeyondObjective(ByVal rd As ResponseData, Optional ByVal dr As DateRange = Nothing, Optional ByVal errLog As C.Logging.Log = Nothing) As C.Logging.Log
        Dim context = String.Empty
        If dr IsNot Nothing Then context = "in date range " & dr.ToString(Me._dtDisplayFormat)

        Return Me.TestValueBeyondObjective(rd.ValueBeyondObjective, context, errLog)
    End Function
    Public Overridable Function CheckValueBeyondObjective(ByVal rd As ResponseData, ByVal context As String, Optional ByVal errLog As C.Logging.Log = Nothing) As C.Logging.Log
        Return Me.TestValueBeyondObjective(rd.ValueBeyondObjective, context, errLog)
    End Function
    ''' <summary>
    ''' The base hook only validates and returns the log. Overriding classes decide which
    ''' ValueBeyondObjective values to report, for every path above.
    ''' </summary>
    Public Overridable Function TestValueBeyondObjective(ByVal potential As ValueBeyondObjective, ByVal context As String, Optional ByVal errLog As C.Logging.Log = Nothing) As C.Logging.Log
        Return C.Logging.UtilFuncs.ValidateLog(errLog)
    End Function
#End Region

End Class

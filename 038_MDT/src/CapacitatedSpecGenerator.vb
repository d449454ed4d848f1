Imports System.Reflection
Imports Common.Logging
Imports Common.Util
Imports Common.Undoing

''' <summary>
''' Represents a <see cref="SpecificationGenerator"/> that generates a range of specifications that vary based on an adjustable capacity value.
''' </summary>
''' <remarks>
''' <para>Inheritors of this class will generate a range of specifications whose capacity varies within some range.  The inheritor's <see cref="SpecificationGenerator.Generate">Generate</see>
''' calls the <see cref="MakeSpecs(Of SpecT)">MakeSpecs</see> method, which generates specifications for equally spaced capacities within the interval.</para>
''' <para>This class was introduced to help consolidate several specification generators that generate capacity-based specifications (such as generators and tanks in Zartog).</para>
''' </remarks>
''' <seealso cref="LineSpecGenerator"/>
''' <seealso cref="BatchSpecGenerator"/>
''' <seealso cref="TransmissionLineSpecGenerator"/>
''' <seealso cref="DieselTankSpecGenerator"/>
''' <seealso cref="DieselGeneratorSpecGenerator"/>
''' <seealso cref="NaturalGasGeneratorSpecGenerator"/>
''' <seealso cref="PropaneGeneratorSpecGenerator"/>
''' <seealso cref="HydroGeneratorSpecGenerator"/>
Public MustInherit Class CapacitatedSpecGenerator

  Inherits SpecificationGenerator

#Region "Fields"

  ''' <summary>
  ''' The defaults of 100 to 1000 in steps of 100 give ten specs per batch: 100, 200, ..., 1000.
  ''' </summary>
  Private _lowCap As Double = 100.0
  Private _highCap As Double = 1000.0
  Private _capInc As Double = 100.0

#End Region ' Fields

#Region "Properties"

  ''' <summary>
  ''' Gets the units of capacity (ie. kW, gals).
  ''' </summary>
  ''' <value><see cref="String"/></value>
  Public MustOverride ReadOnly Property CapacityUnits() As String

  ''' <summary>
  ''' Gets or sets the low capacity value to generate specifications for.
  ''' </summary>
  ''' <value><see cref="Double"/></value>
  Public Property LowCapacity() As Double
    Get
      Return _lowCap
    End Get
    Set(ByVal value As Double)
      ' The setters accept any value. Negative or reversed bounds are only reported by
      ' VerifyUsability and are never corrected.
      _lowCap = value
      RaisePropertyChanged("LowCapacity")
    End Set
  End Property

  ''' <summary>
  ''' Gets or sets the high capacity value to generate specifications for.
  ''' </summary>
  ''' <value><see cref="Double"/></value>
  Public Property HighCapacity() As Double
    Get
      Return _highCap
    End Get
    Set(ByVal value As Double)
      _highCap = value
      RaisePropertyChanged("HighCapacity")
    End Set
  End Property

  ''' <summary>
  ''' Gets or sets the amount to increment the capacity by when generating values.
  ''' </summary>
  ''' <value><see cref="Double"/></value>
  ''' <remarks>
  ''' This value must be strictly greater than 0 when generating specifications.  (ie. must be a strictly positive number).
  ''' </remarks>
  Public Property CapacityIncrement() As Double
    Get
      Return _capInc
    End Get
    Set(ByVal value As Double)
      ' Zero or a negative value is stored as given. It only matters when LowCapacity and
      ' HighCapacity differ, because MakeSpecs then returns without generating anything.
      _capInc = value
      RaisePropertyChanged("CapacityIncrement")
    End Set
  End Property

#End Region ' Properties

#Region "Overrides"

  ''' <summary>
  ''' Overridden.  Returns "&lt;Capacity&gt;".
  ''' </summary>
  ''' <value><see cref="String"/></value>
  Public Overrides ReadOnly Property DefaultPatternElement() As String
    Get
      ' This must match the token that DecodeNamePattern replaces and that
      ' LoadNamePatternElements lists.
      Return "<Capacity>"
    End Get
  End Property

  ''' <summary>
  ''' Overridden.  Calls the base functionality and then adds the element "&lt;Capacity&gt;" to the given <paramref name="into"/> list.
  ''' </summary>
  ''' <param name="into">The list into which to put the elements.</param>
  Public Overrides Sub LoadNamePatternElements(ByVal into As List(Of String))
    MyBase.LoadNamePatternElements(into)
    ' The base elements are added first, so "<Capacity>" comes last in the list offered.
    into.AddRange(New String() {"<Capacity>"})
  End Sub

  ''' <summary>
  ''' Overridden.  Calls the base functionality and then replaces occurrences of "&lt;Capacity&gt;" in the given <paramref name="name"/>.
  ''' </summary>
  ''' <param name="name">The name to convert.</param>
  ''' <param name="forSpec">The specification for which the name is being used - this may be Nothing.</param>
  ''' <returns>The decoded name.</returns>
  Public Overrides Function DecodeNamePattern(name As String, forSpec As Specification) As String
    ' The base pattern is decoded first. After that, only the literal "<Capacity>" token is
    ' replaced and all other text is kept.
    name = MyBase.DecodeNamePattern(name, forSpec)
    Dim c As Double = ExtractCapacity(forSpec)
    ' Double.ToString() uses the current culture, so 2.5 may read "2,5" on some systems, while
    ' 250 reads "250".
    Return name.Replace("<Capacity>", c.ToString())
  End Function

  ''' <summary>
  ''' Overridden.  Installs properties into the given <see cref="Specification"/>.
  ''' </summary>
  ''' <param name="into">The spec to install on.</param>
  Public Overrides Sub InstallProperties(ByVal into As Specification)
    MyBase.InstallProperties(into)
  End Sub

  ''' <summary>
  ''' Overridden.  Generates the cost for a specification based on a capacity.
  ''' </summary>
  ''' <param name="forSpec">The specification for which to generate the cost value.</param>
  ''' <returns>The cost.</returns>
  Public Overrides Function MakeCostValue(forSpec As Specification) As Decimal
    Dim cap As Double = ExtractCapacity(forSpec)
    ' Cost is linear in capacity. With capacity 200 and a multiplier of 5, 1000 is added to
    ' BaseCost. CDec throws OverflowException if the product is outside the Decimal range.
    Return BaseCost + CDec(cap * CostMultiplier)
  End Function

  ''' <summary>
  ''' Overridden.  Generates the operational cost for a specification based on a capacity.
  ''' </summary>
  ''' <param name="forSpec">The specification for which to generate the operational cost value.</param>
  ''' <returns>The operational cost.</returns>
  Public Overrides Function MakeOperationalCostValue(forSpec As Specification) As Decimal
    Dim cap As Double = ExtractCapacity(forSpec)
    ' This follows the same linear rule as the cost, using the operational base and multiplier.
    Return BaseOperationalCost + CDec(cap * OperationalCostMultiplier)
  End Function

  ''' <summary>
  ''' Overridden.  Generates the weight for a specification based on a capacity.
  ''' </summary>
  ''' <param name="forSpec">The specification for which to generate the weight value.</param>
  ''' <returns>The weight.</returns>
  Public Overrides Function MakeWeightValue(forSpec As Specification) As Double
    Dim cap As Double = ExtractCapacity(forSpec)
    ' Weight grows linearly. A spec without a Capacity property gets BaseWeight alone, since
    ' ExtractCapacity returns 0.
    Return BaseWeight + cap * WeightMultiplier
  End Function

  ''' <summary>
  ''' Overridden.  Generates the volume for a specification based on a capacity.
  ''' </summary>
  ''' <param name="forSpec">The specification for which to generate the volume value.</param>
  ''' <returns>The volume.</returns>
  Public Overrides Function MakeVolumeValue(forSpec As Specification) As Double
    Dim cap As Double = ExtractCapacity(forSpec)
    Return BaseVolume + cap * VolumeMultiplier
  End Function

#End Region ' Overrides

#Region "Checks"

  ''' <summary>
  ''' Checks whether the minimum capacity is less than 0 and logs an entry if it is.
  ''' </summary>
  ''' <param name="errLog">The log to which to add messages.  If Nothing, a temp log is created.</param>
  ''' <returns>A reference to the log.</returns>
  Public Overridable Function CheckMinCapacity(Optional ByVal errLog As Log = Nothing) As Log
    Global.Common.Logging.UtilFuncs.ValidateLog(errLog)

    ' A negative low bound is only logged; it is not changed.
    If LowCapacity < 0 Then
      errLog.AddEntry(LogCategories.Error, "The minimum capacity is less than 0.  Negative capacity values may result.")
    End If

    Return errLog
  End Function

  ''' <summary>
  ''' Checks whether the maximum capacity is less than 0 and logs an entry if it is.
  ''' </summary>
  ''' <param name="errLog">The log to which to add messages.  If Nothing, a temp log is created.</param>
  ''' <returns>A reference to the log.</returns>
  Public Overridable Function CheckMaxCapacity(Optional ByVal errLog As Log = Nothing) As Log
    Global.Common.Logging.UtilFuncs.ValidateLog(errLog)

    If HighCapacity < 0 Then
      errLog.AddEntry(LogCategories.Error, "The maximum capacity is less than 0.  Negative capacity values may result.")
    End If

    Return errLog
  End Function

  ''' <summary>
  ''' Checks whether the capacity increment is less than or equal to 0 and logs an entry if it is (and if it shouldn't be).
  ''' </summary>
  ''' <param name="errLog">The log to which to add messages.  If Nothing, a temp log is created.</param>
  ''' <returns>A reference to the log.</returns>
  Public Overridable Function CheckCapacityIncrement(Optional ByVal errLog As Log = Nothing) As Log
    Global.Common.Logging.UtilFuncs.ValidateLog(errLog)

    ' Equal bounds are exempt because MakeSpecs then uses a step of 1 and makes exactly one
    ' spec, whatever the increment is.
    If _lowCap <> _highCap AndAlso CapacityIncrement <= 0 Then
      errLog.AddEntry(LogCategories.Error, "The capacity increment is less than or equal to 0.  " &
                      "The increment must be a strictly positive number.")
    End If

    Return errLog
  End Function

  ''' <summary>
  ''' Checks whether the minimum capacity value is greater than the maximum capacity value and logs an entry if it is.
  ''' </summary>
  ''' <param name="errLog">The log to which to add messages.  If Nothing, a temp log is created.</param>
  ''' <returns>A reference to the log.</returns>
  Public Overridable Function CheckCapacityValues(Optional ByVal errLog As Log = Nothing) As Log
    Global.Common.Logging.UtilFuncs.ValidateLog(errLog)

    ' Equal bounds pass this check. When low is above high, the loop in MakeSpecs runs zero
    ' times.
    If LowCapacity > HighCapacity Then
      errLog.AddEntry(LogCategories.Error, "The min capacity is greater than the max capacity.  " &
        "It must be less or equal and should be strictly less than.")
    End If

    Return errLog
  End Function

  ''' <summary>
  ''' Overridden.  Checks min/max capacity, capacity values, etc., for errors.
  ''' </summary>
  ''' <param name="errLog">The log to which to add messages.  If Nothing, a temp log is created.</param>
  ''' <returns>A reference to the log.</returns>
  Public Overrides Function VerifyUsability(Optional ByVal errLog As Log = Nothing) As Log
    ' The base result is kept so the four checks below all add to the log that is returned.
    ' Their own return values are not needed.
    errLog = MyBase.VerifyUsability(errLog)
    ' Every check runs even after an earlier one logs an entry, so all problems are reported
    ' together.
    CheckMinCapacity(errLog)
    CheckMaxCapacity(errLog)
    CheckCapacityIncrement(errLog)
    CheckCapacityValues(errLog)
    Return errLog
  End Function

#End Region ' Checks

#Region "Help Methods"

  ''' <summary>
  ''' Makes specs of the given type, over the range specified, adding them to a new undo pack.
  ''' </summary>
  ''' <typeparam name="SpecT">The type to make and add.</typeparam>
  Protected Sub MakeSpecs(Of SpecT As {Specification, New})()
    ' The bounds are read once, so property changes made during generation do not affect this
    ' batch.
    Dim min As Double = LowCapacity, max As Double = HighCapacity
    ' Ensure changing the capacity min or max call can still verify the number of specification to generate properly.
    Dim inc As Double = If(min = max, 1, CapacityIncrement)
    ' This is only reached with unequal bounds and a non-positive increment. In that case
    ' nothing is generated and no undo pack is created.
    If inc <= 0 Then Return

    ' Every spec of the batch goes into one sequential pack, so a single undo removes the whole
    ' batch.
    Dim pack As New UndoPack("Generate " & EachWordUpper(Pluralize(GetTypeName(Of SpecT)("Name"), False, True)) & _
                             " (" & NamePattern & ").",
                             ICompoundUndoable.BehaviorType.SEQUENTIAL)

    ' The step count is evaluated once, and when min is above max the body never runs. Each
    ' capacity is computed from min, but rounding error remains: 0.1 + 2 * 0.1 gives
    ' 0.30000000000000004.
    Dim count As Long = CLng(Math.Floor(Math.Round((max - min) / inc, 8)))
    For i As Long = 0 To count
      Dim cap As Double = min + i * inc
      Dim spec As New SpecT
      ' Rounding to 8 decimals removes that drift, so the example above stores 0.3. The capacity
      ' is set before InstallProperties, so anything derived from it during installation sees
      ' this step's value.
      SetCapacity(spec, Math.Round(cap, 8))
      InstallProperties(spec)
      spec.InstallSelf(pack)
    Next i
  End Sub

  Private Sub SetCapacity(ByVal spec As Specification, ByVal cap As Double)
    ' Type.EmptyTypes limits the lookup to a non-indexed property.
    Dim capProp As PropertyInfo = spec.GetType().GetProperty("Capacity", Type.EmptyTypes)
    ' Spec types without a Capacity property are still generated; they just keep their default
    ' capacity.
    If capProp IsNot Nothing Then
      ' The value is passed as a boxed Double, so the property must be of type Double.
      capProp.SetValue(spec, cap)
    End If
  End Sub

  Private Function ExtractCapacity(ByVal fromSpec As Specification) As Double
    If fromSpec Is Nothing Then Return 0
    Dim capProp As PropertyInfo = fromSpec.GetType().GetProperty("Capacity", Type.EmptyTypes)
    ' Returning 0 drops the capacity-based terms, leaving only the base cost, weight and volume.
    If capProp Is Nothing Then
      Return 0
    End If
    ' CDbl accepts any numeric property type here.
    Return CDbl(capProp.GetValue(fromSpec))
  End Function

#End Region ' Help Methods

End Class ' CapacitatedSpecGenerator

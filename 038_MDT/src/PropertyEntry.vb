' Builds a tree of named display values, where each PropertyEntry holds a value, a category,
' tooltips and a PropertyStyle that pairs a numeric format string with units text and an optional
' colour. The shared constructor fills a catalogue of ready-made styles once, taking unit text
' from the unit library's ToUnitString, so callers can attach a common style instead of building
' one. Children are attached through AddSubProperty, and ArrangeByCategory flattens the tree into
' (entry, depth) pairs. In that list, named children that carry a category are grouped under
' heading entries created for the purpose. A shared empty list stands in for "no children" until
' the first child is added.
Imports MDT.UtilFuncs
Imports Common.Units.Managed
Imports Common
Imports Common.Collections
Imports Common.Util
Imports System.Drawing
Imports Driver.Units
Imports Common.Units.DriverUnits

Public Class PropertyEntry

    ''' <summary>
    ''' Shared sentinel that every new entry starts with as its child list; both AddSubProperty
    ''' overloads test for this exact instance and swap in a private list before adding, so adding a
    ''' child to one entry does not add it to every childless entry.
    ''' </summary>
    Private Shared ReadOnly EMPTY_PROPS As List(Of PropertyEntry) = New List(Of PropertyEntry)

#Region "Styles"
    ''' <summary>
    ''' These shared ReadOnly fields start as Nothing and are assigned in the Shared Sub New below,
    ''' which runs before any shared member of the class is first used.
    ''' </summary>
    Public Shared ReadOnly PCT2_STYLE As PropertyStyle = Nothing
    Public Shared ReadOnly PCT_2_OF_OUTAGE_TIME_STYLE As PropertyStyle = Nothing
    Public Shared ReadOnly PCT2_VAR_STYLE As PropertyStyle = Nothing
    Public Shared ReadOnly PCT6_STYLE As PropertyStyle = Nothing
    Public Shared ReadOnly GALLON_STYLE As PropertyStyle = Nothing
    Public Shared ReadOnly TIME_WEIGHTED_GAL_STYLE As PropertyStyle = Nothing
    Public Shared ReadOnly GAL_PER_OUTAGE_STYLE As PropertyStyle = Nothing
    Public Shared ReadOnly ENERGY_PER_GAL_STYLE As PropertyStyle = Nothing
    Public Shared ReadOnly ENERGY_PER_NG_STYLE As PropertyStyle = Nothing
    Public Shared ReadOnly NAT_GAS_STYLE As PropertyStyle = Nothing
    Public Shared ReadOnly NAT_GAS_PER_OUTAGE_STYLE As PropertyStyle = Nothing
    Public Shared ReadOnly HOURS_STYLE As PropertyStyle = Nothing
    Public Shared ReadOnly HOURS_PER_OUTAGE_STYLE As PropertyStyle = Nothing
    Public Shared ReadOnly HOURS_VAR_PER_OUTAGE_STYLE As PropertyStyle = Nothing
    Public Shared ReadOnly MINUTES_STYLE As PropertyStyle = Nothing
    Public Shared ReadOnly SECONDS_STYLE As PropertyStyle = Nothing
    Public Shared ReadOnly HOURS_VAR_STYLE As PropertyStyle = Nothing
    Public Shared ReadOnly ENERGY_STYLE As PropertyStyle = Nothing
    Public Shared ReadOnly ENERGY_PER_OUTAGE_STYLE As PropertyStyle = Nothing
    Public Shared ReadOnly ENERGY_VAR_STYLE As PropertyStyle = Nothing
    Public Shared ReadOnly ENERGY_VAR_PER_OUTAGE_STYLE As PropertyStyle = Nothing
    Public Shared ReadOnly POWER_STYLE As PropertyStyle = Nothing
    Public Shared ReadOnly CURRENT_STYLE As PropertyStyle = Nothing
    Public Shared ReadOnly POWER_WATTS_STYLE As PropertyStyle = Nothing
    Public Shared ReadOnly REACT_POWER_STYLE As PropertyStyle = Nothing
    Public Shared ReadOnly IMPEDANCE_STYLE As PropertyStyle = Nothing
    Public Shared ReadOnly IMPEDANCE_PER_LEN_STYLE As PropertyStyle = Nothing
    Public Shared ReadOnly VOLTAGE_STYLE As PropertyStyle = Nothing
    Public Shared ReadOnly COST_STYLE As PropertyStyle = Nothing
    Public Shared ReadOnly OP_COST_STYLE As PropertyStyle = Nothing
    Public Shared ReadOnly WEIGHT_STYLE As PropertyStyle = Nothing
    Public Shared ReadOnly VOLUME_STYLE As PropertyStyle = Nothing
    Public Shared ReadOnly LENGTH_STYLE As PropertyStyle = Nothing
    Public Shared ReadOnly TIME_WGHTED_LENTH_STYLE As PropertyStyle = Nothing
    Public Shared ReadOnly PER_OUTAGE_STYLE As PropertyStyle = Nothing
    Public Shared ReadOnly STARTS_STYLE As PropertyStyle = Nothing
    Public Shared ReadOnly START_ATTEMPT_PER_DBT_STYLE As PropertyStyle = Nothing

    ''' <summary>
    ''' Each style pairs a display name, a .NET custom numeric format and units text: "#,##0.##"
    ''' shows 12345.678 as "12,345.68", and "$#,##0.##" shows 1234.5 as "$1,234.5". Compound units
    ''' come from dividing or multiplying unit objects before calling ToUnitString.
    ''' </summary>
    Shared Sub New()
        ENERGY_STYLE = New PropertyStyle("Energy", "#,##0.##", Driver.Units.KilowattHour.ToUnitString())
        ENERGY_PER_OUTAGE_STYLE = New PropertyStyle("EnergyPerOutage", "#,##0.##", (Driver.Units.KilowattHour / Driver.Units.Outage).ToUnitString())
        COST_STYLE = New PropertyStyle("Cost", "$#,##0.##", "$")
        OP_COST_STYLE = New PropertyStyle("OperationalCostHour", "$#,##0.##", (Driver.Units.Dollar / Driver.Units.Hour).ToUnitString())
        WEIGHT_STYLE = New PropertyStyle("Weight", "#,##0.##", Driver.Units.PoundForce.ToUnitString())
        VOLUME_STYLE = New PropertyStyle("Volume", "#,##0.##", Driver.Units.CubicFoot.ToUnitString())
        LENGTH_STYLE = New PropertyStyle("Length", "#,##0.##", UnitManager.Foot().ToUnitString())
        PER_OUTAGE_STYLE = New PropertyStyle("PerOutage", "#,##0.##", "per " & Driver.Units.Outage.ToUnitString())
        TIME_WGHTED_LENTH_STYLE = New PropertyStyle("TimeWeightedLength", "#,##0.##", (UnitManager.Foot() * Driver.Units.Hour).ToUnitString())
        ' The "%" in "0.##%" multiplies the value by 100, so a fraction 0.1234 is shown as
        ' "12.34%"; values must be stored as fractions, not percents.
        PCT2_STYLE = New PropertyStyle("Percentage2", "0.##%", "%")
        ' The label text comes from UtilFuncs.DBTOrDeployment when the type is first initialised,
        ' so it stays fixed for the life of the process even if that function would later return
        ' something else.
        PCT_2_OF_OUTAGE_TIME_STYLE = New PropertyStyle("PercentageOfOut", "0.##%", "% of Total " & UtilFuncs.DBTOrDeployment(False) & " Time")
        ' Unlike the percentage styles, "0.00" has no "%", so a variance value is shown as stored,
        ' without the factor of 100.
        PCT2_VAR_STYLE = New PropertyStyle("Percentage2Variance", "0.00", Driver.Units.Percent.Pow(2).ToUnitString())
        PCT6_STYLE = New PropertyStyle("Percentage6", "0.######%", "%")
        GAL_PER_OUTAGE_STYLE = New PropertyStyle("GallonsPO", "#,##0.##", (Driver.Units.Gallon / Driver.Units.Outage).ToUnitString())
        GALLON_STYLE = New PropertyStyle("Gallons", "#,##0.##", Driver.Units.Gallon.ToUnitString())
        TIME_WEIGHTED_GAL_STYLE = New PropertyStyle("TimeWeightedGal", "#,##0.##", (Driver.Units.Gallon * Driver.Units.Hour).ToUnitString())
        ENERGY_PER_GAL_STYLE = New PropertyStyle("EngGenPerGallon", "#,##0.##", (Driver.Units.KilowattHour / Driver.Units.Gallon).ToUnitString())
        ENERGY_PER_NG_STYLE = New PropertyStyle("EngGenPerNG", "#,##0.##", (Driver.Units.KilowattHour / Driver.Units.MMBTU).ToUnitString())
        NAT_GAS_STYLE = New PropertyStyle("NatGas", "#,##0.##", "MMBTU")
        NAT_GAS_PER_OUTAGE_STYLE = New PropertyStyle("NatGasUse", "#,##0.##", (Driver.Units.MMBTU / Driver.Units.Outage).ToUnitString())
        HOURS_STYLE = New PropertyStyle("Hours", "#,##0.##", "hrs")
        HOURS_PER_OUTAGE_STYLE = New PropertyStyle("HoursPerOutage", "#,##0.##", (Driver.Units.Hour / Driver.Units.Outage).ToUnitString())
        HOURS_VAR_PER_OUTAGE_STYLE = New PropertyStyle("HoursVariancePerOutage", "#,##0.##", (Driver.Units.Hour.Pow(2) / Driver.Units.Outage).ToUnitString())
        MINUTES_STYLE = New PropertyStyle("Minutes", "#,##0.##", Driver.Units.Minute.ToUnitString())
        SECONDS_STYLE = New PropertyStyle("Seconds", "#,##0.##", Driver.Units.Second.ToUnitString())
        HOURS_VAR_STYLE = New PropertyStyle("HoursVariance", "#,##0.##", (Driver.Units.Hour * Driver.Units.Hour).ToUnitString())
        ENERGY_VAR_STYLE = New PropertyStyle("EnergyVariance", "#,##0.##", Driver.Units.KilowattHour.Pow(2).ToUnitString())
        ENERGY_VAR_PER_OUTAGE_STYLE = New PropertyStyle("EnergyVariancePerOutage", "#,##0.##", (Driver.Units.KilowattHour.Pow(2) / Driver.Units.Outage).ToUnitString())
        POWER_STYLE = New PropertyStyle("Power", "#,##0.##", UnitManager.Kilowatt().ToUnitString())
        POWER_WATTS_STYLE = New PropertyStyle("PowerInWatts", "#,##0.##", UnitManager.Watt().ToUnitString())
        CURRENT_STYLE = New PropertyStyle("Current", "#,##0.##", UnitManager.Ampere().ToUnitString())
        REACT_POWER_STYLE = New PropertyStyle("ReactivePower", "#,##0.##", "kVA")
        ' "G" is the general format: no thousands separators, and very small or large impedances
        ' can appear in exponent form instead of being rounded to two decimals.
        IMPEDANCE_STYLE = New PropertyStyle("Impedance", "G", Driver.Units.Ohm.ToUnitString())
        IMPEDANCE_PER_LEN_STYLE = New PropertyStyle("ImpedancePerLength", "G", "Ohms/unit length")
        VOLTAGE_STYLE = New PropertyStyle("Voltage", "#,##0.##", UnitManager.Volt().ToUnitString())
        ' As with the outage-time label above, the "Starts/..." text is taken once from
        ' UtilFuncs.OutageOrDeployment at type initialisation.
        START_ATTEMPT_PER_DBT_STYLE = New PropertyStyle("PerDBTStrtAttempts", "#,##0.##", "Starts/" & UtilFuncs.OutageOrDeployment(False))
        STARTS_STYLE = New PropertyStyle("Strts", "#,##0.##", "Starts")
    End Sub

#End Region

#Region "Class Data"

    Private _Name As String = String.Empty
    Private _Description As String = String.Empty
    Private _Category As String = String.Empty
    Private _Value As Object = Nothing
    ''' <summary>
    ''' Left as Nothing unless a style is passed in or set; Units then reports an empty string.
    ''' </summary>
    Private _ValueCellStyle As PropertyStyle
    Private _ValueTooltip As String = String.Empty
    Private _NameTooltip As String = String.Empty


    ''' <summary>
    ''' Starts as the shared sentinel, not as Nothing, so SubProperties and ToDetailString can
    ''' enumerate it without a null check.
    ''' </summary>
    Private _subProps As List(Of PropertyEntry) = EMPTY_PROPS

#End Region

#Region "Class Property"

    Public Property Name() As String
        Get
            Return _Name
        End Get
        Set(ByVal value As String)
            _Name = value
        End Set
    End Property

    Public Property Description() As String
        Get
            Return _Description
        End Get
        Set(ByVal value As String)
            _Description = value
        End Set
    End Property

    Public Property Category() As String
        Get
            Return _Category
        End Get
        Set(ByVal value As String)
            _Category = value
        End Set
    End Property

    Public Property Value() As Object
        Get
            Return _Value
        End Get
        Set(ByVal value As Object)
            _Value = value
        End Set
    End Property

    Public Property ValueCellStyle() As PropertyStyle
        Get
            Return _ValueCellStyle
        End Get
        Set(ByVal value As PropertyStyle)
            _ValueCellStyle = value
        End Set
    End Property

    Public Property ValueTooltip() As String
        Get
            Return _ValueTooltip
        End Get
        Set(ByVal value As String)
            _ValueTooltip = value
        End Set
    End Property

    Public Property NameTooltip() As String
        Get
            Return _NameTooltip
        End Get
        Set(ByVal value As String)
            _NameTooltip = value
        End Set
    End Property

    ''' <summary>
    ''' Reads the units from the attached style, giving an empty string when no style is set, so
    ''' callers need not check for Nothing.
    ''' </summary>
    Public ReadOnly Property Units() As String
        Get
            If ValueCellStyle IsNot Nothing Then
                Return ValueCellStyle.Units
            Else
                Return String.Empty
            End If
        End Get
    End Property

    ''' <summary>
    ''' Exposes the internal list through a read-only interface; for an entry with no children this
    ''' is the shared sentinel.
    ''' </summary>
    Public ReadOnly Property SubProperties() As IReadOnlyList(Of PropertyEntry)
        Get
            Return _subProps
        End Get
    End Property

    Public ReadOnly Property HasSubproperties() As Boolean
        Get
            ' False for the untouched sentinel, so it turns true only after AddSubProperty has
            ' been called.
            Return Not Common.Collections.UtilFuncs.IsNullOrEmpty(_subProps)
        End Get
    End Property

#End Region

    ''' <summary>
    ''' Creates the child, appends it in call order and returns it so the caller can keep adding
    ''' grandchildren to it. The first add replaces the sentinel with a list of initial capacity 5.
    ''' </summary>
    Public Function AddSubProperty(ByVal name As String, Optional ByVal value As Object = Nothing, Optional ByVal category As String = "", Optional ByVal desc As String = "", Optional ByVal propStyle As PropertyStyle = Nothing,
                                   Optional ByVal valueTip As String = Nothing, Optional ByVal nameTip As String = Nothing) As PropertyEntry
        If _subProps Is Nothing OrElse _subProps Is EMPTY_PROPS Then
            _subProps = New List(Of PropertyEntry)(5)
        End If

        Dim ret As PropertyEntry = New PropertyEntry(name, value, category, desc, propStyle, valueTip, nameTip)

        _subProps.Add(ret)
        Return ret
    End Function

    ''' <summary>
    ''' Appends the given instance itself, not a copy, so later changes to it show wherever it is
    ''' attached.
    ''' </summary>
    Public Sub AddSubProperty(ByVal prop As PropertyEntry)
        If _subProps Is Nothing OrElse _subProps Is EMPTY_PROPS Then
            _subProps = New List(Of PropertyEntry)(5)
        End If

        _subProps.Add(prop)
    End Sub

    ''' <summary>
    ''' These overloads leave name and format empty when not given; a bare MakeStyle(units) yields a
    ''' style that only supplies units text.
    ''' </summary>
    Public Shared Function MakeStyle(ByVal units As Unit) As PropertyStyle
        Return New PropertyStyle("", "", units.ToUnitString())
    End Function

    Public Shared Function MakeStyle(ByVal units As String) As PropertyStyle
        Return New PropertyStyle("", "", units)
    End Function

    Public Shared Function MakeStyle(ByVal name As String, ByVal format As String, ByVal units As String) As PropertyStyle
        Return New PropertyStyle(name, format, units)
    End Function

    Public Shared Function MakeStyle(ByVal name As String, ByVal format As String, ByVal units As Unit) As PropertyStyle
        Return New PropertyStyle(name, format, units.ToUnitString())
    End Function

    Public Shared Function MakeStyle(ByVal name As String, ByVal format As String, ByVal c As Color, ByVal units As String) As PropertyStyle
        Return New PropertyStyle(name, format, c, units)
    End Function

    ''' <summary>
    ''' Returns only the name; ToDetailString relies on this, so child lines show names without
    ''' values.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return Name
    End Function

    ''' <summary>
    ''' Produces "Name, value" followed by one line per direct child name. An entry "Fuel" with
    ''' value 12 and children "Tank A" and "Tank B" gives "Fuel, 12", "Tank A", "Tank B" on three
    ''' lines, and a Nothing value gives "Fuel, ". Grandchildren are not listed.
    ''' </summary>
    Public Overridable Function ToDetailString() As String
        Dim val As String = If(Value Is Nothing, "", Value.ToString())

        Dim ret As String = String.Format("{0}, {1}", Name, val)
        For Each p As PropertyEntry In _subProps
            ret &= Environment.NewLine & p.ToString()
        Next

        Return ret
    End Function

    ''' <summary>
    ''' Flattens the children into (entry, depth) pairs for display. Children that lack a name or a
    ''' category come first, in their original order and at depth 0, with their own descendants
    ''' right after them. Then, for each category, a new heading entry appears at depth 0, followed
    ''' by its members at depth 1 and their descendants below them.
    ''' </summary>
    Public Function ArrangeByCategory() As IList(Of Pair(Of PropertyEntry, Integer))
        ' The capacity of twice the child count is only a sizing hint; the list grows as needed.
        Dim ret As New List(Of Pair(Of PropertyEntry, Integer))(Me.SubProperties.Count * 2)
        Dim propsByCat As New Dictionary(Of String, List(Of PropertyEntry))(Me.SubProperties.Count)

        For Each prop As PropertyEntry In Me.SubProperties
            ' Grouping needs both a name and a category; a categorised child with an empty name
            ' falls to the branch below and is treated as uncategorised.
            If Not String.IsNullOrEmpty(prop.Name) AndAlso Not String.IsNullOrEmpty(prop.Category) Then
                Dim props As List(Of PropertyEntry) = Nothing
                If Not propsByCat.TryGetValue(prop.Category, props) Then
                    props = New List(Of PropertyEntry)(10)
                    propsByCat.Add(prop.Category, props)
                End If

                props.Add(prop)
            Else
                'Add the immediate properties of this one
                Dim baseOffset As Integer = 1
                If Not String.IsNullOrEmpty(prop.Name) Then
                    ret.Add(Common.Util.UtilFuncs.MakePair(prop, 0))
                Else
                    ' An unnamed child gets no row of its own; its descendants move up to take its
                    ' place at depth 0.
                    baseOffset = 0
                End If

                'add the subproperties of this one
                If prop.HasSubproperties Then
                    ' The recursion applies the same grouping inside this child. An uncategorised
                    ' grandchild "Output" under "Gen" comes back as (Output, 0) and is stored as
                    ' (Output, 1).
                    Dim subProps As IList(Of Pair(Of PropertyEntry, Integer)) = prop.ArrangeByCategory()

                    For Each subProp As Pair(Of PropertyEntry, Integer) In subProps
                        ret.Add(Common.Util.UtilFuncs.MakePair(subProp.First, subProp.Second + baseOffset))
                    Next
                End If
            End If
        Next

        'Add the categorized properties, first adding a property for the category
        For Each kvp As KeyValuePair(Of String, List(Of PropertyEntry)) In propsByCat
            ' The heading is a new entry built on each call and is not added to the tree; its name
            ' and category are both the category text, its value is Nothing and it has no style.
            Dim catProp As PropertyEntry = New PropertyEntry(kvp.Key, Nothing, kvp.Key)
            ret.Add(Common.Util.UtilFuncs.MakePair(catProp, 0))
            For Each prop As PropertyEntry In kvp.Value
                ' Heading rows are at depth 0 and members at 1, so a member's descendants start at
                ' 2. A member "Diesel" in category "Fuel" with an uncategorised child "Tank"
                ' yields (Fuel, 0), (Diesel, 1), (Tank, 2).
                Dim baseOffset As Integer = 2
                If Not String.IsNullOrEmpty(prop.Name) Then
                    ret.Add(Common.Util.UtilFuncs.MakePair(prop, 1))
                Else
                    baseOffset = 1
                End If

                'add the subproperties of this one
                If prop.HasSubproperties Then
                    Dim subProps As IList(Of Pair(Of PropertyEntry, Integer)) = prop.ArrangeByCategory()

                    For Each subprop As Pair(Of PropertyEntry, Integer) In subProps
                        ret.Add(Common.Util.UtilFuncs.MakePair(subprop.First, subprop.Second + baseOffset))
                    Next
                End If
            Next
        Next

        Return ret
    End Function

    ''' <summary>
    ''' The value must be passed; category and description default to "", while omitted tooltips
    ''' become Nothing rather than the empty strings the fields start with.
    ''' </summary>
    Public Sub New(ByVal name As String, ByVal value As Object, Optional ByVal category As String = "", Optional ByVal desc As String = "", Optional ByVal propStyle As PropertyStyle = Nothing,
                   Optional ByVal valueTip As String = Nothing, Optional ByVal nameTip As String = Nothing)

        Me.Name = name
        Me.Value = value
        Me.Category = category
        Me.Description = desc
        Me.ValueTooltip = valueTip
        Me.NameTooltip = nameTip
        Me.ValueCellStyle = propStyle
    End Sub

End Class


''' <summary>
''' A class representing all the display properties of a type of cell for property entries.
''' </summary>
Public Class PropertyStyle
    Private _Format As String
    Private _StyleName As String
    ''' <summary>
    ''' Defaults to Color.Empty when a constructor without a colour is used, which leaves IsEmpty
    ''' true to mark "no colour chosen".
    ''' </summary>
    Private _Color As Color
    Private _Units As String

    Public Property Format() As String
        Get
            Return _Format
        End Get
        Set(ByVal value As String)
            _Format = value
        End Set
    End Property

    Public Property StyleName() As String
        Get
            Return _StyleName
        End Get
        Set(ByVal value As String)
            _StyleName = value
        End Set
    End Property

    Public Property Color() As Color
        Get
            Return _Color
        End Get
        Set(ByVal value As Color)
            _Color = value
        End Set
    End Property

    Public Property Units() As String
        Get
            Return _Units
        End Get
        Set(value As String)
            _Units = value
        End Set
    End Property


#Disable Warning IDE1006 ' Naming Styles
    ''' <summary>A style with a name and a format only: no colour and no units.</summary>
    Public Sub New(ByVal name As String, ByVal format As String)
        Me.New(name, format, System.Drawing.Color.Empty, "")
    End Sub

    ''' <summary>
    ''' Chains to the full constructor with Color.Empty.
    ''' </summary>
    Public Sub New(ByVal name As String, ByVal format As String, ByVal units As String)
        Me.New(name, format, System.Drawing.Color.Empty, units)
    End Sub

    ''' <summary>
    ''' Every other constructor chains here, so this is the one place where all four display fields
    ''' are set.
    ''' </summary>
    Public Sub New(ByVal name As String, ByVal format As String, ByVal c As Color, ByVal units As String)
        StyleName = name
        Me.Format = format
        Me.Color = c
        Me.Units = units
    End Sub

    ''' <summary>
    ''' Copies name, format and units from an existing style but takes a new colour; passing Nothing
    ''' for copy throws a NullReferenceException when its members are read.
    ''' </summary>
    Public Sub New(ByVal copy As PropertyStyle, ByVal c As Color)
        Me.New(copy.StyleName, copy.Format, c, copy.Units)
    End Sub

    ''' <summary>
    ''' Copies name, format and colour but replaces the units text, so a shared style such as
    ''' HOURS_STYLE can be reused with a different label.
    ''' </summary>
    Public Sub New(ByVal copy As PropertyStyle, ByVal units As String)
        Me.New(copy.StyleName, copy.Format, copy.Color, units)
    End Sub

#Enable Warning IDE1006 ' Naming Styles
End Class

' Holds the Driver entity's unit catalog and the code that loads its files. The nested Units class
' builds its shared dimensions, units, a US and an SI unit system, and a table of conversion
' factors. VB runs the field initializers before the Shared Sub New body, so the systems and
' conversions are set up before any Units member is used. BinaryDispatcher and JSONDispatcher each
' choose a serializer by file version, create a MyBinSer or MyJSONSer on the same file name, pass
' its progress into their own and return what it read. CustomSerializationBinder maps older type
' names onto current types, and both serializers refuse to save into a .bak file.
Option Explicit On
Option Infer Off
Option Strict On

Imports Common
Imports Common.Util
Imports Common.Util.ArrayMethods
Imports Common.Units.Managed

Imports System.IO
Imports System.Numerics
Imports System.Runtime.InteropServices

Partial Public NotInheritable Class Driver
Inherits Common.Entities.Entity

''' <summary>This class stores a given unit along with its abbreviation and name for output.</summary>
Public NotInheritable Class Units

	''' <summary>
	''' Shared conversion table, filled only by the AddConversion calls at the end of the shared
	''' constructor.
	''' </summary>
	Public Shared Converter As New Common.Units.Managed.ConversionManager

	''' <summary>
	''' Custom dimensions created here have no base dimension, unlike PipeDiameter and the others
	''' further down, which are defined as lengths or as ratios of other dimensions.
	''' </summary>
	Public Shared Resistance As New Common.Units.Managed.Dimension("Resistance")
	Public Shared Currency As New Common.Units.Managed.Dimension("Currency")
	Public Shared DieselQuantity As New Common.Units.Managed.Dimension("Diesel Quantity")
	Public Shared NatGasQuantity As New Common.Units.Managed.Dimension("Natural Gas Quantity")

	Public Shared Second As Common.Units.Managed.Unit = Common.Units.Managed.UnitManager.Second()
	Public Shared Minute As New Common.Units.Managed.Unit("minute", "min", Common.Units.Managed.DimensionManager.Time)
	Public Shared Hour As New Common.Units.Managed.Unit("hour", "hr", Common.Units.Managed.DimensionManager.Time)
	Public Shared Day As New Common.Units.Managed.Unit("day", "d", Common.Units.Managed.DimensionManager.Time)

	Public Shared Ohm As New Common.Units.Managed.Unit("Ohm", "ω", Resistance)
	Public Shared Percent As New Common.Units.Managed.Unit("Percent", "%", "%", Common.Units.Managed.Dimension.Dimensionless)
	Public Shared Dollar As New Common.Units.Managed.Unit("Dollar", "$", "$", Currency)
	''' <summary>
	''' Dimensionless unit whose name comes from MDT.UtilFuncs.OutageOrDeployment and whose
	''' abbreviation is empty.
	''' </summary>
	Public Shared Outage As New Common.Units.Managed.Unit(MDT.UtilFuncs.OutageOrDeployment, "", Common.Units.Managed.Dimension.Dimensionless)

	Public Shared Millimeter As New Common.Units.Managed.Unit("millimeter", "mm", Common.Units.Managed.DimensionManager.Length)


	Public Shared PoundForce As New Common.Units.Managed.Unit("pound-force", "lb", Common.Units.Managed.DimensionManager.Force)

	''' <summary>
	''' Shared fields are set in the order they are declared, so SquareFoot must stay above
	''' CubicFoot, which multiplies it again by Foot; moved below, CubicFoot would be built from
	''' Nothing.
	''' </summary>
	Public Shared SquareFoot As Common.Units.Managed.Unit = (Common.Units.Managed.UnitManager.Foot() * Common.Units.Managed.UnitManager.Foot()).Flatten().Reduce()
	Public Shared CubicFoot As Common.Units.Managed.Unit = (SquareFoot * Common.Units.Managed.UnitManager.Foot()).Flatten().Reduce()

	Public Shared SquareMeter As Common.Units.Managed.Unit = (Common.Units.Managed.UnitManager.Meter() * Common.Units.Managed.UnitManager.Meter()).Flatten().Reduce()
	''' <summary>
	''' Built with Pow(3) instead of a chain of products; CubicMeterPerSecond and the other flow
	''' units below divide this same instance.
	''' </summary>
	Public Shared CubicMeter As Common.Units.Managed.Unit = Common.Units.Managed.UnitManager.Meter().Pow(3)

	Public Shared Kilojoule As New Common.Units.Managed.Unit("kilojoule", "KJ", Common.Units.Managed.DimensionManager.Energy)
	Public Shared Kilometer As New Common.Units.Managed.Unit("kilometer", "KM", Common.Units.Managed.DimensionManager.Length)
	Public Shared KiloVoltAmp As New Common.Units.Managed.Unit("kilovoltamp", "KVA", Common.Units.Managed.UnitManager.Volt() * Common.Units.Managed.UnitManager.Ampere())
	Public Shared Horsepower As New Common.Units.Managed.Unit("horsepower", "hp", "horsepower", Common.Units.Managed.DimensionManager.Power)
	Public Shared MegaWatt As New Common.Units.Managed.Unit("megawatt", "MW", "megawatts", Common.Units.Managed.DimensionManager.Power)
	Public Shared GigaWatt As New Common.Units.Managed.Unit("gigawatt", "GW", "gigawatts", Common.Units.Managed.DimensionManager.Power)
	Public Shared TeraWatt As New Common.Units.Managed.Unit("terawatt", "TW", "terawatts", Common.Units.Managed.DimensionManager.Power)

	''' <summary>
	''' Each energy unit here is a power unit times Hour, so Hour and the megawatt to terawatt
	''' fields must be declared above this block.
	''' </summary>
	Public Shared WattHour As New Common.Units.Managed.Unit("watt-hour", "Wh", Common.Units.Managed.UnitManager.Watt() * Hour)
	Public Shared KilowattHour As New Common.Units.Managed.Unit("kilowatt-hour", "kWh", Common.Units.Managed.UnitManager.Kilowatt() * Hour)
	Public Shared MegawattHour As New Common.Units.Managed.Unit("megawatt-hour", "MWh", MegaWatt * Hour)
	Public Shared GigawattHour As New Common.Units.Managed.Unit("gigawatt-hour", "GWh", GigaWatt * Hour)
	Public Shared TerawattHour As New Common.Units.Managed.Unit("terawatt-hour", "TWh", TeraWatt * Hour)

	Public Shared BTU As New Common.Units.Managed.Unit("british thermal unit", "BTU", Common.Units.Managed.DimensionManager.Energy)
	Public Shared MMBTU As New Common.Units.Managed.Unit("metric million british thermal unit", "MMBTU", Common.Units.Managed.DimensionManager.Energy)

	Public Shared G As New Common.Units.Managed.Unit("g", "g", Common.Units.Managed.DimensionManager.Acceleration)
	Public Shared Newton As Common.Units.Managed.Unit = Common.Units.Managed.UnitManager.Newton().Flatten().Reduce()
	Public Shared Pascal As Common.Units.Managed.Unit = Common.Units.Managed.UnitManager.Pascal()
	Public Shared PSI As New Common.Units.Managed.Unit("pound per square inch", "psi", "pounds per square inch", Common.Units.Managed.DimensionManager.Pressure)

	Public Shared PipeDiameter As New Common.Units.Managed.Dimension("Pipe Diameter", Common.Units.Managed.DimensionManager.Length)
	Public Shared TankDiameter As New Common.Units.Managed.Dimension("Tank Diameter", Common.Units.Managed.DimensionManager.Length)
	Public Shared Elevation As New Common.Units.Managed.Dimension("Elevation", Common.Units.Managed.DimensionManager.Length)
	Public Shared Concentration As New Common.Units.Managed.Dimension("Concentration", Common.Units.Managed.DimensionManager.Mass / Common.Units.Managed.DimensionManager.Volume)
	Public Shared Demand As New Common.Units.Managed.Dimension("Demand", Common.Units.Managed.DimensionManager.Volume / Common.Units.Managed.DimensionManager.Time)
	''' <summary>
	''' Flow and Demand are the same Dimension object, so the custom units that the shared
	''' constructor registers for Demand also apply to Flow.
	''' </summary>
	Public Shared Flow As Common.Units.Managed.Dimension = Demand
	''' <summary>
	''' Defined as demand divided by the square root of pressure; each unit system gives it a unit
	''' built the same way.
	''' </summary>
	Public Shared EmitterCoefficient As New Common.Units.Managed.Dimension("Emitter Coefficient", Demand / Common.Units.Managed.DimensionManager.Pressure.Sqrt())

	Public Shared CubicFootPerSec As Common.Units.Managed.Unit = CubicFoot / Common.Units.Managed.UnitManager.Second()
	Public Shared Gallon As New Common.Units.Managed.Unit("gallon", "gal", Common.Units.Managed.DimensionManager.Volume)
	Public Shared GallonPerMinute As Common.Units.Managed.Unit = Gallon / Minute
	Public Shared GallonPerHour As Common.Units.Managed.Unit = Gallon / Hour
	Public Shared GallonPerDay As Common.Units.Managed.Unit = Gallon / Day
	''' <summary>
	''' Built from the Volume/Time dimension, not from Gallon and Day, and no AddConversion call in
	''' the shared constructor names it.
	''' </summary>
	Public Shared MegaGallonPerDay As New Common.Units.Managed.Unit("million gal/day", "MGPD", Common.Units.Managed.DimensionManager.Volume / Common.Units.Managed.DimensionManager.Time)

	Public Shared Liter As New Common.Units.Managed.Unit("liter", "L", Common.Units.Managed.DimensionManager.Volume)
	Public Shared LiterPerSec As Common.Units.Managed.Unit = Liter / Second
	Public Shared LiterPerMin As Common.Units.Managed.Unit = Liter / Minute

	Public Shared CubicMeterPerSecond As Common.Units.Managed.Unit = CubicMeter / Second
	Public Shared CubicMeterPerHour As Common.Units.Managed.Unit = CubicMeter / Hour
	Public Shared CubicMeterPerDay As Common.Units.Managed.Unit = CubicMeter / Day

	Public Shared KilogramPerCubicMeter As Common.Units.Managed.Unit = Common.Units.Managed.UnitManager.Kilogram() / CubicMeter

	''' <summary>
	''' Both systems are left unset here and are built in the shared constructor, after every field
	''' initializer above has run.
	''' </summary>
	Public Shared US As Common.Units.Managed.System
	Public Shared WNTR As Common.Units.Managed.System

	Shared Sub New()

		' The two constructors pass their units in matching positions, so the SI system gives
		' Meter where the US one gives PSI, Watt where it gives Horsepower and Joule where it
		' gives BTU.
		US = New Common.Units.Managed.System("US Customary", "US", UnitManager.Foot(), UnitManager.PoundMass(), Hour, (UnitManager.Foot() / (UnitManager.Second() * UnitManager.Second())).Flatten().Reduce(), SquareFoot, Unit.Unitless, Unit.Unitless, BTU, PoundForce, Unit.Unitless, Unit.Unitless, Unit.Unitless, Unit.Unitless, Horsepower, PSI, UnitManager.Foot() / UnitManager.Second(), CubicFoot, Unit.Unitless)
		WNTR = New Common.Units.Managed.System("SI Units", "SI", UnitManager.Meter(), UnitManager.Kilogram(), UnitManager.Second(), G, SquareMeter, UnitManager.Ampere(), Unit.Unitless, UnitManager.Joule(), Newton, Unit.Unitless, Unit.Unitless, Unit.Unitless, Unit.Unitless, UnitManager.Watt(), UnitManager.Meter(), UnitManager.Meter() / UnitManager.Second(), CubicMeter, Unit.Unitless)

		' ========== add custom dimensions ==========

		WNTR.AddCustomDimension(PipeDiameter, UnitManager.Meter())
		' Each AddCustomDimension call ties a dimension to the unit this system uses for it; the
		' US calls below bind the same dimensions to their own units, such as Inch for
		' PipeDiameter where this system uses Meter.
		WNTR.AddCustomDimension(TankDiameter, UnitManager.Meter())
		WNTR.AddCustomDimension(Elevation, UnitManager.Meter())
		WNTR.AddCustomDimension(Concentration, KilogramPerCubicMeter)
		WNTR.AddCustomDimension(Demand, CubicMeterPerSecond)
		' Must follow the Demand registration, because it reads WNTR.UnitOf(Demand) and
		' WNTR.Pressure to build a unit of flow per square root of pressure.
		WNTR.AddCustomDimension(EmitterCoefficient, WNTR.UnitOf(Demand) / WNTR.Pressure.Sqrt())

		WNTR.AddCustomDimension(DieselQuantity, Gallon)
		' Both systems use Gallon for diesel and MMBTU for natural gas, so these two quantities
		' stay in the same unit whichever system is active.
		WNTR.AddCustomDimension(NatGasQuantity, MMBTU)

		WNTR.AddCustomDimension(DimensionManager.Voltage, UnitManager.Volt())


		US.AddCustomDimension(PipeDiameter, UnitManager.Inch())
		US.AddCustomDimension(TankDiameter, UnitManager.Foot())
		US.AddCustomDimension(Elevation, UnitManager.Foot())
		US.AddCustomDimension(Concentration, KilogramPerCubicMeter)
		US.AddCustomDimension(Demand, GallonPerMinute)
		' As with the SI system, Demand must be registered before this line; here the unit comes
		' out as gallons per minute over the square root of the US pressure unit.
		US.AddCustomDimension(EmitterCoefficient, US.UnitOf(Demand) / US.Pressure.Sqrt())
		US.AddCustomDimension(DieselQuantity, Gallon)
		US.AddCustomDimension(NatGasQuantity, MMBTU)


		US.AddCustomDimension(DimensionManager.Voltage, UnitManager.Volt())

		' ========== conversions ==========

		Converter.AddConversion(Liter, Gallon, 0.264172)
		' In every call, one unit of the first argument equals the factor in units of the second.
		' For example, 1 gallon equals 0.133681 cubic feet, so 10 gallons come out as 1.33681
		' cubic feet.
		Converter.AddConversion(Gallon, CubicFoot, 0.133681)

		' Time is registered one step at a time: day to hour, hour to minute, minute to second.
		Converter.AddConversion(Minute, Second, 60.0)
		Converter.AddConversion(Hour, Minute, 60.0)
		Converter.AddConversion(Day, Hour, 24.0)

		Converter.AddConversion(UnitManager.Foot(), UnitManager.Inch(), 12.0)

              ' Power is registered in steps of 1000. For example, 1500 W times 0.001 gives 1.5
              ' kW, and each later call moves up one more prefix.
              Converter.AddConversion(UnitManager.Watt(), UnitManager.Kilowatt(), 0.001)

              Converter.AddConversion(UnitManager.Kilowatt(), MegaWatt, 0.001)
		Converter.AddConversion(MegaWatt, GigaWatt, 0.001)
		Converter.AddConversion(GigaWatt, TeraWatt, 0.001)

		Converter.AddConversion(UnitManager.Joule(), Kilojoule, 0.001)

		Converter.AddConversion(UnitManager.Meter(), Kilometer, 0.001)

              ' Metres to feet: 2 m times 3.280839895 gives about 6.5617 ft.
              Converter.AddConversion(UnitManager.Meter(), UnitManager.Foot(), 3.280839895)


              Converter.AddConversion(UnitManager.Meter(), Millimeter, 1000.0)
		Converter.AddConversion(UnitManager.Inch(), Millimeter, 25.4)
              ' Inches have two links to metric units here: one to Millimeter at 25.4 and one to
              ' Meter at 0.0254.
              Converter.AddConversion(UnitManager.Inch(), UnitManager.Meter(), 0.0254)

		Converter.AddConversion(PSI, Pascal, 6894.7572932)

              Converter.AddConversion(MMBTU, BTU, 1000000)

              ' Links the SI pressure slot's unit, Meter, to PSI, so a value of 10 in Meter maps
              ' to 14.223 psi.
              Converter.AddConversion(UnitManager.Meter(), PSI, 1.4223)


              ' One cubic metre is 264.172 gallons, which matches the Liter factor above scaled by
              ' 1000.
              Converter.AddConversion(CubicMeter, Gallon, 264.172)

              Converter.AddConversion(Horsepower, UnitManager.Watt(), 745.7)


              ' Energy is also registered one prefix at a time, from watt-hour up through
              ' terawatt-hour.
              Converter.AddConversion(WattHour, KilowattHour, 0.001)
              Converter.AddConversion(KilowattHour, MegawattHour, 0.001)
              Converter.AddConversion(MegawattHour, GigawattHour, 0.001)
              Converter.AddConversion(GigawattHour, TerawattHour, 0.001)
          End Sub

          ''' <summary>
          ''' Private and empty, so no instance can be created and every member is reached through
          ''' the class itself.
          ''' </summary>
          Private Sub New()
	End Sub

End Class

''' <summary>
''' When older files are read, maps type names that are no longer used onto the current types; any
''' other name goes to the base binder.
''' </summary>
Public Class CustomSerializationBinder
	Inherits DRANONO.UtilFuncs.CustomSerializationBinder

	''' <summary>This method 'rebinds' the name of a class to a different class.</summary>
	''' <param name="assmName">The assembly name.</param>
	''' <param name="typeName">The type's name.</param>
	Public Overrides Function BindToType(ByVal assmName As String, ByVal typeName As String) As Type

		' Exact string matches. Several old names map to one current type, for example all three
		' resource names map to SiteDataResource.
		If typeName = "MDT.TierLoadConfiguration" Then
			Return GetType(MDT.LoadDataWithTier)
		ElseIf typeName = "MDT.StoredThermalLoad" Then
			Return GetType(MDT.StoredTierLoadConfiguration)
		ElseIf typeName = "MDT.StoredResourceProfile" Then
			Return GetType(MDT.StoredTierLoadConfiguration)
		ElseIf typeName = "MDT.SolarResource" Then
			Return GetType(MDT.SiteDataResource)
		ElseIf typeName = "MDT.WindResource" Then
			Return GetType(MDT.SiteDataResource)
		ElseIf typeName = "MDT.HydroResource" Then
			Return GetType(MDT.SiteDataResource)
		ElseIf typeName = "MDT.DesignOptionOption" Then
			Return GetType(MDT.MicrogridDesignOptionOption)
		ElseIf typeName = "MDT.DesignOptionRealizationSuboption" Then
			Return GetType(MDT.MicrogridDesignOptionRealizationSuboption)
		ElseIf typeName.Contains("SortType") Then
			Return GetType(Common.Collections.SortType)
		ElseIf typeName = "MDT.GUI.UIConfiguration" OrElse typeName = "MDT.GUI.DiagramConfiguration" Then
			Return GetType(CustomSavedData)
		Else
			Return MyBase.BindToType(assmName, typeName)
		End If

	End Function

End Class

''' <summary>
''' Binary file serializer used by BinaryDispatcher. ExposeExtractNativeRepresentation makes the
''' protected extract method callable from the dispatcher, and Serialize refuses to write to a .bak
''' file.
''' </summary>
Private Class MyBinSer
	Inherits Common.Serialization.BinarySerializer

	Public Function ExposeExtractNativeRepresentation(ByVal typeTag As Object, Optional ByVal errLog As Common.Logging.Log = Nothing) As Common.Util.Pair(Of Object, Common.Logging.Log)
		Return Me.ExtractNativeRepresentation(typeTag, errLog)
	End Function

	''' <summary>Override to check for a saveas file.</summary>
	''' <param name="typeTag">The object to serialize.</param>
	''' <param name="native">The saveas file name.</param>
	''' <param name="errLog">A log for errors, warnings, and information.</param>
	Protected Overrides Function Serialize(ByVal typeTag As Object, ByVal native As Object, Optional ByVal errLog As Common.Logging.Log = Nothing) As Common.Logging.Log

		Common.Logging.UtilFuncs.ValidateLog(errLog)

		' GetExtension returns an empty string when the name has no extension, and such a name
		' passes the check below.
		Dim ext As String = IO.Path.GetExtension(Filename)

		' Case-insensitive, so names ending in .BAK or .Bak are refused as well. The error goes
		' into the log and the base Serialize is never called.
		If Not String.IsNullOrEmpty(ext) AndAlso String.Compare(ext, ".bak", True) = 0 Then
			errLog.AddError("Cannot write/save to a backup file.  Please use ""Save As"" instead.")
			Return errLog
		End If

		Return MyBase.Serialize(typeTag, native, errLog)

	End Function

	Public Sub New(ByVal fName As String)
		' Opens the named file for reading with read sharing.
		MyBase.New(fName, FileAccess.Read, FileShare.Read)
		' Sets this serializer's progress range to 100; the dispatcher binds it as a 60.0 share of
		' its own progress.
		MyBase.SetMax(100.0)
		MyBase.WarnOfDifferentInnerFilename = False ' don't warn of name change when renaming
		' Installs the renaming binder so that older type names in the file resolve to current
		' types while reading.
		Binder = New CustomSerializationBinder
	End Sub

End Class

      ''' <summary>
      ''' JSON version of MyBinSer with the same .bak check on save. Its constructor passes only the
      ''' file name and sets no binder.
      ''' </summary>
      Private Class MyJSONSer
          Inherits Common.Serialization.JSONSerializer

          Public Function ExposeExtractNativeRepresentation(ByVal typeTag As Object, Optional ByVal errLog As Common.Logging.Log = Nothing) As Common.Util.Pair(Of Object, Common.Logging.Log)
              Return Me.ExtractNativeRepresentation(typeTag, errLog)
          End Function

          ''' <summary>Override to check for a saveas file.</summary>
          ''' <param name="typeTag">The object to serialize.</param>
          ''' <param name="native">The saveas file name.</param>
          ''' <param name="errLog">A log for errors, warnings, and information.</param>
          Protected Overrides Function Serialize(ByVal typeTag As Object, ByVal native As Object, Optional ByVal errLog As Common.Logging.Log = Nothing) As Common.Logging.Log

              Common.Logging.UtilFuncs.ValidateLog(errLog)

              Dim ext As String = IO.Path.GetExtension(Filename)

              ' Same check as in MyBinSer: a .bak extension in any letter case is refused before
              ' the base Serialize runs.
              If Not String.IsNullOrEmpty(ext) AndAlso String.Compare(ext, ".bak", True) = 0 Then
                  errLog.AddError("Cannot write/save to a backup file.  Please use ""Save As"" instead.")
                  Return errLog
              End If

              Return MyBase.Serialize(typeTag, native, errLog)

          End Function

          Public Sub New(ByVal fName As String)
              MyBase.New(fName)
              MyBase.SetMax(100.0)
          End Sub

      End Class


      ''' <summary>
      ''' Picks the binary serializer by file version and hands the actual reading to a MyBinSer
      ''' opened on the same file name.
      ''' </summary>
      Public Class BinaryDispatcher
          Inherits Common.Serialization.VersionDispatchSerializer

          Protected Overrides Function CreateNativeRepresentation(ByVal typeTag As Object, ByVal ar As Common.Serialization.Archive, Optional ByVal errLog As Common.Logging.Log = Nothing) As Common.Util.Pair(Of Object, Common.Logging.Log)
              ' Returns a pair with no native object, only the validated log, so the dispatcher
              ' itself builds nothing from an archive.
              Return Common.Util.UtilFuncs.MakePair(Of Object, Common.Logging.Log)(Nothing, Common.Logging.UtilFuncs.ValidateLog(errLog))
          End Function

	''' <summary>Determine the file version.</summary>
	''' <param name="typeTag">Object that can be used to determine the class that serialized the inner file.</param>
	''' <param name="native">The native data representation.</param>
	''' <param name="errLog">A log for errors, warnings, and information.</param>
	Protected Overrides Function DetermineFileVersion(ByVal typeTag As Object, ByVal native As Object, Optional ByVal errLog As Common.Logging.Log = Nothing) As Version

		Dim ar As Common.Serialization.Archive = TryCast(native, Common.Serialization.Archive)

		' When the native data is an Archive, its stored Version decides the version; any other
		' value is passed to the base class.
		If ar IsNot Nothing Then Return ar.Version

		Return MyBase.DetermineFileVersion(typeTag, native, errLog)

	End Function

          Protected Overrides Function ExtractNativeRepresentation(ByVal typeTag As Object, Optional ByVal errLog As Common.Logging.Log = Nothing) As Common.Util.Pair(Of Object, Common.Logging.Log)

              ' A new inner serializer is created for each extraction, on this dispatcher's
              ' Filename.
              Dim ser1 As New Driver.MyBinSer(Filename)

              ' Binds the inner serializer's progress to a 60.0 share of this one's. The binder is
              ' kept so it can be detached in the Finally block.
              Dim binder As Common.Progress.SubMonitorableBinder = BindSubMonitorable(ser1, 60.0, True)

              Dim retVal As Common.Util.Pair(Of Object, Common.Logging.Log)
              Try
                  retVal = ser1.ExposeExtractNativeRepresentation(typeTag, errLog)
              Finally
                  ' Unhooks the inner reader from progress reporting once its read has returned or thrown.
                  binder.Detach()
              End Try

              Return retVal

          End Function

          Public Overrides Sub LoadAllSerializers()
              MyBase.LoadAllSerializers()
              AddSerializer(New Version("1.0.0.0"), GetType(MyBinSer))
              AllowVersionOverage = True
          End Sub

          ''' <summary>
          ''' With the default empty file name, the file name must be given before anything can be
          ''' read.
          ''' </summary>
          Public Sub New(Optional ByVal fileName As String = "")
              MyBase.New(fileName)
          End Sub

      End Class

      ''' <summary>
      ''' Mirrors BinaryDispatcher but passes the reading to a MyJSONSer on the same file name.
      ''' </summary>
      Public Class JSONDispatcher
          Inherits Common.Serialization.VersionDispatchSerializer

          Protected Overrides Function CreateNativeRepresentation(ByVal typeTag As Object, ByVal ar As Common.Serialization.Archive, Optional ByVal errLog As Common.Logging.Log = Nothing) As Common.Util.Pair(Of Object, Common.Logging.Log)
              Return Common.Util.UtilFuncs.MakePair(Of Object, Common.Logging.Log)(Nothing, Common.Logging.UtilFuncs.ValidateLog(errLog))
          End Function

          ''' <summary>Determine the file version.</summary>
          ''' <param name="typeTag">Object that can be used to determine the class that serialized the inner file.</param>
          ''' <param name="native">The native data representation.</param>
          ''' <param name="errLog">A log for errors, warnings, and information.</param>
          Protected Overrides Function DetermineFileVersion(ByVal typeTag As Object, ByVal native As Object, Optional ByVal errLog As Common.Logging.Log = Nothing) As Version

              Dim ar As Common.Serialization.Archive = TryCast(native, Common.Serialization.Archive)

              If ar IsNot Nothing Then Return ar.Version

              Return MyBase.DetermineFileVersion(typeTag, native, errLog)

          End Function

          Protected Overrides Function ExtractNativeRepresentation(ByVal typeTag As Object, Optional ByVal errLog As Common.Logging.Log = Nothing) As Common.Util.Pair(Of Object, Common.Logging.Log)

              ' One MyJSONSer per call, sharing this dispatcher's Filename.
              Dim ser1 As New Driver.MyJSONSer(Filename)

              Dim binder As Common.Progress.SubMonitorableBinder = BindSubMonitorable(ser1, 60.0, True)

              Dim retVal As Common.Util.Pair(Of Object, Common.Logging.Log)
              Try
                  retVal = ser1.ExposeExtractNativeRepresentation(typeTag, errLog)
              Finally
                  ' Runs whether or not the read throws, so the inner serializer's progress never
                  ' stays bound to this dispatcher.
                  binder.Detach()
              End Try

              Return retVal

          End Function

          Public Overrides Sub LoadAllSerializers()
              MyBase.LoadAllSerializers()
              ' Same registration as in the binary dispatcher, but with MyJSONSer as the type for
              ' version 1.0.0.0.
              AddSerializer(New Version("1.0.0.0"), GetType(MyJSONSer))
              AllowVersionOverage = True
          End Sub

          Public Sub New(Optional ByVal fileName As String = "")
              MyBase.New(fileName)
          End Sub

      End Class

  End Class

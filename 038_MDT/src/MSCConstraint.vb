' Base for the MSC metrics, each of which runs the MSC.py Pyomo model through its own
' PyomoEvaluator and reads results from the JSON file it produces. A run goes in this order:
' WriteMSCInputFile writes the .dat input, Evaluate runs Pyomo with the subclass's .dat and output
' paths, and PopulateResults parses and caches the result document. The token helpers then read
' numbers from the second entry of the document's "Solution" array, and OnDoneExecute disposes the
' cache so a later run reads fresh output. Subclasses supply the file paths and the text of the
' execution report.
Imports System.Globalization
Imports System.IO
Imports System.Text.Json
Imports Common
Imports Common.Exceptions
Imports Common.Logging
Imports Common.Util
Imports DRANONO

<TypeName("msc metric")> _
Public MustInherit Class MSCConstraint
    Inherits ModelConstraint

    ''' <summary>
    ''' Raised with each line of evaluator output, so listeners can show progress while Pyomo runs.
    ''' </summary>
    Public Delegate Sub EvaluationStatusUpdatedEventHandler(sender As MSCConstraint, statusUpdate As String)
    Public Event EvaluationStatusUpdated As EvaluationStatusUpdatedEventHandler

    ''' <summary>
    ''' Each instance creates its own evaluator for MSC.py; WithEvents lets
    ''' myEvaler_OutputDataReceived relay its output.
    ''' </summary>
    Private WithEvents myEvaler As New PyomoEvaluator("MSC.py")
    ''' <summary>
    ''' Forms the start of both file names built by subclasses, so metrics that share a prefix
    ''' differ only by their suffixes.
    ''' </summary>
    Public Property Prefix As String
    Public ReadOnly Property PyomoEvaluator As PyomoEvaluator
        Get
            Return Me.myEvaler
        End Get
    End Property

    ''' <summary>
    ''' Stored on the evaluator itself, so it takes effect on the next Evaluate call.
    ''' </summary>
    Public Property SolverType As MicrogridSizingCapability.Solvers
        Get
            Return Me.PyomoEvaluator.Solver
        End Get
        Set(value As MicrogridSizingCapability.Solvers)
            Me.PyomoEvaluator.Solver = value
        End Set
    End Property
    Public Overrides ReadOnly Property TypeName As String
        Get
            Return GetTypeName(Of MSCConstraint)(Me, "Name")
        End Get
    End Property

    Public Overrides Function Evaluate(Optional config As SOSUpgradeConfiguration = Nothing, Optional installResp As Boolean = True) As Response
        ' With no configuration, nothing is run and Nothing is returned.
        If config Is Nothing Then Return Nothing
        Dim myConfig As ModelUpgradeConfiguration = config.ModelUpgradeConfigs.Item(Me.myModel)
        ' Throws when the configuration has no entry for this metric's model, before any solver
        ' work starts.
        If (myConfig Is Nothing) Then Throw New ApplicationError("Unable to extract upgrade configuration for " + Me.myModel.GetTypeAndIDString + " from MSC model upgrade configuration.")

        ' Pyomo is given the prefix, the JSON output path and the .dat input path, so
        ' WriteMSCInputFile must already have written the .dat file.
        Me.PyomoEvaluator.Evaluate(Me.Prefix, Me.GetOutputPath(), Me.GetDatPath())
        ' If an earlier run's document is still cached, PopulateResults keeps it; OnDoneExecute
        ' must clear it first for this run's output to be read.
        Me.PopulateResults()

        Dim response As New Response(0)

        ' When installResp is False, the response is returned but not stored in the model's
        ' upgrade configuration.
        If installResp Then
            myConfig.Response(Me) = response
        End If

        Return response
    End Function

    Public Shared Sub ValidatePaths(errLog As Log)
        PyomoEvaluator.CheckStaticPaths(errLog)
    End Sub

    Public Sub WriteMSCInputFile(msc As MicrogridSizingCapability, isBaseLine As Boolean, errLog As Log, Optional baseCaseCost As Double = 0)
        'Write .dat (input) file
        Dim fileName As String = Me.GetDatPath
        Dim writer As New MSCInputWriter
        ' isBaseLine and baseCaseCost go straight into MSCInput; the subclass overloads choose
        ' them.
        Dim mscInput As MSCInput = New MSCInput(msc, isBaseLine) With {.BaseCaseCost = baseCaseCost}
        writer.Write(mscInput, fileName, errLog)

        ' The file's existence is checked after writing, so a failed write is reported as an error
        ' entry rather than an exception.
        If (Not My.Computer.FileSystem.FileExists(fileName)) Then
            errLog.AddEntry(Logging.LogCategories.ERROR, "The python data file " + fileName + " was not successfully written, it does not exist.", Nothing)
        End If
    End Sub

    Private _resultDoc As JsonDocument = Nothing
    ''' <summary>
    ''' Parses the output file only once per run; on any failure, such as a missing or malformed
    ''' file, the cache stays Nothing, and the token readers then return -1.0 or empty results.
    ''' </summary>
    Public Overridable Sub PopulateResults()
        If Me._resultDoc IsNot Nothing Then Return
        Try
            ' The stream is closed after parsing, while the parsed document stays cached until
            ' OnDoneExecute disposes it.
            Using openStream = System.IO.File.OpenRead(Me.GetOutputPath)
                Me._resultDoc = JsonDocument.Parse(openStream)
            End Using
        Catch ex As Exception
        End Try
    End Sub

    Public Overridable Sub VerifyOutput(ByRef errLog As Log)
        Dim results As String = Me.GetOutputPath
        ' Combine with a single argument returns the path unchanged, so this checks the output
        ' path as built.
        If Not My.Computer.FileSystem.FileExists(IO.Path.Combine(results)) Then
            errLog.AddEntry(LogCategories.ERROR, "The execution of the microgrid sizing capability failed. Output file " + results + " was not produced.", Nothing)
        End If
        Dim msclInput As String = Me.GetDatPath
        If Not My.Computer.FileSystem.FileExists(IO.Path.Combine(msclInput)) Then
            errLog.AddEntry(LogCategories.ERROR, "The execution of the microgrid sizing capability failed. Input (.dat) file " + msclInput + " was not produced.", Nothing)
        End If
        ' Loads the results after the checks, even when a file was reported missing; the cache
        ' then stays empty.
        Me.PopulateResults()
    End Sub

    ''' <summary>
    ''' Called after the microgrid sizing capability has run
    ''' </summary>
    Public Overridable Sub OnDoneExecute()
        ' The cached document is disposed here, so this must run after each run's results have
        ' been read, or the next PopulateResults keeps the old document.
        If (Me._resultDoc IsNot Nothing) Then
            ' Since there's no Using statement we have to dispose here.
            Me._resultDoc.Dispose()
            Me._resultDoc = Nothing
        End If
    End Sub


#Region " TOKEN EVAL "
    Protected Function GetTokenValue(tokenStr As String) As Double
        ' -1.0 serves as the "not available" value, and callers compare against it; a real result
        ' of exactly -1.0 cannot be told apart from a missing one.
        Dim value As Double = -1.0
        Me.PopulateResults()
        Try
            ' When there is no cached document, GetVariableToken returns a default element,
            ' TryGetProperty throws on it, and the Catch returns -1.0.
            Dim varToken As JsonElement = Me.GetVariableToken
            Dim tokenValueJson As New JsonElement
            If (Not varToken.TryGetProperty(tokenStr, tokenValueJson)) Then Return value
            ' The token's "Value" is parsed with the invariant culture, so decimal points and
            ' thousands separators follow the JSON text and not the user's locale; for example
            ' "1,234.5" gives 1234.5.
            If (Not Double.TryParse(tokenValueJson.GetProperty("Value").ToString, NumberStyles.Float Or NumberStyles.AllowThousands, CultureInfo.InvariantCulture, value)) Then
                ' TryParse sets value to 0 on failure, so -1.0 is restored to keep the sentinel.
                value = -1.0
            End If
        Catch ex As Exception
        End Try
        Return value
    End Function
    Protected Function ExtractAllVariableTokens(startingTxt As String) As IList(Of JsonProperty)
        Dim varToken As JsonElement = Me.GetVariableToken
        ' Initial capacity is 256; the list grows past that if more tokens match.
        Dim result As New List(Of JsonProperty)(2 ^ 8)
        ' A default element from GetVariableToken has ValueKind Undefined, so a missing result
        ' yields an empty list instead of an exception.
        If (varToken.ValueKind <> JsonValueKind.Object) Then Return result
        For Each item In varToken.EnumerateObject
            ' Matching is an ordinal, case-sensitive prefix test on the property name, for example
            ' "Capacity[" matches "Capacity[3]".
            If (item.Name.StartsWith(startingTxt)) Then
                result.Add(item)
            End If
        Next
        Return result
    End Function
    Protected Shared Function ExtractValues(ByVal fromProps As IList(Of JsonProperty)) As IList(Of Double)
        Dim result = New List(Of Double)(fromProps.Count)
        For Each item In fromProps
            ' Unlike GetTokenValue, there is no -1.0 fallback here: a missing "Value" or a
            ' non-numeric one throws to the caller.
            result.Add(item.Value.GetProperty("Value").GetDouble)
        Next
        Return result
    End Function

    Private Function GetVariableToken() As JsonElement
        Try
            Dim root As JsonElement = _resultDoc.RootElement
            ' Takes the "Variable" object of the second element of "Solution"; a null document, a
            ' missing property or a shorter array lands in the Catch.
            Return root.GetProperty("Solution")(1).GetProperty("Variable")
        Catch ex As Exception
            Return New JsonElement
        End Try
    End Function
    Private Sub myEvaler_OutputDataReceived(ByVal sender As PyomoEvaluator, ByVal args As String) Handles myEvaler.OutputDataReceived
        RaiseEvent EvaluationStatusUpdated(Me, args)
    End Sub

#End Region

#Region " EXECUTION RESULTS "

    ''' <summary>
    ''' Subclasses return the evaluator's console text, labelled for their run.
    ''' </summary>
    Public MustOverride Function GetExecutionOutput() As String

    Protected MustOverride Function GetOutputPath() As String

    Protected MustOverride Function GetDatPath() As String

#End Region

#Region " COPY CONSTRUCTORS "

    ''' <summary>
    ''' Only passes the model on; subclass constructors using this overload set the evaluation mode
    ''' and response settings themselves.
    ''' </summary>
    Public Sub New(forModel As MSCModel)
        MyBase.New(forModel)
    End Sub

    Public Sub New(forModel As MSCModel, name As String, Optional units As String = "")
        MyBase.New(forModel, name, units)
        Me.EvaluationMode = ResponseFunction.EvaluationModeEnum.Internal
        ' This response function, when defined by the end user, will always be minimized
        Me.ImprovementType = ImprovementType.MINIMIZE
        Me.UseCumulativeResponses = False
        Me.UsePeriodResponses = False
        Me.UseSingleValueResponse = True
    End Sub

    ''' <summary>
    ''' Copy constructor which assumes that the copy belongs to the same model.
    ''' </summary>
    ''' <param name="copy"></param>
    Public Sub New(copy As MSCConstraint, Optional copyUID As Boolean = False)
        ' Copies into the source's own model through the overload below, so Prefix is copied here
        ' as well.
        Me.New(copy, copy.Model, copyUID)
    End Sub
    ''' <summary>
    ''' Copy constructor which copies into the given model.
    ''' </summary>
    Public Sub New(copy As MSCConstraint, forModel As Model, Optional copyUID As Boolean = True)
        ' The copy gets a new evaluator from the field initializer; only Prefix is taken from the
        ' source here, and the response settings are reset to the same fixed values.
        MyBase.New(copy, forModel, copyUID)
        Me.EvaluationMode = ResponseFunction.EvaluationModeEnum.Internal
        Me.ImprovementType = ImprovementType.MINIMIZE
        Me.UseCumulativeResponses = False
        Me.UsePeriodResponses = False
        Me.UseSingleValueResponse = True
        Me.Prefix = copy.Prefix
    End Sub

#End Region

End Class

Imports System.Collections.Generic

' Purpose: an object capable of evaluation SOS that returns sugar-ready data
Public Interface ITMODirectEvaluator
    ' Purpose: evaluates the given responses back to the original intent
    ' Params: responses          -- the list of responses to evaluate
    '         upgrades           -- the list of upgrades to process
    '         injections         -- controller variable definitions to inject and carry the upgradeds
    ' Returns: a SOSResultMap that captures the values of said responses after injecting the given upgrades and controller variable maps
    Function Evaluate(ByVal responses As List(Of String), ByVal upgrades As SOSUpgradeMap, ByVal injections As List(Of SOSUpgradeMap)) As SOSResultMap
End Interface

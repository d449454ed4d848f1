Partial Public Class frmEditSOSModelSuboptionDependencies

    '''<summary>Adds the property change handlers for the given dependency proxy; each AddHandler
    '''here has its RemoveHandler in RemoveSODProxyListeners.</summary>
    Protected Overridable Sub AddSODProxyListeners(proxy As ModelSuboptionDependencyProxy)
        ' A null proxy returns before anything is attached, so the base entity handlers are not
        ' added either.
        If (proxy Is Nothing) Then Return
        ' The base entity-proxy handlers are attached first, then the dependency-specific ones.
        ' Calling this twice for the same proxy attaches every handler twice, since VB events
        ' accept duplicate subscriptions, and one removal call then detaches only one copy.
        MyBase.AddEntityProxyListeners(Of ModelSuboptionDependency)(proxy)
        AddHandler proxy.PropertyChanged, AddressOf sodProxy_PropertyChanged
        ' Each tracked property follows the same three-event pattern: a partial change, a
        ' completed change, and a cancel. The cancels all go to one shared generic handler.
        AddHandler proxy.PartialIsSelectedChange, AddressOf sodProxy_PartialIsSelectedChange
        AddHandler proxy.ChangedIsSelected, AddressOf sodProxy_ChangedIsSelected
        ' The generic handler's second type argument must match the property's value type, which
        ' is Boolean for IsSelected.
        AddHandler proxy.ChangeIsSelectedCanceled, AddressOf proxy_ChangePropertyCanceled(Of ResponseFunctionProxy(Of ModelSuboptionDependency), Boolean)
        AddHandler proxy.PartialEvaluationModeChange, AddressOf sodProxy_PartialEvaluationModeChange
        AddHandler proxy.ChangedEvaluationMode, AddressOf sodProxy_ChangedEvaluationMode
        ' The cancel value type for the evaluation mode is the enum nested in
        ' ResponseFunctionProxy(Of ModelSuboptionDependency).
        AddHandler proxy.ChangeEvaluationModeCanceled, AddressOf proxy_ChangePropertyCanceled(Of ResponseFunctionProxy(Of ModelSuboptionDependency), ResponseFunctionProxy(Of ModelSuboptionDependency).EvaluationModeEnum)
        AddHandler proxy.PartialRelativeImportanceChange, AddressOf sodProxy_PartialRelativeImportanceChange
        AddHandler proxy.ChangedRelativeImportance, AddressOf sodProxy_ChangedRelativeImportance
        ' Relative importance is cancelled with a Double value.
        AddHandler proxy.ChangeRelativeImportanceCanceled, AddressOf proxy_ChangePropertyCanceled(Of ResponseFunctionProxy(Of ModelSuboptionDependency), Double)
        AddHandler proxy.PartialStiffnessChange, AddressOf sodProxy_PartialStiffnessChange
        AddHandler proxy.ChangedStiffness, AddressOf sodProxy_ChangedStiffness
        ' Stiffness uses the nested LimitStiffnessEnum as its cancel value type.
        AddHandler proxy.ChangeStiffnessCanceled, AddressOf proxy_ChangePropertyCanceled(Of ResponseFunctionProxy(Of ModelSuboptionDependency), ResponseFunctionProxy(Of ModelSuboptionDependency).LimitStiffnessEnum)
        AddHandler proxy.PartialTargetSuboptionChange, AddressOf sodProxy_PartialTargetSuboptionChange
        AddHandler proxy.ChangedTargetSuboption, AddressOf sodProxy_ChangedTargetSuboption
        ' The target suboption's cancel value type is String, not the suboption object.
        AddHandler proxy.ChangeTargetSuboptionCanceled, AddressOf proxy_ChangePropertyCanceled(Of ResponseFunctionProxy(Of ModelSuboptionDependency), String)
    End Sub

    '''<summary>Removes the property change handlers from the given dependency proxy.</summary>
    Protected Overridable Sub RemoveSODProxyListeners(proxy As ModelSuboptionDependencyProxy)
        ' A null proxy is skipped, which mirrors the add path.
        If (proxy Is Nothing) Then Return
        MyBase.RemoveEntityProxyListeners(Of ModelSuboptionDependency)(proxy)
        ' RemoveHandler detaches a handler only if the delegate equals the attached one by target
        ' and method. If an entry here names a different handler, that handler stays attached and
        ' the proxy keeps referencing this form.
        RemoveHandler proxy.PropertyChanged, AddressOf sodProxy_PropertyChanged
        RemoveHandler proxy.PartialIsSelectedChange, AddressOf sodProxy_PartialIsSelectedChange
        RemoveHandler proxy.ChangedIsSelected, AddressOf sodProxy_ChangedIsSelected
        ' The generic cancel handler must be named with exactly the type arguments used when it
        ' was added. For example, the Boolean version is a different method from the Double
        ' version and would not detach the IsSelected handler.
        RemoveHandler proxy.ChangeIsSelectedCanceled, AddressOf proxy_ChangePropertyCanceled(Of ResponseFunctionProxy(Of ModelSuboptionDependency), Boolean)
        RemoveHandler proxy.PartialEvaluationModeChange, AddressOf sodProxy_PartialEvaluationModeChange
        RemoveHandler proxy.ChangedEvaluationMode, AddressOf sodProxy_ChangedEvaluationMode
        RemoveHandler proxy.ChangeEvaluationModeCanceled, AddressOf proxy_ChangePropertyCanceled(Of ResponseFunctionProxy(Of ModelSuboptionDependency), ResponseFunctionProxy(Of ModelSuboptionDependency).EvaluationModeEnum)
        RemoveHandler proxy.PartialRelativeImportanceChange, AddressOf sodProxy_PartialRelativeImportanceChange
        RemoveHandler proxy.ChangedRelativeImportance, AddressOf sodProxy_ChangedRelativeImportance
        RemoveHandler proxy.ChangeRelativeImportanceCanceled, AddressOf proxy_ChangePropertyCanceled(Of ResponseFunctionProxy(Of ModelSuboptionDependency), Double)
        RemoveHandler proxy.PartialStiffnessChange, AddressOf sodProxy_PartialStiffnessChange
        RemoveHandler proxy.ChangedStiffness, AddressOf sodProxy_ChangedStiffness
        RemoveHandler proxy.ChangeStiffnessCanceled, AddressOf proxy_ChangePropertyCanceled(Of ResponseFunctionProxy(Of ModelSuboptionDependency), ResponseFunctionProxy(Of ModelSuboptionDependency).LimitStiffnessEnum)
        RemoveHandler proxy.PartialTargetSuboptionChange, AddressOf sodProxy_PartialTargetSuboptionChange
        RemoveHandler proxy.ChangedTargetSuboption, AddressOf sodProxy_ChangedTargetSuboption
        RemoveHandler proxy.ChangeTargetSuboptionCanceled, AddressOf proxy_ChangePropertyCanceled(Of ResponseFunctionProxy(Of ModelSuboptionDependency), String)
    End Sub

End Class

' Stand-in for the PME monitoring type library: the two listener interfaces that CapeMonitoring
' implements. Interfaces only.
Namespace PMEinterfaces
    Public Interface ICapeListener
        Sub MethodExecuted(ByRef PMCName As String, ByRef methodName As String, ByRef succeeded As Boolean)
        Sub MOPropertyChange(ByRef MaterialObjectName As String, ByRef propertyName As String, ByRef phaseName As String, ByRef basisName As String, ByRef value As Object)
        Sub SetVariableChanged(ByRef PMCName As String, ByRef varName As String, ByRef value As Object, ByRef errorDescription As String)
        Sub SimulationFinished(ByRef PMCName As String, ByRef succeeded As Boolean)
        Sub Terminate()
    End Interface
    Public Interface ICapeMonitoring
        Sub AddCallerReference(ByRef callerobject As String, ByRef objReference As ICapeListener)
        Sub AddMethodListener(ByRef callerobject As String, ByRef PMCName As String, ByRef PMCmethodname As String, ByRef onlyFailed As Boolean)
        Sub AddMOPropertyListener(ByRef callerobject As String, ByRef PMCName As String, ByRef matObjName As String, ByRef propertyName As String)
        Sub AddParameterListener(ByRef callerobject As String, ByRef PMCName As String, ByRef parameterName As String, ByRef onlyFailed As Boolean)
        Sub AddSimulationFinished(ByRef callerobject As String, ByRef PMCName As String, ByRef onlyFailed As Boolean)
        Sub Terminate()
        Sub UnsubscribeListener(ByRef callerobject As String, ByRef PMCName As String)
    End Interface
End Namespace

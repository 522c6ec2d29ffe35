' Relays CAPE-OPEN monitoring callbacks from a unit to a running PME agent, and holds per-method
' monitoring settings. CapeMonitoring looks up the agent object when it is created, and again in
' InitPMEListener. It hands each ICapeListener event directly to that agent, so the agent is the
' only state the events pass through. Its ICapeMonitoring registration members keep no state, so
' nothing changes which events are forwarded. CapeMonitoringInfo is a plain holder of four
' Monitoring_Enum choices, one for each unit-operation method.
Imports PMEinterfaces
Imports CAPEOPEN
Imports HYSYS

' this object is instantiated by CAPE-OPEN clients
' it is used to call back clients (e.g. monitoring)
''' <summary>
''' Listener calls are passed to the agent object found at construction. The ICapeMonitoring
''' subscription members have empty bodies and return without doing anything.
''' </summary>
<System.Runtime.InteropServices.ProgId("ActiveXtender.CapeMonitoring")> Public Class CapeMonitoring
    Implements ICapeListener
    Implements PMEinterfaces.ICapeMonitoring

    ''' <summary>
    ''' Shared target of all four forwarding methods; set by the constructor and replaced whenever
    ''' InitPMEListener runs again.
    ''' </summary>
    Private m_PMEListener As ICapeListener

    Private Sub Class_Initialize_Renamed()

        ' PME.Agent ProgID changed into "PMEAgent.Agent". July 2003.
        ' With an empty first argument, GetObject attaches to an already running "PMEAgent.Agent"
        ' instance and does not start one, so construction raises an error if no agent is running.
        m_PMEListener = GetObject(, "PMEAgent.Agent")
    End Sub

    Public Sub New()
        MyBase.New()
        Class_Initialize_Renamed()
    End Sub

    ''' <summary>
    ''' Repeats the agent lookup done at construction and overwrites the stored reference. The
    ''' Notify message in COGents calls this right after New, so the agent is looked up twice and
    ''' the second reference is the one used.
    ''' </summary>
    Friend Sub InitPMEListener()
        ' PME.Agent ProgID changed into "PMEAgent.Agent". July 2003.
        m_PMEListener = GetObject(, "PMEAgent.Agent")
    End Sub

    Private Sub Class_Terminate_Renamed()
        m_PMEListener = Nothing
    End Sub

    ''' <summary>
    ''' Arguments go on ByRef, so any change the agent makes to them is seen by the code that raised
    ''' the event.
    ''' </summary>
    Public Sub MethodExecuted(ByRef PMCName As String, ByRef methodName As String, ByRef succeeded As Boolean) Implements ICapeListener.MethodExecuted
        m_PMEListener.MethodExecuted(PMCName, methodName, succeeded)
    End Sub

    Public Sub MOPropertyChange(ByRef MaterialObjectName As String, ByRef propertyName As String, ByRef phaseName As String, ByRef basisName As String, ByRef value As Object) Implements ICapeListener.MOPropertyChange
        m_PMEListener.MOPropertyChange(MaterialObjectName, propertyName, phaseName, basisName, value)
    End Sub

    ''' <summary>
    ''' COGents_ForwardMonitoring calls this ICapeListener member with the text from
    ''' ICapeParameter.Validate as errorDescription, which may be empty when validation reports
    ''' nothing.
    ''' </summary>
    Public Sub SetVariableChanged(ByRef PMCName As String, ByRef varName As String, ByRef value As Object, ByRef errorDescription As String) Implements ICapeListener.SetVariableChanged
        m_PMEListener.SetVariableChanged(PMCName, varName, value, errorDescription)
    End Sub

    Public Sub SimulationFinished(ByRef PMCName As String, ByRef succeeded As Boolean) Implements ICapeListener.SimulationFinished
        m_PMEListener.SimulationFinished(PMCName, succeeded)
    End Sub

    ''' <summary>
    ''' The agent reference is not released here, so forwarding still works after a client calls
    ''' Terminate.
    ''' </summary>
    Private Sub ICapeListener_Terminate() Implements ICapeListener.Terminate

    End Sub
    Public Sub AddCallerReference(ByRef callerobject As String, ByRef objReference As ICapeListener) Implements ICapeMonitoring.AddCallerReference

    End Sub

    Public Sub AddMethodListener(ByRef callerobject As String, ByRef PMCName As String, ByRef PMCmethodname As String, ByRef onlyFailed As Boolean) Implements ICapeMonitoring.AddMethodListener

    End Sub

    Public Sub AddMOPropertyListener(ByRef callerobject As String, ByRef PMCName As String, ByRef matObjName As String, ByRef propertyName As String) Implements ICapeMonitoring.AddMOPropertyListener

    End Sub

    Public Sub AddParameterListener(ByRef callerobject As String, ByRef PMCName As String, ByRef parameterName As String, ByRef onlyFailed As Boolean) Implements ICapeMonitoring.AddParameterListener

    End Sub

    Public Sub AddSimulationFinished(ByRef callerobject As String, ByRef PMCName As String, ByRef onlyFailed As Boolean) Implements ICapeMonitoring.AddSimulationFinished

    End Sub

    Private Sub ICapeMonitoring_Terminate() Implements ICapeMonitoring.Terminate

    End Sub

    Public Sub UnsubscribeListener(ByRef callerobject As String, ByRef PMCName As String) Implements ICapeMonitoring.UnsubscribeListener

    End Sub

End Class

''' <summary>
''' Monitoring choices for the Initialize, Calculate, Validate and Edit methods. Enum fields start
''' at 0, which is monNo, so no method is marked for monitoring until a setter runs.
''' </summary>
<System.Runtime.InteropServices.ProgId("ActiveXtender.CapeMonitoringInfo")> Public Class CapeMonitoringInfo
    Dim m_methInitialize As COGents.Monitoring_Enum
    Dim m_methCalculate As COGents.Monitoring_Enum
    Dim m_methValidate As COGents.Monitoring_Enum
    Dim m_methEdit As COGents.Monitoring_Enum

    ''' <summary>
    ''' These accessors are Friend, so only code in this assembly can read or change the settings;
    ''' COM clients reach the class but not these properties.
    ''' </summary>
    Friend Property MethEdit() As COGents.Monitoring_Enum
        Get
            MethEdit = m_methEdit
        End Get
        Set(ByVal value As COGents.Monitoring_Enum)
            m_methEdit = value
        End Set
    End Property

    Friend Property MethValidate() As COGents.Monitoring_Enum
        Get
            MethValidate = m_methValidate
        End Get
        Set(ByVal value As COGents.Monitoring_Enum)
            m_methValidate = value
        End Set
    End Property

    Friend Property MethCalculate() As COGents.Monitoring_Enum
        Get
            MethCalculate = m_methCalculate
        End Get
        Set(ByVal value As COGents.Monitoring_Enum)
            m_methCalculate = value
        End Set
    End Property

    Friend Property MethInitialize() As COGents.Monitoring_Enum
        Get
            MethInitialize = m_methInitialize
        End Get
        Set(ByVal value As COGents.Monitoring_Enum)
            m_methInitialize = value
        End Set
    End Property

End Class

''' <summary>
''' Wraps one unit operation object and re-exposes it through the CAPE-OPEN unit, identification,
''' report and utilities interfaces. setUnit must run before any other member, because it records
''' the version and casts the same object into each interface field. Unit and utilities calls are
''' forwarded only when that version is COV100; otherwise they do nothing and leave their results at
''' default values. Calculate, Initialize, Validate and Edit tell an optional listener, by component
''' name, whether each call succeeded, and pass any error on through forwardError. Report members
''' act only when the wrapped object also supports the report interface.
''' </summary>
Friend Class Unit93Wrapper
    Implements CAPEOPEN.ICapeUnit
    Implements CAPEOPEN.ICapeIdentification
    Implements CAPEOPEN.ICapeUnitReport

    Implements CAPEOPEN.ICapeUtilities
    ''' <summary>
    ''' The fields from here on all refer to the one object given to setUnit, each typed as a
    ''' different interface of it.
    ''' </summary>
    Dim m_unit100 As CAPEOPEN.ICapeUnit
    Dim m_unitUt100 As CAPEOPEN.ICapeUtilities

    Dim m_unitId As CAPEOPEN.ICapeIdentification
    Dim m_unitRep As CAPEOPEN.ICapeUnitReport
    ''' <summary>
    ''' Checked by nearly every member; any value other than COV100 turns unit and utilities
    ''' forwarding into a no-op.
    ''' </summary>
    Dim m_unitVersion As COIdentifiers.COVersions

    ''' <summary>
    ''' Optional; when Nothing, no execution outcome is reported.
    ''' </summary>
    Dim m_Listener As PMEinterfaces.ICapeListener
    Friend Property myMonitoring() As CapeMonitoring
        Get
            ' The listener is stored under the general interface, so reading it back casts to
            ' CapeMonitoring and fails if something of another type was stored.
            myMonitoring = CType(m_Listener, CapeMonitoring)
        End Get
        Set(ByVal Value As CapeMonitoring)
            m_Listener = Value
        End Set
    End Property

    Public Property ComponentDescription() As String Implements CAPEOPEN.ICapeIdentification.ComponentDescription
        Get
            ComponentDescription = m_unitId.ComponentDescription
        End Get
        Set(ByVal Value As String)
            m_unitId.ComponentDescription = Value
        End Set
    End Property

    Public Property ComponentName() As String Implements CAPEOPEN.ICapeIdentification.ComponentName
        Get
            ComponentName = m_unitId.ComponentName
        End Get
        Set(ByVal Value As String)
            m_unitId.ComponentName = Value
        End Set
    End Property

    ''' <summary>
    ''' Parameters are read through the utilities interface, while ports come from the unit
    ''' interface.
    ''' </summary>
    Public ReadOnly Property parameters() Implements CAPEOPEN.ICapeUnit.parameters
        Get
            If m_unitVersion = COIdentifiers.COVersions.COV100 Then
                parameters = m_unitUt100.parameters
            End If
        End Get
    End Property

    Public ReadOnly Property ports() Implements CAPEOPEN.ICapeUnit.ports
        Get
            If m_unitVersion = COIdentifiers.COVersions.COV100 Then
                ports = m_unit100.ports
            End If
        End Get
    End Property

    Public WriteOnly Property simulationContext() Implements CAPEOPEN.ICapeUtilities.simulationContext
        Set(ByVal Value)
            ' Errors from the wrapped object while setting the context are ignored, so the caller
            ' never sees them.
            On Error Resume Next
            If m_unitVersion = COIdentifiers.COVersions.COV100 Then
                m_unitUt100.simulationContext = Value
            End If
        End Set
    End Property

    Public ReadOnly Property ValStatus() As CAPEOPEN.CapeValidationStatus Implements CAPEOPEN.ICapeUnit.ValStatus
        Get
            If m_unitVersion = COIdentifiers.COVersions.COV100 Then
                ValStatus = m_unit100.ValStatus
            End If
        End Get
    End Property

    Public ReadOnly Property reports() As Object Implements CAPEOPEN.ICapeUnitReport.reports
        Get
            On Error Resume Next
            If Not m_unitRep Is Nothing Then
                ' Cleared first so that, if reading the reports raises an error, the property
                ' still returns Nothing.
                reports = Nothing
                reports = m_unitRep.reports
                ' Any result that is not an array, such as an empty value, becomes Nothing, so
                ' callers get either an array or Nothing.
                If Not isArray_Renamed(reports) Then
                    reports = Nothing
                End If
            End If
        End Get
    End Property

    Public Property selectedReport() As String Implements CAPEOPEN.ICapeUnitReport.selectedReport
        Get
            If Not m_unitRep Is Nothing Then
                selectedReport = m_unitRep.selectedReport
            End If
        End Get
        Set(ByVal Value As String)
            If Not m_unitRep Is Nothing Then m_unitRep.selectedReport = Value
        End Set
    End Property


    Private Sub Class_Initialize_Renamed()

    End Sub
    Public Sub New()
        MyBase.New()
        Class_Initialize_Renamed()
    End Sub

    Private Sub Class_Terminate_Renamed()
        m_Listener = Nothing
        m_unit100 = Nothing
        m_unitUt100 = Nothing

        m_unitId = Nothing
        m_unitRep = Nothing
    End Sub

    ''' <summary>
    ''' Must be called before the wrapper is used. For example, with v = COV100 all four interface
    ''' fields point at un93_100; with any other v only identification and report are set.
    ''' </summary>
    Friend Sub setUnit(ByRef un93_100 As Object, ByRef v As COIdentifiers.COVersions)
        m_unitVersion = v
        If v = COIdentifiers.COVersions.COV100 Then
            m_unit100 = un93_100
            m_unitUt100 = un93_100
        End If

        ' This cast is not guarded, so an object without the identification interface raises an
        ' error to the caller.
        m_unitId = un93_100

        ' If the object does not implement the report interface the cast fails, the error is
        ' skipped, and m_unitRep stays Nothing, which disables the report members.
        On Error Resume Next
        m_unitRep = un93_100
    End Sub

    Public Sub Calculate() Implements CAPEOPEN.ICapeUnit.calculate
        On Error GoTo eh
        If m_unitVersion = COIdentifiers.COVersions.COV100 Then m_unit100.calculate()
        If Not m_Listener Is Nothing Then m_Listener.MethodExecuted(m_unitId.ComponentName, "calculate", True)
        Exit Sub
eh:
        ' The failure is reported to the listener before the error is passed on, so monitoring
        ' sees it even though the caller gets the error.
        If Not m_Listener Is Nothing Then m_Listener.MethodExecuted(m_unitId.ComponentName, "calculate", False)
        forwardError("")
    End Sub

    Public Sub Initialize() Implements CAPEOPEN.ICapeUtilities.initialize, CAPEOPEN.ICapeUnit.initialize
        On Error GoTo eh
        If m_unitVersion = COIdentifiers.COVersions.COV100 Then
            m_unitUt100.initialize()
        End If
        If Not m_Listener Is Nothing Then m_Listener.MethodExecuted(m_unitId.ComponentName, "initialize", True)
        Exit Sub
eh:
        If Not m_Listener Is Nothing Then m_Listener.MethodExecuted(m_unitId.ComponentName, "initialize", False)
        forwardError("")
    End Sub

    Public Sub Terminate() Implements CAPEOPEN.ICapeUtilities.terminate, CAPEOPEN.ICapeUnit.terminate
        If m_unitVersion = COIdentifiers.COVersions.COV100 Then
            m_unitUt100.terminate()
        End If
    End Sub

    Public Function Validate(ByRef message As String) As Boolean Implements CAPEOPEN.ICapeUnit.validate
        On Error GoTo eh
        ' Stays False when the version is not COV100, so validation then reports failure to both
        ' the listener and the caller.
        Dim b As Boolean
        If m_unitVersion = COIdentifiers.COVersions.COV100 Then
            b = m_unit100.validate(message)
        End If
        If Not m_Listener Is Nothing Then m_Listener.MethodExecuted(m_unitId.ComponentName, "validate", b)
        Validate = b
        Exit Function
eh:
        If Not m_Listener Is Nothing Then m_Listener.MethodExecuted(m_unitId.ComponentName, "validate", False)
        forwardError("")
    End Function

    Public Function Edit() As Integer Implements CAPEOPEN.ICapeUtilities.edit
        ' Set before error handling so a non-COV100 version, or an error before the call returns,
        ' leaves the result at 1.
        Edit = 1

        On Error GoTo eh
        If m_unitVersion = COIdentifiers.COVersions.COV100 Then
            Edit = m_unitUt100.edit
        End If

        If Not m_Listener Is Nothing Then m_Listener.MethodExecuted(m_unitId.ComponentName, "edit", True)
        Exit Function
eh:
        If Not m_Listener Is Nothing Then m_Listener.MethodExecuted(m_unitId.ComponentName, "edit", False)
        forwardError("")
    End Function

    Public Sub ProduceReport(ByRef message As String) Implements CAPEOPEN.ICapeUnitReport.ProduceReport
        If Not m_unitRep Is Nothing Then m_unitRep.ProduceReport(message)
    End Sub

    ''' <summary>
    ''' Returns Nothing unless the version is COV100.
    ''' </summary>
    Friend Function getUnit() As Object
        If m_unitVersion = COIdentifiers.COVersions.COV100 Then
            getUnit = m_unit100
        End If

    End Function
End Class

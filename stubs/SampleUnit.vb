Imports CAPEOPEN

' Stand-in for a third-party CAPE-OPEN unit operation that a user would install: a mixer with two
' material inlets and one outlet. It reads its feeds through their material objects, mixes them,
' sets the product and flashes it. One parameter of each CAPE-OPEN type, and one report.
Namespace SampleUnit

    <System.Runtime.InteropServices.ProgId("SampleUnit.Mixer")> Public Class Mixer
        Implements ICapeUnit, ICapeUtilities, ICapeIdentification, ICapeUnitReport

        Private ReadOnly m_ports As New Collection(
            New Port("Feed1", CapePortDirection.CAPE_INLET), New Port("Feed2", CapePortDirection.CAPE_INLET),
            New Port("Product", CapePortDirection.CAPE_OUTLET))
        Private ReadOnly m_params As New Collection(
            New Parameter("PressureDrop", "Pa", CapeParamType.CAPE_REAL, 0.0, 0.0, 1000000.0),
            New Parameter("Stages", "", CapeParamType.CAPE_INT, 1, 1, 100),
            New Parameter("Adiabatic", "", CapeParamType.CAPE_BOOLEAN, True),
            New Parameter("FlashType", "", CapeParamType.CAPE_OPTION, "PH", New String() {"PH", "TP"}),
            New Parameter("Efficiencies", "", CapeParamType.CAPE_ARRAY, New Double() {1, 1, 1}))
        Private m_status As CapeValidationStatus = CapeValidationStatus.CAPE_NOT_VALIDATED
        Private m_lastSummary As String = "Not calculated"
        Public Property ComponentName As String = "Mixer" Implements ICapeIdentification.ComponentName
        Public Property ComponentDescription As String = "Sample CAPE-OPEN mixer" Implements ICapeIdentification.ComponentDescription
        Public Property selectedReport As String = "Summary" Implements ICapeUnitReport.selectedReport
        ''' <summary>
        ''' The value the simulator passes in is dropped by this stub, where a CAPE-OPEN unit keeps
        ''' the simulation context to reach the simulator's services, such as ICapeDiagnostic.
        ''' </summary>
        Public WriteOnly Property simulationContext As Object Implements ICapeUtilities.simulationContext
            Set(ByVal value As Object)
            End Set
        End Property
        Public ReadOnly Property ports As Object Implements ICapeUnit.ports
            Get
                Return m_ports
            End Get
        End Property
        Public ReadOnly Property parameters As Object Implements ICapeParametersHolder.parameters
            Get
                Return m_params
            End Get
        End Property
        Public ReadOnly Property ValStatus As CapeValidationStatus Implements ICapeUnit.ValStatus
            Get
                Return m_status
            End Get
        End Property
        Public ReadOnly Property reports As Object Implements ICapeUnitReport.reports
            Get
                Return New String() {"Summary", "Parameters"}
            End Get
        End Property
        Public Sub ProduceReport(ByRef message As String) Implements ICapeUnitReport.ProduceReport
            If selectedReport = "Parameters" Then
                message = String.Join(vbCrLf, m_params.Items.Select(Function(p) p.ComponentName & " = " & CStr(If(TypeOf p.value Is Array, String.Join(",", CType(p.value, Double())), p.value))))
            Else
                message = m_lastSummary
            End If
        End Sub
        Public Sub initialize() Implements ICapeUnit.initialize, ICapeUtilities.initialize
        End Sub
        Public Sub terminate() Implements ICapeUnit.terminate, ICapeUtilities.terminate
            For Each p In m_ports.Items
                p.Disconnect()
            Next
        End Sub
        ''' <summary>
        ''' This stub opens no window and only returns 0, where a CAPE-OPEN unit's Edit shows the
        ''' unit's own editing interface.
        ''' </summary>
        Public Function edit() As Integer Implements ICapeUtilities.edit
            Return 0
        End Function
        ''' <summary>Every port must be connected and every parameter valid.</summary>
        Public Function validate(ByRef message As String) As Boolean Implements ICapeUnit.validate
            message = ""
            For Each p In m_ports.Items
                If p.connectedObject Is Nothing Then message = "Port " & p.ComponentName & " is not connected"
            Next
            For Each p In m_params.Items
                Dim m As String = ""
                If message = "" AndAlso Not p.Validate(m) Then message = m
            Next
            m_status = If(message = "", CapeValidationStatus.CAPE_VALID, CapeValidationStatus.CAPE_INVALID)
            Return message = ""
        End Function
        ''' <summary>Adds the feeds' flows and enthalpies, takes the lowest feed pressure less the
        ''' pressure drop, and flashes the product at that pressure and enthalpy (PH), or at the
        ''' flow-weighted feed temperature (TP).</summary>
        Public Sub calculate() Implements ICapeUnit.calculate
            Dim total = 0.0, enthalpy = 0.0, tSum = 0.0, pressure = Double.MaxValue
            Dim flows As Double() = Nothing
            For Each p In m_ports.Items.Where(Function(x) x.direction = CapePortDirection.CAPE_INLET)
                Dim mo As ICapeThermoMaterialObject = p.connectedObject
                Dim f As Double = mo.GetProp("totalFlow", "Overall", Nothing, "Mixture", "mole")(0)
                Dim x As Double() = mo.GetProp("fraction", "Overall", Nothing, "Mixture", "mole")
                If flows Is Nothing Then ReDim flows(x.Length - 1)
                For i = 0 To x.Length - 1
                    flows(i) += f * x(i)
                Next
                total += f
                enthalpy += f * mo.GetProp("enthalpy", "Overall", Nothing, "Mixture", "mole")(0)
                tSum += f * mo.GetProp("temperature", "Overall", Nothing, "", "")(0)
                pressure = Math.Min(pressure, mo.GetProp("pressure", "Overall", Nothing, "", "")(0))
            Next
            pressure -= CDbl(m_params.Item("PressureDrop").value)
            Dim product As ICapeThermoMaterialObject = m_ports.Item("Product").connectedObject
            product.SetProp("fraction", "Overall", Nothing, "", "mole", flows.Select(Function(v) v / total).ToArray())
            product.SetProp("totalFlow", "Overall", Nothing, "", "mole", New Double() {total})
            product.SetProp("pressure", "Overall", Nothing, "", "", New Double() {pressure})
            If CStr(m_params.Item("FlashType").value) = "TP" Then
                product.SetProp("temperature", "Overall", Nothing, "", "", New Double() {tSum / total})
                product.CalcEquilibrium("TP", Nothing)
            Else
                product.SetProp("enthalpy", "Overall", Nothing, "", "mole", New Double() {enthalpy / total})
                product.CalcEquilibrium("PH", Nothing)
            End If
            m_lastSummary = "Product: " & total & " mol/s at " & pressure & " Pa"
        End Sub

        ''' <summary>Ports or parameters, by 1-based index or by name.</summary>
        Public Class Collection
            Implements ICapeCollection
            Friend ReadOnly Items As List(Of Object)
            Public Sub New(ByVal ParamArray items() As Object)
                Me.Items = items.ToList()
            End Sub
            Public Function Item(ByVal index As Object) As Object Implements ICapeCollection.Item
                If TypeOf index Is String Then Return Items.Find(Function(o) String.Equals(o.ComponentName, CStr(index), StringComparison.OrdinalIgnoreCase))
                Return Items(CInt(index) - 1)
            End Function
            Public Function Count() As Integer Implements ICapeCollection.Count
                Return Items.Count
            End Function
        End Class

        Public Class Port
            Implements ICapeUnitPort, ICapeIdentification
            Private m_connected As Object
            Public Property ComponentName As String Implements ICapeIdentification.ComponentName
            Public Property ComponentDescription As String = "" Implements ICapeIdentification.ComponentDescription
            Public ReadOnly Property direction As CapePortDirection Implements ICapeUnitPort.direction
            Public Sub New(ByVal name As String, ByVal direction As CapePortDirection)
                ComponentName = name
                Me.direction = direction
            End Sub
            Public ReadOnly Property connectedObject As Object Implements ICapeUnitPort.connectedObject
                Get
                    Return m_connected
                End Get
            End Property
            Public ReadOnly Property portType As CapePortType Implements ICapeUnitPort.portType
                Get
                    Return CapePortType.CAPE_MATERIAL
                End Get
            End Property
            Public Sub Connect(ByVal objectToConnect As Object) Implements ICapeUnitPort.Connect
                If Not TypeOf objectToConnect Is ICapeThermoMaterialObject Then Throw New ArgumentException("A material object is needed")
                m_connected = objectToConnect
            End Sub
            Public Sub Disconnect() Implements ICapeUnitPort.Disconnect
                m_connected = Nothing
            End Sub
        End Class

        ''' <summary>A parameter and its specification; a value of the wrong type is refused.</summary>
        Public Class Parameter
            Implements ICapeParameter, ICapeIdentification, ICapeParameterSpec, ICapeRealParameterSpec, ICapeOptionParameterSpec, ICapeArrayParameterSpec
            Private m_value, m_default As Object
            Private ReadOnly m_lower, m_upper As Double
            Private ReadOnly m_options As String()
            Public Property ComponentName As String Implements ICapeIdentification.ComponentName
            Public Property ComponentDescription As String Implements ICapeIdentification.ComponentDescription
            Public ReadOnly Property Type As CapeParamType Implements ICapeParameterSpec.Type
            Public Sub New(ByVal name As String, ByVal unit As String, ByVal type As CapeParamType, ByVal defaultValue As Object, Optional ByVal lower As Object = Nothing, Optional ByVal upper As Object = Nothing)
                ComponentName = name : ComponentDescription = unit : Me.Type = type
                m_default = defaultValue : m_value = defaultValue
                If TypeOf lower Is String() Then m_options = lower
                If IsNumeric(lower) Then m_lower = lower : m_upper = upper
            End Sub
            Public Property value As Object Implements ICapeParameter.value
                Get
                    Return m_value
                End Get
                Set(ByVal v As Object)
                    If v Is Nothing OrElse (TypeOf v Is Array) <> (Type = CapeParamType.CAPE_ARRAY) Then Throw New ArgumentException("Wrong value type for " & ComponentName)
                    If Type = CapeParamType.CAPE_OPTION AndAlso Not m_options.Contains(CStr(v)) Then Throw New ArgumentException(CStr(v) & " is not an option of " & ComponentName)
                    m_value = v
                End Set
            End Property
            Public ReadOnly Property Specification As Object Implements ICapeParameter.Specification
                Get
                    Return Me
                End Get
            End Property
            Public ReadOnly Property Mode As CapeParamMode Implements ICapeParameter.Mode
                Get
                    Return CapeParamMode.CAPE_INPUT
                End Get
            End Property
            Public Function Validate(ByRef message As String) As Boolean Implements ICapeParameter.Validate
                message = ""
                If (Type = CapeParamType.CAPE_REAL Or Type = CapeParamType.CAPE_INT) AndAlso (CDbl(m_value) < m_lower Or CDbl(m_value) > m_upper) Then
                    message = ComponentName & " must lie between " & m_lower & " and " & m_upper
                End If
                Return message = ""
            End Function
            Public Sub Reset() Implements ICapeParameter.Reset
                m_value = If(TypeOf m_default Is Array, CType(m_default, Array).Clone(), m_default)
            End Sub
            Public ReadOnly Property LowerBound As Double Implements ICapeRealParameterSpec.LowerBound
                Get
                    Return m_lower
                End Get
            End Property
            Public ReadOnly Property UpperBound As Double Implements ICapeRealParameterSpec.UpperBound
                Get
                    Return m_upper
                End Get
            End Property
            Public ReadOnly Property OptionList As Object Implements ICapeOptionParameterSpec.OptionList
                Get
                    Return m_options
                End Get
            End Property
            Public ReadOnly Property Size As Object Implements ICapeArrayParameterSpec.Size
                Get
                    Return New Integer() {CType(m_default, Array).Length}
                End Get
            End Property
        End Class
    End Class
End Namespace

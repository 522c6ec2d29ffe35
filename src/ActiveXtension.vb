Imports CAPEOPEN

''' <summary>
''' The extension unit operation that HYSYS creates. It hosts one CAPE-OPEN unit, created from the
''' ProgID in its variable extensionProgID and wrapped in a Unit93Wrapper, shows the HYSYS streams
''' connected to the unit's ports as MaterialClass objects, solves the unit when HYSYS executes it
''' and serves the configuration dialog. It is also the unit's simulation context, which hands out
''' material templates for the case's fluid packages.
''' </summary>
<System.Runtime.InteropServices.ProgId("ActiveXtender.ActiveXtension")> Public Class ActiveXtension
    Implements HYSYS.IExtnUnitOperation
    Implements ICapeMaterialTemplateSystem

    ''' <summary>
    ''' Set once in Initialize; every variable, trace and feed/product call goes through it.
    ''' </summary>
    Private m_container As HYSYS.ExtnUnitOperationContainer
    ''' <summary>
    ''' Stays Nothing when the unit cannot be created, and Execute then does nothing.
    ''' </summary>
    Private m_unit As Unit93Wrapper
    ''' <summary>Materials connected to ports, and the streams they came from, by port name.</summary>
    Private m_materials As New COMaterials
    ''' <summary>
    ''' Filled by Connect under the portId it was given, compared without case; Execute looks
    ''' materials' streams up here by ConnectedPortName, so each material in m_materials needs an
    ''' entry.
    ''' </summary>
    Private ReadOnly m_portStreams As New Dictionary(Of String, HYSYS.ProcessStream)(StringComparer.OrdinalIgnoreCase)
    ''' <summary>Materials made by templates and Duplicate, terminated with the extension.</summary>
    Private m_createdMaterials As New COMaterials
    ''' <summary>
    ''' Created on the first View and reused afterwards.
    ''' </summary>
    Private m_form As frmConfigureUnit
    ''' <summary>
    ''' Shown in the trace window until UnitValidate first runs.
    ''' </summary>
    Private m_validationMessage As String = "Need to be Validated"
    ''' <summary>
    ''' False until UnitValidate succeeds; Execute stops before Calculate while it is False.
    ''' </summary>
    Private m_isValid As Boolean
    ''' <summary>
    ''' Cleared by FillVariablesMatrix after each refill.
    ''' </summary>
    Public GridChange As Boolean

    '-------------------------------------------------------------------------------
    'HYSYS entry points
    '-------------------------------------------------------------------------------
    Public Sub Initialize(ByVal Container As HYSYS.ExtnUnitOperationContainer, ByVal IsRecalling As Boolean) Implements HYSYS.IExtnUnitOperation.Initialize
        Dim unitObj As Object
        m_container = Container
        ' Stores the host application in shared state for hyUtils.
        hyUtils.hyApplication = Container.SimulationCase.Application
        ' The error handler covers only CreateObject; On Error GoTo 0 below lets later failures in
        ' the wrapper propagate instead of being reported as a missing unit.
        On Error GoTo noUnit
        unitObj = CreateObject(extensionProgID.Value)
        On Error GoTo 0
        m_unit = New Unit93Wrapper
        ' The unit is wrapped and initialized before the context is set, and only then gets this
        ' object as its simulation context, through which it reaches CreateMaterialTemplate.
        m_unit.setUnit(unitObj, COIdentifiers.COVersions.COV100)
        m_unit.Initialize()
        m_unit.simulationContext = Me
        Exit Sub
noUnit:
        ' The error text names the ProgID read from the container variable, so an empty or
        ' mistyped variable shows here.
        hyUtils.HyTraceError(m_container, "The CAPE-OPEN unit " & extensionProgID.Value & " cannot be created", True)
        forwardError("")
    End Sub

    ''' <summary>Validates and calculates the unit, then copies each product material's fluid to its stream.</summary>
    Public Sub Execute(ByVal Forgetting As Boolean) Implements HYSYS.IExtnUnitOperation.Execute
        ' Forgetting True or a missing unit leaves the streams untouched.
        If m_unit Is Nothing Or Forgetting Then Exit Sub
        For Each aMat As MaterialClass In m_materials
            ' Each inlet material is reloaded from its stream before validation, so the unit
            ' validates and calculates on the current feeds.
            If aMat.ConnectedPortDirection = COIdentifiers.INLET_STR Then aMat.SetStream(m_portStreams(aMat.ConnectedPortName))
        Next
        UnitValidate()
        If Not m_isValid Then Exit Sub
        ' A failure in Calculate jumps to calcError; TraceCOError(Nothing) then reads the error
        ' from the unit itself, and no product stream is written.
        On Error GoTo calcError
        m_unit.Calculate()
        On Error GoTo 0
        For Each aMat As MaterialClass In m_materials
            If aMat.ConnectedPortDirection <> COIdentifiers.INLET_STR Then
                ' Every material not on an inlet, outlets included, gives its stream the result of
                ' HyFluid.Duplicate.
                m_portStreams(aMat.ConnectedPortName).Fluid = aMat.HyFluid.Duplicate()
            End If
        Next
        hyUtils.HyTraceMsg(m_container, m_unit.ComponentName & " solved")
        Exit Sub
calcError:
        TraceCOError(Nothing, "Calculate failed: ")
    End Sub

    Public Sub View() Implements HYSYS.IExtnUnitOperation.View
        If m_form Is Nothing Then
            m_form = New frmConfigureUnit
            m_form.parent_Renamed = Me
        End If
        ' Modeless, so View returns while the dialog stays open.
        m_form.Display(m_unit.ComponentName, Utils.FormShowStyle.Modeless)
    End Sub

    Public Sub Terminate() Implements HYSYS.IExtnUnitOperation.Terminate
        ' The order is the dialog first, then the port materials and the template materials, then
        ' the unit.
        If Not m_form Is Nothing Then m_form.kill_Renamed()
        m_form = Nothing
        m_materials.Terminate()
        m_createdMaterials.Terminate()
        If Not m_unit Is Nothing Then m_unit.Terminate()
        m_unit = Nothing
    End Sub

    ''' <summary>Text written to the Notification variable is a message for COGents.</summary>
    Public Sub VariableChanged(ByVal Variable As HYSYS.InternalVariableWrapper) Implements HYSYS.IExtnUnitOperation.VariableChanged
        ' Only the Notification variable is acted on; the exact text "Test" runs the self-test,
        ' and any other text goes to COGents_InterpretNotification.
        If COIdentifiers.sameId(Variable.Tag, "Notification") Then
            Dim msg As String = Variable.Variable.Value
            If msg = "Test" Then
                runMaterialTests()
            Else
                COGents_InterpretNotification(msg, Me)
            End If
        End If
    End Sub

    ''' <summary>
    ''' The material self-test over the first inlet, a second inlet (a duplicate of the first when
    ''' there is one inlet) and the first outlet.
    ''' </summary>
    Private Sub runMaterialTests()
        Dim feeds As New List(Of MaterialClass), product As MaterialClass = Nothing
        For Each aMat As MaterialClass In m_materials
            ' The product is the first material not on an inlet; it stays Nothing when no outlet
            ' is connected.
            If aMat.ConnectedPortDirection = COIdentifiers.INLET_STR Then feeds.Add(aMat) Else If product Is Nothing Then product = aMat
        Next
        If feeds.Count = 0 Then Err.Raise(100, "Unit socket", "The self-test needs a connected inlet")
        ' With one inlet, a duplicate of it serves as the second feed; with three or more, only
        ' the first two are used.
        If feeds.Count = 1 Then feeds.Add(feeds(0).Duplicate())
        Tests.testTMObjects(feeds(0), feeds(1), product, True)
    End Sub

    '-------------------------------------------------------------------------------
    'HYSYS variables
    '-------------------------------------------------------------------------------
    Public ReadOnly Property hContainer() As HYSYS.ExtnUnitOperationContainer
        Get
            Return m_container
        End Get
    End Property

    Public Function findVariable(ByVal name As String) As HYSYS.InternalVariableWrapper
        Return m_container.FindVariable(name)
    End Function

    Public ReadOnly Property EnableLogicals() As HYSYS.InternalRealVariable
        Get
            Return findVariable("EnableLogicals").Variable
        End Get
    End Property

    Public ReadOnly Property extensionProgID() As HYSYS.InternalTextVariable
        Get
            Return findVariable("extensionProgID").Variable
        End Get
    End Property

    ''' <summary>File of the COMThermo vapour model, kept in the extension's variable.</summary>
    Public Property vaporModel() As String
        Get
            ' No field holds this value, so each read and write goes to the container variable.
            Return findVariable("vaporModel").Variable.Value
        End Get
        Set(ByVal value As String)
            findVariable("vaporModel").Variable.Value = value
        End Set
    End Property

    Public Property liquidModel() As String
        Get
            Return findVariable("liquidModel").Variable.Value
        End Get
        Set(ByVal value As String)
            findVariable("liquidModel").Variable.Value = value
        End Set
    End Property

    Public Sub TriggerSolver()
        ' The host decides when the solve happens; the request does not call Execute directly.
        m_container.SolveRequest()
    End Sub

    '-------------------------------------------------------------------------------
    'unit, ports and parameters
    '-------------------------------------------------------------------------------
    Friend ReadOnly Property capeunit() As Unit93Wrapper
        Get
            Return m_unit
        End Get
    End Property

    Public Function ports_count() As Integer
        Return CType(m_unit.ports, ICapeCollection).Count()
    End Function

    ''' <summary>1-based.</summary>
    Public Function ports_item(ByVal index As Integer) As ICapeUnitPort
        ' Indexes run from 1 to ports_count.
        Return CType(m_unit.ports, ICapeCollection).Item(index)
    End Function

    Private Function findPort(ByVal portId As String) As ICapeUnitPort
        For i As Integer = 1 To ports_count()
            If COIdentifiers.sameId(CType(ports_item(i), ICapeIdentification).ComponentName, portId) Then Return ports_item(i)
        Next
        ' Reached only when no port matches, so the function returns no port and raises instead.
        Err.Raise(100, "Unit socket", "The unit has no port " & portId)
    End Function

    ''' <summary>Validates the unit and keeps the message for the trace window and the host's trace.</summary>
    Public Sub UnitValidate()
        Dim message As String = ""
        m_isValid = m_unit.Validate(message)
        ' The stored message becomes "Valid" or the unit's own text, and UpdateTraceWindow later
        ' shows it.
        m_validationMessage = IIf(m_isValid, "Valid", message)
        If Not m_isValid Then hyUtils.HyTraceError(m_container, m_unit.ComponentName & " is not valid: " & message)
    End Sub

    Public Function getParamByName(ByVal name As String) As ICapeParameter
        Dim params As ICapeCollection = m_unit.parameters
        For i As Integer = 1 To params.Count()
            If COIdentifiers.sameId(CType(params.Item(i), ICapeIdentification).ComponentName, name) Then Return params.Item(i)
        Next
        Err.Raise(100, "Unit socket", "The unit has no parameter " & name)
    End Function

    ''' <summary>The text is turned into the parameter's type and set; a listener hears of it.</summary>
    Public Sub PutVariableValue(ByVal name As String, ByVal value As Object)
        Dim param As ICapeParameter = getParamByName(name)
        ' The text is converted to the type the parameter's specification declares before it is
        ' assigned.
        Select Case CType(param.Specification, ICapeParameterSpec).Type
            Case CapeParamType.CAPE_REAL : param.value = CDbl(value)
            Case CapeParamType.CAPE_INT : param.value = CInt(value)
            ' Numeric text counts as true when not zero, so "1" gives True and "0" gives False;
            ' other text such as "True" goes through CBool.
            Case CapeParamType.CAPE_BOOLEAN : param.value = If(IsNumeric(value), CDbl(value) <> 0, CBool(value))
            Case Else : param.value = CStr(value)
        End Select
        If Not m_unit.myMonitoring Is Nothing Then
            ' The change is forwarded only when the unit has a monitoring object.
            COGents_ForwardMonitoring(param, value, m_unit.ComponentName, name, m_unit.myMonitoring)
        End If
    End Sub

    ''' <summary>Resets every parameter; the result lists those that refused.</summary>
    Public Function ResetAllParams() As String
        Dim params As ICapeCollection = m_unit.parameters
        Dim refused As String = ""
        For i As Integer = 1 To params.Count()
            ' A parameter whose Reset fails does not stop the loop; its name and message form one
            ' CRLF-ended line of the result, which is empty when all reset.
            Try
                CType(params.Item(i), ICapeParameter).Reset()
            Catch ex As Exception
                refused &= CType(params.Item(i), ICapeIdentification).ComponentName & ": " & ex.Message & vbCrLf
            End Try
        Next
        Return refused
    End Function

    ''' <summary>An empty name is refused.</summary>
    Public Function setIdentification(ByVal name As String, ByVal description As String) As Boolean
        ' A name that is only blanks counts as empty; the description is taken as given.
        If Len(Trim(name)) = 0 Then Return False
        m_unit.ComponentName = name
        m_unit.ComponentDescription = description
        Return True
    End Function

    Public Sub WriteIdentification(ByVal nameBox As TextBox, ByVal descBox As TextBox)
        nameBox.Text = m_unit.ComponentName
        descBox.Text = m_unit.ComponentDescription
    End Sub

    Public Sub refreshUnitReportsList(ByVal flag As Boolean)
        m_form.cboUnitReports.Items.Clear()
        Dim reports As Object = m_unit.reports
        ' The list is cleared even when the unit has no reports.
        If IsNothing(reports) Then Exit Sub
        For Each r In reports
            m_form.cboUnitReports.Items.Add(r)
        Next
        If m_form.cboUnitReports.SelectedIndex < 0 Then m_form.cboUnitReports.SelectedIndex = 0
    End Sub

    Public Function requestSelectedUnitReport() As String
        Dim message As String = ""
        ' The unit is told which report the combo shows before ProduceReport writes it into
        ' message.
        m_unit.selectedReport = m_form.cboUnitReports.Text
        m_unit.ProduceReport(message)
        Return message
    End Function

    '-------------------------------------------------------------------------------
    'connections and materials
    '-------------------------------------------------------------------------------
    Friend ReadOnly Property materials() As COMaterials
        Get
            Return m_materials
        End Get
    End Property

    ''' <summary>A material on its own copy of the stream's fluid, for port when one is given.</summary>
    Public Function CreateMaterial(ByVal port As Object, ByVal stream As HYSYS.ProcessStream) As Object
        Dim aMat As New MaterialClass
        aMat.init(Me)
        ' The stream is set first; the port name, type and direction follow, and the COMThermo
        ' models from the container variables are applied last.
        aMat.SetStream(stream)
        If Not port Is Nothing Then
            aMat.SetConnectedPortName(CType(port, ICapeIdentification).ComponentName)
            ' port is late bound here, so portType and direction are read through late binding.
            aMat.SetConnectedPortType(portTypeName(port.portType))
            aMat.SetConnectedPortDirection(COIdentifiers.portDirectionName(port.direction))
        End If
        aMat.SetCOMThermoModel(vaporModel, liquidModel)
        Return aMat
    End Function

    Public Sub registerCreatedMatClass(ByVal aMat As Object)
        ' Materials kept here are terminated in Terminate.
        m_createdMaterials.Add(aMat)
    End Sub

    Private Function portTypeName(ByVal t As CapePortType) As String
        ' CAPE_MATERIAL becomes "Material", the text GenerateAttachables checks; any other type
        ' shows its enum member name.
        Return IIf(t = CapePortType.CAPE_MATERIAL, "Material", [Enum].GetName(GetType(CapePortType), t))
    End Function

    ''' <summary>Connects the stream to the port; the stream becomes a feed or product of the unit.</summary>
    Public Sub Connect(ByVal direction As String, ByVal portType As String, ByVal portId As String, ByVal materialName As String)
        Dim port As ICapeUnitPort = findPort(portId)
        Dim stream As HYSYS.ProcessStream = m_container.Flowsheet.Streams.Item(materialName)
        If stream Is Nothing Then Err.Raise(100, "Unit socket", "The flowsheet has no stream " & materialName)
        ' An occupied port is emptied first, which also drops its old material and its stream from
        ' the feed and product lists.
        If Not port.connectedObject Is Nothing Then Disconnect(direction, portType, portId, "")
        Dim aMat As MaterialClass = CreateMaterial(port, stream)
        ' The material is recorded only after port.Connect succeeds.
        port.Connect(aMat)
        m_materials.Add(aMat)
        m_portStreams(portId) = stream
        ' The port's own direction, not the direction argument, decides whether the stream joins
        ' the products or the feeds.
        If port.direction = CapePortDirection.CAPE_OUTLET Then m_container.Products.Add(stream) Else m_container.Feeds.Add(stream)
    End Sub

    Public Sub Disconnect(ByVal direction As String, ByVal portType As String, ByVal portId As String, ByVal materialName As String)
        Dim port As ICapeUnitPort = findPort(portId)
        If port.connectedObject Is Nothing Then Exit Sub
        port.Disconnect()
        dropMaterial(portId)
    End Sub

    Private Sub dropMaterial(ByVal portId As String)
        ' The loop runs backwards from Count to 1 because Remove(i) shifts the later items.
        For i As Integer = m_materials.Count() To 1 Step -1
            Dim aMat As MaterialClass = m_materials.Item(i)
            If COIdentifiers.sameId(aMat.ConnectedPortName, portId) Then
                aMat.Terminate()
                m_materials.Remove(i)
            End If
        Next
        If m_portStreams.ContainsKey(portId) Then
            ' The stream is removed from both lists, since only Connect knew which one it joined.
            m_container.Feeds.Remove(m_portStreams(portId))
            m_container.Products.Remove(m_portStreams(portId))
            m_portStreams.Remove(portId)
        End If
    End Sub

    ''' <summary>Drops the materials whose port is gone or holds another object.</summary>
    Public Sub DisconnectDanglingMaterials()
        ' The keys are copied with ToList because dropMaterial removes entries while the loop
        ' runs.
        For Each portId In m_portStreams.Keys.ToList()
            Dim held As Object = Nothing
            For i As Integer = 1 To ports_count()
                If COIdentifiers.sameId(CType(ports_item(i), ICapeIdentification).ComponentName, portId) Then held = ports_item(i).connectedObject
            Next
            ' held is Nothing when no port has this name or the port holds no object, and only
            ' then is the material dropped.
            If held Is Nothing Then dropMaterial(portId)
        Next
    End Sub

    ''' <summary>The flowsheet's streams that the port can take: not already on the other side.</summary>
    Public Sub GenerateAttachables(ByVal combo As ComboBox, ByVal direction As String, ByVal portType As String)
        combo.Items.Clear()
        If portType <> "Material" Then Exit Sub
        ' For an outlet, streams that are already feeds are left out; for any other direction,
        ' streams that are already products are. Streams already on the same side are still
        ' offered.
        Dim taken As List(Of HYSYS.ProcessStream) = IIf(direction = COIdentifiers.OUTLET_STR, m_container.Feeds, m_container.Products)
        For Each name In m_container.Flowsheet.Streams.Names
            If Not taken.Contains(m_container.Flowsheet.Streams.Item(name)) Then combo.Items.Add(name)
        Next
    End Sub

    ''' <summary>Gives every material the current models, with flashModel for the flash.</summary>
    Public Sub SetCOMThermoModel(ByVal flashModel As String)
        ' Both port materials and template materials receive the models.
        For Each aMat As MaterialClass In m_materials.Cast(Of Object).Concat(m_createdMaterials.Cast(Of Object))
            aMat.SetCOMThermoModel(vaporModel, liquidModel, flashModel)
        Next
    End Sub

    '-------------------------------------------------------------------------------
    'material templates (the unit's simulation context)
    '-------------------------------------------------------------------------------
    Public ReadOnly Property MaterialTemplates() As Object Implements ICapeMaterialTemplateSystem.MaterialTemplates
        Get
            ' One name per distinct fluid package found by fluidPackages.
            Return fluidPackages().Select(Function(fp) fp.name).ToArray()
        End Get
    End Property

    Public Function CreateMaterialTemplate(ByVal materialTemplateName As String) As Object Implements ICapeMaterialTemplateSystem.CreateMaterialTemplate
        Dim template As New CMaterialTemplate
        Dim fp As HYSYS.FluidPackage = fluidPackages().FirstOrDefault(Function(p) COIdentifiers.sameId(p.name, materialTemplateName))
        ' The name is matched with sameId against fluidPackages; no match raises error 100.
        If fp Is Nothing Then Err.Raise(100, "Unit socket", "No fluid package named " & materialTemplateName)
        template.Initialize(fp, Me)
        Return template
    End Function

    Private Function fluidPackages() As List(Of HYSYS.FluidPackage)
        Dim found As New List(Of HYSYS.FluidPackage)
        Dim queue As New Queue(Of HYSYS.Flowsheet)
        queue.Enqueue(m_container.SimulationCase.Flowsheet)
        Do While queue.Count > 0
            ' Breadth-first from the case's main flowsheet through its sub-flowsheets; each
            ' package is listed once, in the order first reached. A sub-flowsheet that also uses
            ' Basis-1 adds nothing.
            Dim flsw = queue.Dequeue()
            If Not found.Contains(flsw.FluidPackage) Then found.Add(flsw.FluidPackage)
            flsw.Flowsheets.ForEach(AddressOf queue.Enqueue)
        Loop
        Return found
    End Function

    '-------------------------------------------------------------------------------
    'dialog grids and trace
    '-------------------------------------------------------------------------------
    Public Sub FillConnectionsMatrix(ByVal grid As DataGridView)
        ' The grid is rebuilt only when the port count has changed; otherwise any edit is
        ' cancelled and the rows are overwritten in place.
        If grid.Rows.Count <> ports_count() Then grid.Rows.Clear() Else grid.CancelEdit()
        For i As Integer = 1 To ports_count()
            Dim port As ICapeUnitPort = ports_item(i)
            Dim material As String = ""
            If Not port.connectedObject Is Nothing Then material = CType(port.connectedObject, ICapeIdentification).ComponentName
            putGridRow(grid, i - 1, CType(port, ICapeIdentification).ComponentName, portTypeName(port.portType), COIdentifiers.portDirectionName(port.direction), material)
        Next
    End Sub

    Public Sub FillVariablesMatrix(ByVal grid As DataGridView, ByVal flag As Boolean)
        Dim params As ICapeCollection = m_unit.parameters
        If grid.Rows.Count <> params.Count() Then grid.Rows.Clear() Else grid.CancelEdit()
        For i As Integer = 1 To params.Count()
            Dim param As ICapeParameter = params.Item(i)
            Dim spec As Object = param.Specification
            Dim lower As String = "", upper As String = "", value As String, message As String = ""
            Dim type As eCapeParamType = CType(spec, ICapeParameterSpec).Type
            ' Bounds are shown only for real and integer parameters; they are read late bound from
            ' spec.
            If type = eCapeParamType.CAPE_REAL Or type = eCapeParamType.CAPE_INT Then
                lower = CStr(spec.LowerBound) : upper = CStr(spec.UpperBound)
            End If
            ' Array values are shown as "[...]".
            value = IIf(type = eCapeParamType.CAPE_ARRAY, "[...]", variantToStrAlways(param.value))
            Dim valid As String = IIf(param.Validate(message), "Valid", message)
            ' A mode such as CAPE_INPUT is shown as INPUT.
            putGridRow(grid, i - 1, CType(param, ICapeIdentification).ComponentName, COIdentifiers.paramTypeName(type),
                          Replace([Enum].GetName(GetType(CapeParamMode), param.Mode), "CAPE_", ""), lower, upper, value, valid)
        Next
        GridChange = False
    End Sub

    ''' <summary>Writes row index, in place when the grid has it, so that a refill with as many rows
    ''' keeps the current cell where it was.</summary>
    Private Shared Sub putGridRow(ByVal grid As DataGridView, ByVal index As Integer, ByVal ParamArray values() As Object)
        If index < grid.Rows.Count Then grid.Rows(index).SetValues(values) Else grid.Rows.Add(values)
    End Sub

    ''' <summary>Each parameter beside the name under which HYSYS logical operations reach it.</summary>
    Public Sub FillAdjustablesMatrix(ByVal grid As DataGridView)
        Dim params As ICapeCollection = m_unit.parameters
        grid.Rows.Clear()
        For i As Integer = 1 To params.Count()
            Dim name As String = CType(params.Item(i), ICapeIdentification).ComponentName
            ' The second column joins unit and parameter names with a dot, for example M-100.dP.
            grid.Rows.Add(name, m_unit.ComponentName & "." & name)
        Next
    End Sub

    Public Sub UpdateTraceWindow(ByVal txt As TextBox, ByVal changed As Boolean)
        ' Validation is repeated only when changed is True; otherwise the last stored result is
        ' shown.
        If changed Then UnitValidate()
        txt.Text = m_validationMessage
        txt.BackColor = IIf(m_isValid, Color.LightGreen, Color.Red)
    End Sub

    Public Sub GenerateBooleanList(ByVal combo As ComboBox)
        combo.Items.Clear()
        combo.Items.Add("True")
        combo.Items.Add("False")
    End Sub

    Public Sub OptionListToCombo(ByVal combo As ComboBox, ByVal optionList As Object)
        FormUtils.putComboFromArray(combo, optionList)
    End Sub

    ''' <summary>Writes the CAPE-OPEN error of coObject (the unit when Nothing) to the trace.</summary>
    Public Sub TraceCOError(ByVal coObject As Object, ByVal msg As String)
        ' Err.Description is read first, so this must be called while the failing call's error is
        ' still set. An ECapeUser description, from coObject or else the unit, replaces it.
        Dim text As String = msg & Err.Description
        If coObject Is Nothing And Not m_unit Is Nothing Then coObject = m_unit.getUnit()
        If TypeOf coObject Is ECapeUser Then text = msg & CType(coObject, ECapeUser).description
        hyUtils.HyTraceError(m_container, text)
        ' The dialog's trace box receives the same text when the dialog exists.
        If Not m_form Is Nothing Then m_form.txtTrace.Text = text
    End Sub

End Class

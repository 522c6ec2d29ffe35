' Exposes a HYSYS fluid, tied to a process stream, as a CAPE-OPEN thermo material object, and also
' answers the CAPE-OPEN error interfaces for the errors it records. SetStream or SetFluid must run
' first: they attach the fluid and cache its name, component names and phase count, which later
' calls read. GetProp, SetProp, CalcProp and CalcEquilibrium check their arguments against the
' name lists built by the constructor, turn them into a PropQualif through prepareGetSetParams,
' and pass it with an HYcallbacks bundle to the property's COProperty token or to the COMThermo
' client. Most failures are written to the shared CapeErrorCO object under the method name set by
' StartMethod, and the ECape* members read back from that object. init must supply the parent
' before tracing, duplication or any call that builds callbacks.
Option Strict Off
Option Explicit On

Imports System.Windows.Forms
Imports CapeError.CapeErrorCO
Imports CAPEOPEN
Imports HYSYS

<System.Runtime.InteropServices.ProgId("ActiveXtender.MaterialClass")> Partial Public Class MaterialClass
    Implements ICapeThermoMaterialObject, ICapeIdentification, ECapeRoot, ECapeUser, ECapeUnknown, ECapeImplementation, ECapeNoImpl, ECapeLimitedImpl, ECapeData, ECapeLicenceError
    Implements ECapeBadArgument, ECapeInvalidArgument, ECapeComputation, ECapeFailedInitialisation, ECapeSolvingError, ECapeInvalidOperation, ECapeBadInvOrder, ECapePersistence, ECapeIllegalAccess, ECapePersistenceSystemError, ECapePersistenceNotFound
    '===================================================================================================================
    '    CapeOpen Interface(s) to be implemented
    '===================================================================================================================
    '   ICAPE_Thermo_MaterialObject
    '   ICAPE_Identification
    '===================================================================================================================

    Public Shared instances As Integer = 0

    ''' <summary>
    ''' Copy of the shared counter taken in the constructor before it is incremented, so the first
    ''' instance gets 0, the second 1, and so on.
    ''' </summary>
    Private instanceNum As Integer
    '===================================================================================================================
    'External References
    '===================================================================================================================

    'Privates declarations

    Const E_NOTIMPL As Integer = &H80004001
    ''' <summary>
    ''' Length of the ImplementedProps list, set once in initializePropsList; PropCheck scans only
    ''' this many entries of the standard list.
    ''' </summary>
    Private m_numProps As Integer        'Number of thermo properties
    ''' <summary>
    ''' Constant names that isCapeOpenConst accepts and that getCompConstFromHy has a case for;
    ''' filled in initializePropsList.
    ''' </summary>
    Private m_ImplementedConsts As Collection  'Implemented Constants
    ''' <summary>
    ''' Set by init and needed before TraceError, TraceMsg, setHYcallbacks or Duplicate, which read
    ''' its hContainer or call registerCreatedMatClass on it.
    ''' </summary>
    Private m_parent As ActiveXtension
    ''' <summary>
    ''' The single error object for this instance: every setCOError call writes to it, and the
    ''' ECapeUser, ECapeRoot, ECapeBadArgument and related members read their answers back from it.
    ''' </summary>
    Private m_error As CapeError.CapeErrorCO

    Private m_PetroFrac As PetroFrac

    Private m_phaseIDs As Object
    Private CalcType As String


    ''' <summary>
    ''' Source of the extra property ids that AvailableProps appends and PropCheck searches;
    ''' Duplicate gives the new object a copy from ExtnMaterialClass.Duplicate.
    ''' </summary>
    Private m_extendedMaterial As ExtnMaterialClass
    Private m_petroProps As ExtnMaterialClass
    Private m_nonImplementedProps As Collection
    ''' <summary>
    ''' Constant names accepted as CAPE-OPEN constants but answered with ECapeNoImpl by
    ''' GetComponentConstant; created in otherConsts.
    ''' </summary>
    Private m_nonImplementedConsts As Collection

    ''' <summary>
    ''' Starts as the fluid's name in SetFluid and is overwritten by the ComponentName setter.
    ''' </summary>
    Private m_name As String
    ''' <summary>
    ''' Port name, type and direction are stored by the Friend setters below and only read back
    ''' through the matching read-only properties.
    ''' </summary>
    Private m_ConnectedPortName As String
    Private m_ConnectedPortDirection As String
    Private m_ConnectedPortType As String
    Private m_description As String
    ''' <summary>
    ''' Component and phase counts are refreshed only by SetFluid with a non-Nothing fluid.
    ''' </summary>
    Private m_numcomps As Integer
    Private m_numPhases As Integer
    ''' <summary>
    ''' Holds the component names in the fluid's own component order, so findPosition on this array
    ''' yields the index the fluid uses for per-component vectors.
    ''' </summary>
    Private m_compIds() As String   'Array to store the Capeopen ids for components
    ''' <summary>
    ''' Client used for COMThermo property calls and model changes; Duplicate copies its state into
    ''' the new object's client, and Terminate releases it.
    ''' </summary>
    Private m_COTHclient As COThClient
    ''' <summary>
    ''' The fluid all reads, writes and flashes act on; it may differ from the stream's own fluid
    ''' when SetStream received or made another one.
    ''' </summary>
    Private m_fluid As HYSYS.Fluid

    ''' <summary>
    ''' Stream whose name the ComponentName setter changes; it is also handed to property tokens
    ''' through setHYcallbacks.
    ''' </summary>
    Private m_doNotUseStream As HYSYS.ProcessStream
    ''' <summary>
    ''' Helper that performs the direct COMThermo calculation in getCOMThermoProp.
    ''' </summary>
    Dim m_utHy3 As New UtilsHy3

    ''' <summary>
    ''' Names passed to StartMethod; m_methodName then becomes the operation text of any error
    ''' recorded while that method runs.
    ''' </summary>
    Private Const CALC_EQUILIBRIUM As String = "CalcEquilibrium"
    Private Const GET_PROP As String = "GetProp"
    Private Const SET_PROP As String = "SetProp"
    Private Const CALC_PROP As String = "CalcProp"
    Private m_methodName As String

    ''' <summary>
    ''' Gives the error object's ECapeBadArgument view, so a handler can read back the position just
    ''' stored with setArgumentPosition when building its message.
    ''' </summary>
    Private Function ArgError() As ECapeBadArgument
        ArgError = m_error
    End Function
    ''' <summary>
    ''' Only GetProp, SetProp, CalcProp and CalcEquilibrium call this; other methods that report
    ''' with m_methodName use whatever name the last of those left behind.
    ''' </summary>
    Private Sub StartMethod(ByRef methodName As String)
        '
        ' Sets the name of the current method.
        '
        m_methodName = methodName
    End Sub

    ''' <summary>
    ''' Called only on the success paths of CalcEquilibrium, CalcProp and SetProp, so after an error
    ''' m_methodName still names the failing method.
    ''' </summary>
    Private Sub EndMethod()
        '
        ' Sets the method name to an empty string, to signal none is active
        '
        m_methodName = ""
    End Sub
    ''' <summary>
    ''' Lets another MaterialClass instance reach this object's fluid, as Duplicate and
    ''' CreateMaterialObject do.
    ''' </summary>
    Friend ReadOnly Property HyFluid() As HYSYS.Fluid
        Get
            HyFluid = m_fluid
        End Get
    End Property
    ''' <summary>
    ''' Rebuilt from COProperties on every access rather than cached; it is the standard list used
    ''' by GetPropList, AvailableProps, isCapeOpenProp and PropCheck.
    ''' </summary>
    Public ReadOnly Property ImplementedProps() As Object
        Get
            ImplementedProps = COProperties.ImplementedCOProperties(COProperty.COargGroup.coag_constProp, True)
        End Get
    End Property

    Public ReadOnly Property name() As String
        Get
            name = m_name
        End Get
    End Property
    Public ReadOnly Property ConnectedPortName() As String
        Get
            ConnectedPortName = m_ConnectedPortName
        End Get
    End Property
    Public ReadOnly Property ConnectedPortType() As String
        Get
            ConnectedPortType = m_ConnectedPortType
        End Get
    End Property
    Public ReadOnly Property ConnectedPortDirection() As String
        Get
            ConnectedPortDirection = m_ConnectedPortDirection
        End Get
    End Property
    Public ReadOnly Property numComponents() As Integer
        Get
            numComponents = m_numcomps
        End Get
    End Property

    ''' <summary>
    ''' Returns the cached array itself, not a new one, so a caller writing into it changes
    ''' m_compIds for this object too.
    ''' </summary>
    Public ReadOnly Property componentIds() As String()
        Get
            componentIds = m_compIds
        End Get
    End Property

    ''' <summary>
    ''' Same array as componentIds: the fluid's component names serve as both CAPE-OPEN ids and
    ''' names.
    ''' </summary>
    Public ReadOnly Property componentNames() As String()
        Get
            componentNames = m_compIds
        End Get
    End Property

    Friend Property extendedMaterial() As ExtnMaterialClass
        Get
            extendedMaterial = m_extendedMaterial
        End Get
        Set(ByVal value As ExtnMaterialClass)
            m_extendedMaterial = value
        End Set
    End Property


    '===================================================================================================================
    '   Implement Identification Interface to establish standardized identification of the CAPE-OPEN component.
    '   Mandatory Interface
    '===================================================================================================================
    Public Property ComponentDescription() As String Implements ICapeIdentification.ComponentDescription
        Get
            ComponentDescription = m_description
        End Get
        Set(ByVal Value As String)
            m_description = Value

        End Set
    End Property

    ''' <summary>
    ''' The setter also renames m_doNotUseStream, so it needs SetStream to have run first; Duplicate
    ''' sets it only after copyFluidProps has attached a stream.
    ''' </summary>
    Public Property ComponentName() As String Implements ICapeIdentification.ComponentName
        Get
            ' m_name starts as the fluid's name and the setter writes it.
            ComponentName = m_name
        End Get
        Set(ByVal Value As String)
            m_name = Value
            m_doNotUseStream.name = Value
        End Set

    End Property


    ''' <summary>
    ''' CAPE-OPEN ids are the fluid component names cached by SetFluid.
    ''' </summary>
    Private ReadOnly Property ICapeThermoMaterialObject_ComponentIds() As Object Implements ICapeThermoMaterialObject.ComponentIds
        Get
            ICapeThermoMaterialObject_ComponentIds = componentIds
        End Get
    End Property

    ''' <summary>
    ''' Returns the CAPE-OPEN names of the phases now present in the fluid, or Nothing when none of
    ''' them has a recognised type; a failure is recorded under the operation name phaseIds.
    ''' </summary>
    Public ReadOnly Property PhaseIds() As Object Implements ICapeThermoMaterialObject.PhaseIds
        Get
            Dim phaseRefs() As Object
            On Error GoTo errorhandler
            PhaseIds = getCOPhaseNames(phaseRefs)

            Exit Property

errorhandler:
            setCOError("phaseIds")
        End Get

    End Property

    '===================================================================================================================
    ' Implement User Interface that update error messages
    '   Mandatory Interface
    '===================================================================================================================
    Private ReadOnly Property getECapeUser() As ECapeUser
        Get
            getECapeUser = m_error
        End Get
    End Property

    ''' <summary>
    ''' These ECape* members all read from m_error, so after any method of this class records an
    ''' error, a client querying this object for error details sees that error.
    ''' </summary>
    Private ReadOnly Property name1() As String Implements ECapeRoot.name
        Get
            name1 = CType(m_error, ECapeRoot).name
        End Get
    End Property

    Public ReadOnly Property code() As Integer Implements ECapeUser.code
        Get
            code = getECapeUser.code
        End Get
    End Property

    Public ReadOnly Property description() As String Implements ECapeUser.description
        Get
            description = getECapeUser.description
        End Get
    End Property

    Public ReadOnly Property interfaceName() As String Implements ECapeUser.interfaceName
        Get
            interfaceName = getECapeUser.interfaceName
        End Get
    End Property

    Public ReadOnly Property moreInfo() As String Implements ECapeUser.moreInfo
        Get
            moreInfo = getECapeUser.moreInfo
        End Get
    End Property

    Public ReadOnly Property operation() As String Implements ECapeUser.operation
        Get
            operation = getECapeUser.operation
        End Get
    End Property

    Public ReadOnly Property scope() As String Implements ECapeUser.scope
        Get
            scope = getECapeUser.scope
        End Get
    End Property
    ''' <summary>
    ''' The 1-based position of the rejected argument in the failing method's signature, e.g. 5 for
    ''' the basis in GetProp or 2 for the component ids in GetComponentConstant.
    ''' </summary>
    Public ReadOnly Property position() As Short Implements ECapeBadArgument.position
        Get
            position = CType(m_error, ECapeBadArgument).position
        End Get
    End Property
    Public ReadOnly Property requestedOperation() As String Implements ECapeBadInvOrder.requestedOperation
        Get
            requestedOperation = CType(m_error, ECapeBadInvOrder).requestedOperation
        End Get
    End Property
    Public ReadOnly Property itemName() As String Implements ECapePersistenceNotFound.itemName
        Get
            itemName = CType(m_error, ECapePersistenceNotFound).itemName
        End Get
    End Property

    ''' <summary>
    ''' Used both for this object's client and, in Duplicate, to reach the target's client.
    ''' </summary>
    Friend Function getCOTHclient() As COThClient
        getCOTHclient = m_COTHclient
    End Function


    ' Si strm es un proceso-stream, m_doNotUseStream = strm
    Friend Sub SetStream(ByRef strm As HYSYS.ProcessStream, Optional ByRef newFluid As HYSYS.Fluid = Nothing)
        ' Stores the stream first so SetFluid and later callbacks can use it; when no fluid is
        ' passed the one from strm.DuplicateFluid() is taken, and because newFluid is ByRef the
        ' caller's variable receives that fluid as well.
        m_doNotUseStream = strm
        If newFluid Is Nothing Then
            newFluid = strm.DuplicateFluid()
        End If

        SetFluid(newFluid)
    End Sub

    ''' <summary>
    ''' Port details are only stored here; nothing in this class uses them in calculations.
    ''' </summary>
    Friend Sub SetConnectedPortName(ByRef portName As String)

        m_ConnectedPortName = portName

    End Sub
    Friend Sub SetConnectedPortType(ByRef portType As String)

        m_ConnectedPortType = portType

    End Sub
    Friend Sub SetConnectedPortDirection(ByRef portDir As String)

        m_ConnectedPortDirection = portDir

    End Sub
    ''' <summary>
    ''' Binds the fluid and rebuilds the cached name, counts and component id array in fluid order,
    ''' e.g. a fluid with components A, B, C gives m_compIds = {A, B, C}. A fluid with no components
    ''' gives an empty array. Passing Nothing clears only m_name, leaving the counts and ids of the
    ''' previous fluid in place.
    ''' </summary>
    Friend Sub SetFluid(ByRef fld As Object)
        m_fluid = fld
        If Not m_fluid Is Nothing Then

            m_name = m_fluid.name
            m_numcomps = m_fluid.Components.Count
            m_numPhases = m_fluid.FluidPhases.Count

            Dim currentComp As HYSYS.Component
            ReDim m_compIds(m_numcomps - 1)
            Dim i As Integer
            For i = 0 To m_numcomps - 1
                currentComp = m_fluid.Components.Item(i)
                m_compIds(i) = currentComp.name
            Next
        Else
            m_name = Nothing
        End If

    End Sub
    ''' <summary>
    ''' The error object is created under its own handler so its failure gives a distinct message;
    ''' every other setup step runs under the second handler. initializePropsList comes last because
    ''' it fills the name collections the validity checks read.
    ''' </summary>
    Private Sub Class_Initialize_Renamed()
        On Error GoTo vierror
        m_error = New CapeError.CapeErrorCO

        On Error GoTo errorhandler


        m_COTHclient = New COThClient
        ' Makes ICapeThermoMaterialObject the interface name reported by default for errors this
        ' object records.
        m_error.m_defaultInterface = "ICapeThermoMaterialObject"
        m_extendedMaterial = New ExtnMaterialClass
        m_petroProps = New ExtnMaterialClass
        initializePropsList()

        Exit Sub
errorhandler:
        MsgBox("ERROR_UNEXPECTED in Material Class constructor")
        Exit Sub
vierror:
        MsgBox("Missing file CapeError.dll" & "Please contact support@cape-vendor.example. ")
    End Sub


    ''' <summary>
    ''' Each construction runs the setup and then takes the next number from the shared instance
    ''' counter.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        Class_Initialize_Renamed()
        instanceNum = instances
        instances += 1
    End Sub

    ''' <summary>
    ''' otherProps and otherConsts must run here because isNonImplementedConst, isCapeOpenConst and
    ''' GetComponentConstant iterate the collections they create.
    ''' </summary>
    Private Sub initializePropsList()
        ' Counts entries from the array bounds, e.g. bounds 0 to 24 give 25.
        m_numProps = UBound(ImplementedProps) - LBound(ImplementedProps) + 1
        otherProps()

        m_ImplementedConsts = New Collection
        With m_ImplementedConsts
            .Add("iupacName")
            .Add("molecularWeight")
            .Add("casRegistryNumber")
            .Add("structureFormula")
            .Add("chemicalFormula")
            .Add("normalBoilingPoint")
            .Add("liquidDensityAt25C")
            .Add("standardFormationEnthalpyGas")
            .Add("criticalTemperature")
            .Add("criticalPressure")
            .Add("criticalVolume")
            .Add("acentricFactor")
            .Add("criticalDensity")
            .Add("CriticalCompressibilityFactor")
            .Add("DipoleMoment")
            .Add("GyrationRadius")
            .Add("liquidVolumeAt25C")
        End With
        otherConsts()
    End Sub

    ''' <summary>
    ''' Required before any call that traces, builds callbacks or duplicates, since those
    ''' dereference m_parent.
    ''' </summary>
    Friend Sub init(ByRef parent As Object)
        m_parent = parent
    End Sub

    ''' <summary>
    ''' Trace output goes to the parent's container, so init must have been called.
    ''' </summary>
    Friend Sub TraceError(ByVal msg As String, Optional ByRef appendErrDesc As Object = Nothing)
        hyUtils.HyTraceError(m_parent.hContainer, msg, appendErrDesc)
    End Sub

    Friend Sub TraceMsg(ByVal msg As String)
        hyUtils.HyTraceMsg(m_parent.hContainer, msg)

    End Sub

    ''' <summary>
    ''' Writes at slot i and advances i, so repeated calls fill consecutive slots: starting at i =
    ''' 0, two calls fill slots 0 and 1 and leave i = 2.
    ''' </summary>
    Friend Sub AddString(ByRef safearray As Object, ByRef str_Renamed As String, ByRef i As Integer)
        safearray(i) = str_Renamed
        i = i + 1
    End Sub

    Private Sub Class_Terminate_Renamed()
        m_COTHclient = Nothing
        m_parent = Nothing
        m_fluid = Nothing
        m_extendedMaterial = Nothing
        m_petroProps = Nothing
        m_nonImplementedProps = Nothing
        m_nonImplementedConsts = Nothing
        m_PetroFrac = Nothing

    End Sub

    ''' <summary>
    ''' Appends the extended ids after the standard list, e.g. 25 standard and 3 extended ids give
    ''' 28 entries with the extended ones at 25 to 27; with no extended properties the standard list
    ''' is returned at its own size.
    ''' </summary>
    Public Function AvailableProps() As Object Implements ICapeThermoMaterialObject.AvailableProps
        Dim props() As String = ImplementedProps
        Dim n_std_props As Integer = UBound(ImplementedProps) - LBound(ImplementedProps) + 1
        ReDim Preserve props(n_std_props - 1 + m_extendedMaterial.numProps)
        Dim i As Integer

        For i = 0 To m_extendedMaterial.numProps - 1
            props(i + n_std_props) = m_extendedMaterial.propIDs(i)
        Next

        AvailableProps = props
    End Function

    ''' <summary>
    ''' Validates the optional property list, then runs the flash named by flashType on the fluid.
    ''' Nothing for props skips the name checks, which CalcProp relies on when it forces a TP flash.
    ''' </summary>
    Public Sub CalcEquilibrium(ByVal flashType As String, ByVal props As Object) Implements ICapeThermoMaterialObject.CalcEquilibrium
        Dim str As String
        Dim errDesc As String

        StartMethod(CALC_EQUILIBRIUM)


        ' Nothing has VarType vbObject, so only a non-Nothing props value is checked as a list of
        ' names.
        If VarType(props) <> vbObject Then ' If it's not a scalar var

            Dim i0, i1, i As Integer

            ' 8200 is vbArray + vbString, so props must be a string array; its bounds come back in
            ' i0 and i1.
            If Not CheckSAFEARRAY(props, 8200, i0, i1, Nothing) Then ' If i0 or i1 is undefined
                m_error.setArgumentPosition(2)
                GoTo argError
            End If

            ' The first name without a COProperty token stops with ECapeNoImpl; a name that has a
            ' token but is not in the implemented list is rejected as argument 2.
            For i = i0 To i1
                str = props(i)

                If isNonImplementedProp(str) Then
                    GoTo NoImplHandler
                ElseIf Not isCapeOpenProp(str) Then
                    m_error.setArgumentPosition(2)
                    GoTo errorhandler
                End If


            Next
        End If
        Dim status As FlashStatus_enum


        ' Flash types are matched with case-sensitive string comparison: TP, TVF, PVF and PH run
        ' the matching fluid flash, TH is reported as not implemented, and anything else,
        ' including tp, is rejected as argument 1.
        If flashType = "TP" Then
            status = m_fluid.TPFlash()

        ElseIf flashType = "TVF" Then
            status = m_fluid.TVFlash()
        ElseIf flashType = "PVF" Then
            status = m_fluid.PVFlash
        ElseIf flashType = "PH" Then
            status = m_fluid.PHFlash
        ElseIf flashType = "TH" Then
            GoTo noTP
        Else
            m_error.setArgumentPosition(1)
            GoTo argError
        End If
        ' Any status other than fsOK goes to the flash handler, which reports a solving error.
        If status <> FlashStatus_enum.fsOK Then
            GoTo flashHandler
        End If
        EndMethod()

        Exit Sub

errorhandler:
        errDesc = "Wrong argument in position: " & ArgError().position
        setCOError(CALC_EQUILIBRIUM, errDesc, eCapeErrorInterfaceHR_tag.ECapeInvalidArgumentHR)

        Exit Sub
NoImplHandler:
        errDesc = "Property " + str + " has not been yet implemented"

        setCOError(CALC_EQUILIBRIUM, errDesc, eCapeErrorInterfaceHR_tag.ECapeNoImplHR)
        Exit Sub
argError:
        errDesc = "Wrong argument in position: " & ArgError().position
        setCOError(CALC_EQUILIBRIUM, errDesc, eCapeErrorInterfaceHR_tag.ECapeInvalidArgumentHR)
        Exit Sub
noTP:
        errDesc = "Flash type " + flashType + " has not been yet implemented"
        setCOError(CALC_EQUILIBRIUM, errDesc, eCapeErrorInterfaceHR_tag.ECapeNoImplHR)
        Exit Sub

flashHandler:

        ' Pressure, temperature and vapour-fraction failures get their own descriptions; every
        ' status reaching here is reported as ECapeSolvingError.
        If status = FlashStatus_enum.fsPressNotFound Then
            errDesc = "Pressure could not be calculated"
        ElseIf status = FlashStatus_enum.fsTempNotFound Then
            errDesc = "Temperature could not be calculated"
        ElseIf status = FlashStatus_enum.fsVFNotFound Then
            errDesc = "Vapor Fraction could not be calculated"
        Else
            setCOError(CALC_EQUILIBRIUM, "Flash could not be solved", eCapeErrorInterfaceHR_tag.ECapeSolvingErrorHR)
        End If
        setCOError(CALC_EQUILIBRIUM, errDesc, eCapeErrorInterfaceHR_tag.ECapeSolvingErrorHR)
    End Sub

    ''' <summary>
    ''' Checks that props and phases are string arrays of known properties and supported phases,
    ''' then flashes the fluid at TP if it is stale and both temperature and pressure are known; it
    ''' does not compute or store property values itself.
    ''' </summary>
    Public Sub CalcProp(ByVal props As Object, ByVal phases As Object, ByVal CalcType As String) Implements ICapeThermoMaterialObject.CalcProp
        StartMethod(CALC_PROP)


        ' Tracks which argument is under check, 1 for props and then 2 for phases, so the shared
        ' handler reports the right position.
        Dim varError As Short = 1

        Dim errDesc As String
        Dim propName As String
        Dim phaseName As String

        If VarType(props) <> vbObject AndAlso Not CheckVARIANT(props) Then
            GoTo normalHandler
        End If

        Dim i0, i1, i As Integer

        If Not CheckSAFEARRAY(props, 8200, i0, i1, Nothing) Then ' If i0 or i1 is undefined
            GoTo normalHandler
        End If

        ' Same name rules as CalcEquilibrium: no token gives ECapeNoImpl, a token outside the
        ' implemented list gives ECapeInvalidArgument at position 1.
        For i = i0 To i1        'Standard Checks
            propName = props(i)
            If isNonImplementedProp(propName) Then
                GoTo NoImplHandler
            ElseIf Not isCapeOpenProp(propName) Then
                GoTo propName_HR
            End If


        Next i
        varError = 2

        If VarType(phases) = vbObject OrElse CheckVARIANT(phases) Then

            If CheckSAFEARRAY(phases, 8200, i0, i1, Nothing) Then
                For i = i0 To i1
                    phaseName = phases(i)

                    ' An unsupported phase is reported as ECapeLimitedImpl rather than as a bad
                    ' argument.
                    If Not isCapePhase(phaseName) Then
                        GoTo NoPhaseHandler
                    End If
                Next i
            Else
                GoTo normalHandler
            End If
        Else
            GoTo normalHandler
        End If

        ' The flash goes through CalcEquilibrium with Nothing so no property names are rechecked;
        ' that call sets and clears m_methodName itself and records its own error if the flash
        ' fails.
        If Not m_fluid.IsUpToDate AndAlso (m_fluid.Temperature.IsKnown And m_fluid.Pressure.IsKnown) Then
            On Error GoTo 0

            CalcEquilibrium("TP", Nothing)

        End If
        EndMethod()
        Exit Sub

normalHandler:
        On Error GoTo 0
        m_error.setArgumentPosition(varError)
        errDesc = "Phases and Props args should be arrays of strings"
        setCOError(m_methodName, errDesc, eCapeErrorInterfaceHR_tag.ECapeInvalidArgumentHR)
        Exit Sub
propName_HR:
        On Error GoTo 0


        m_error.setArgumentPosition(1)
        errDesc = "Property name " & propName & " is not a CAPE-OPEN property"
        setCOError(m_methodName, errDesc, eCapeErrorInterfaceHR_tag.ECapeInvalidArgumentHR)
        Exit Sub

NoImplHandler:
        errDesc = "Property " + propName + " has not been yet implemented"
        setCOError(m_methodName, errDesc, eCapeErrorInterfaceHR_tag.ECapeNoImplHR)

        Exit Sub

NoPhaseHandler:
        On Error GoTo 0


        errDesc = "Phase " + phaseName & " is not supported"
        setCOError(m_methodName, errDesc, eCapeErrorInterfaceHR_tag.ECapeLimitedImplHR)

        Exit Sub

    End Sub


    ''' <summary>
    ''' Builds a full duplicate, then calls Erase on the fluid attached to the copy, giving a new
    ''' object with the same components and setup for the caller to fill.
    ''' </summary>
    Public Function CreateMaterialObject() As Object Implements ICapeThermoMaterialObject.CreateMaterialObject

        Dim anotherMat As MaterialClass = Duplicate()
        anotherMat.HyFluid.Erase()

        CreateMaterialObject = anotherMat

    End Function

    ''' <summary>
    ''' The target gets this object's stream together with a fluid from source.HyFluid.Duplicate();
    ''' SetStream then runs SetFluid, so the target's cached names and ids match that fluid.
    ''' </summary>
    Private Sub copyFluidProps(ByRef target As MaterialClass, ByRef source As MaterialClass)
        Dim f As HYSYS.Fluid
        f = source.HyFluid.Duplicate()
        target.SetStream(m_doNotUseStream, f)


    End Sub
    ''' <summary>
    ''' Order matters: the copy is registered and given the parent before anything that traces or
    ''' builds callbacks, and it gets a stream through copyFluidProps before the ComponentName
    ''' setter, which renames that stream. The COTH client state is copied last, once the target is
    ''' fully set up.
    ''' </summary>
    Public Function Duplicate() As Object Implements ICapeThermoMaterialObject.Duplicate
        Dim duplicateMat As MaterialClass
        duplicateMat = New MaterialClass
        m_parent.registerCreatedMatClass(duplicateMat)
        duplicateMat.init(m_parent)

        Dim extnMaterial As ExtnMaterialClass = m_extendedMaterial.Duplicate()

        Me.copyFluidProps(duplicateMat, Me)
        CType(duplicateMat, ICapeIdentification).ComponentName = m_name
        CType(duplicateMat, ICapeIdentification).ComponentDescription = m_description
        duplicateMat.extendedMaterial = extnMaterial

        getCOTHclient().copyToTarget(duplicateMat.getCOTHclient(), duplicateMat)

        Duplicate = duplicateMat

    End Function

    Public Function GetIndependentVar(ByVal IndVars As Object) As Object Implements ICapeThermoMaterialObject.GetIndependentVar

    End Function

    Public Sub SetIndependentVar(ByVal IndVars As Object, ByVal values As Object) Implements ICapeThermoMaterialObject.SetIndependentVar

    End Sub

    ''' <summary>
    ''' A single name is wrapped into an array by SASetProp, and Nothing erases the whole fluid.
    ''' Otherwise, for every name, the matching variable is erased for Vapor, Liquid and Overall, so
    ''' two names give six lookups.
    ''' </summary>
    Public Sub RemoveResults(ByVal props As Object) Implements ICapeThermoMaterialObject.RemoveResults
        Dim phases(2) As String
        On Error GoTo errHandler
        phases(0) = "Vapor"
        phases(1) = "Liquid"
        phases(2) = "Overall"


        If VarType(props) = VariantType.String Then
            props = SASetProp(props)
        End If
        If IsNothing(props) Then
            m_fluid.Erase()
            Exit Sub
        End If

        Dim propQualif As PropQualif

        Dim HYtoken As COProperty

        For i As Integer = LBound(props) To UBound(props)

            For j As Integer = LBound(phases) To UBound(phases)

                propQualif = COProperties.loadPropQualifCO(props(i), phases(j), Nothing, "mole", Nothing, False)
                HYtoken = propQualif.COproperty_Renamed

                If Not HYtoken Is Nothing Then
                    ' A phase or variable that cannot be resolved is skipped silently; the general
                    ' handler is restored straight after.
                    On Error Resume Next
                    Dim hyVar As Object = Nothing

                    hyVar = HYtoken.getHyVariable(setHYcallbacks(phases(j)), propQualif)

                    If Not hyVar Is Nothing Then
                        hyVar.Erase()
                    End If
                    On Error GoTo errHandler
                End If
            Next j
        Next i

        Exit Sub
errHandler:
        On Error GoTo 0
        setCOError("RemoveResults", "Unexpected error removing results.")


    End Sub

    Public Function ValidityCheck(ByVal props As Object) As Object Implements ICapeThermoMaterialObject.ValidityCheck

    End Function

    ''' <summary>
    ''' Every request is reported as ECapeNoImpl, and the function value stays Nothing.
    ''' </summary>
    Public Function GetUniversalConstant(ByVal props As Object) As Object Implements ICapeThermoMaterialObject.GetUniversalConstant
        setCOError("GetUniversalConstant", "Method not implemented", eCapeErrorInterfaceHR_tag.ECapeNoImplHR)

    End Function


    Public Function GetNumComponents() As Integer Implements ICapeThermoMaterialObject.GetNumComponents
        GetNumComponents = numComponents
    End Function


    ' Devuelve los nombres CAPE-OPEN de las fases presentes en HYSYS, junto con las referencias a esas fases
    Private Function getCOPhaseNames(ByRef phaseRefs() As Object) As Object
        ' Walks the fluid's phases in order and builds parallel arrays of CAPE-OPEN names and
        ' phase objects. For example vapour, liquid, liquid gives {Vapor, Liquid, Liquid2}. Both
        ' arrays grow before a phase's type is known, so if the last phase has an unlisted type
        ' they keep one trailing unfilled slot.
        Dim i As Integer
        Dim phase As HYSYS.FluidPhase
        Dim phases As HYSYS.FluidPhases = m_fluid.FluidPhases
        Dim phaseNames() As String
        Dim liquid1, liquid2 As Boolean

        'Get phases present in hysys
        For Each phase In phases

            ' tentative number of phases
            ReDim Preserve phaseNames(i)
            ReDim Preserve phaseRefs(i)

            Select Case phase.PhaseType
                Case PhaseType_enum.ptVapourPhase
                    phaseNames(i) = "Vapor"
                    phaseRefs(i) = phase
                    i = i + 1
                Case PhaseType_enum.ptLiquidPhase
                    ' The first liquid-type phase is named Liquid and any later one Liquid2; a
                    ' phase typed ptLiquid2Phase is always named Liquid2. Duplicates only show a
                    ' message box and are still added.
                    If liquid1 Then
                        If liquid2 Then
                            MsgBox("You have a BIG problem with fluid phases." & vbCrLf & _
                            "Potential conflict spotted.")
                        End If
                        liquid2 = True
                        phaseNames(i) = "Liquid2"
                    Else
                        liquid1 = True
                        phaseNames(i) = "Liquid"

                    End If
                    phaseRefs(i) = phase
                    i = i + 1
                Case PhaseType_enum.ptLiquid2Phase
                    If liquid2 Then
                        MsgBox("You have a BIG problem with fluid phases." & vbCrLf & _
                        "Potential conflict spotted.")
                    End If
                    phaseNames(i) = "Liquid2"
                    ' I set here liquid2 because we wont know this phase being unstable 
                    ' when we fill this CO phase array
                    liquid2 = True
                    phaseRefs(i) = phase
                    i = i + 1
                Case PhaseType_enum.ptSolidPhase
                    phaseNames(i) = "Solid"
                    phaseRefs(i) = phase
                    i = i + 1


            End Select
        Next
        ' Nothing rather than an empty array when no phase was recognised; getPhase guards its
        ' loop with varLength for this case.
        If i = 0 Then
            getCOPhaseNames = Nothing

        Else

            getCOPhaseNames = phaseNames
        End If
    End Function

    Public Function GetPropList() As Object Implements ICapeThermoMaterialObject.GetPropList
        GetPropList = ImplementedProps


    End Function

    ''' <summary>
    ''' Returns constants grouped by property: for two properties and three components the result
    ''' has six slots, the first property in slots 0 to 2 and the second in 3 to 5. Nothing for
    ''' compIds means every fluid component. Every id must match a fluid component and every name
    ''' must be a known, implemented constant, or the call records an error and returns nothing.
    ''' </summary>
    Private Function ICapeThermoMaterialObject_GetComponentConstant(ByVal props As Object, ByVal compIds As Object) As Object Implements ICapeThermoMaterialObject.GetComponentConstant
        Dim obtRes() As Object
        Dim i, j, k As Integer
        Dim propName As String
        Dim errDesc As String
        ' Se pide toda la lista
        If IsNothing(compIds) Then
            compIds = componentIds
        End If

        Dim n_ids As Integer = varLength(compIds, Nothing) ' Number of components


        Dim n_props As Object = varLength(props, Nothing)
        Dim i0, i1 As Integer
        ' 8200 is vbArray + vbString, so props must be a string array; i0 is used to index it from
        ' its own lower bound.
        If CheckSAFEARRAY(props, 8200, i0, i1, Nothing) Then ' is it an array ?

            ReDim obtRes(n_props * n_ids - 1)

            Dim hyComp As HYSYS.Component() ' the big array filled with the components, if formally correct
            Dim outProp As Object
            ' Every id must match a fluid component. Otherwise nothing is returned and argument 2
            ' is reported.
            If checkCompIds(compIds, hyComp) Then
                For i = 0 To n_props - 1

                    propName = props(i + i0)
                    If Not isCapeOpenConst(propName) Then GoTo NameError

                    If isNonImplementedConst(propName) Then GoTo NoImplHandler ' These results must be asked per component

                    ' Start of this property's block, i * n_ids, e.g. the second property with
                    ' three components starts at slot 3.
                    outProp = i * n_ids - k 'result(outProp++) fills the result array

                    For j = 0 To n_ids - 1

                        ' CAS numbers are looked up by id through the fluid component's IDNumber;
                        ' an id with no number turns the whole call into a component error at
                        ' argument 2.
                        If COIdentifiers.CapeId(propName) = CapeId("casRegistryNumber") Then
                            obtRes(outProp) = compId_To_CASno(compIds(j))

                            If obtRes(outProp) = Nothing Then GoTo NumError
                        Else
                            obtRes(outProp) = getCompConstFromHy(propName, hyComp(j))
                        End If
                        outProp = outProp + 1

                    Next
                Next
                ICapeThermoMaterialObject_GetComponentConstant = obtRes
            Else
                GoTo NumError
            End If
        Else
            GoTo NameError
        End If
        Exit Function

NumError:
        On Error GoTo 0
        m_error.setArgumentPosition(2)
        errDesc = "Some of the components are not valid"
        setCOError(m_methodName, errDesc, eCapeErrorInterfaceHR_tag.ECapeInvalidArgumentHR)

        Exit Function


NameError:
        On Error GoTo 0
        m_error.setArgumentPosition(1)
        errDesc = "Property name " & propName & " is not a CAPE-OPEN property"
        setCOError(m_methodName, errDesc, eCapeErrorInterfaceHR_tag.ECapeInvalidArgumentHR)
        Exit Function
NoImplHandler:
        On Error GoTo 0
        errDesc = "Property " + propName + " has not been yet implemented"
        setCOError(CALC_EQUILIBRIUM, errDesc, eCapeErrorInterfaceHR_tag.ECapeNoImplHR)
        Exit Function
    End Function

    ''' <summary>
    ''' Matches ids to fluid components ignoring case and returns Nothing when none matches.
    ''' </summary>
    Private Function compId_To_hyComp(ByVal findCompId As String, ByRef fluid As Object) As HYSYS.Component
        Dim h As Object
        Dim fluidComps As Components = fluid.Components
        Dim compH As HYSYS.Component
        For h = 0 To fluidComps.Count - 1
            compH = fluidComps.Item(h)
            If UCase(findCompId) = UCase(compH.name) Then
                compId_To_hyComp = compH
                Exit For
            End If
        Next
    End Function
    Private Function compIds_To_CASnos(ByRef compIds As Object, ByRef outCasnos As Object) As Boolean
        compIds_To_CASnos = True
        Dim i As Short
        ReDim outCasnos(UBound(compIds))

        For i = LBound(compIds) To UBound(compIds)

            outCasnos(i) = compId_To_CASno(compIds(i))
            If outCasnos(i) = Nothing Then
                compIds_To_CASnos = False
                Exit Function
            End If
        Next

    End Function
    ''' <summary>
    ''' Returns Nothing when the id matches no fluid component; GetComponentConstant checks for
    ''' that.
    ''' </summary>
    Private Function compId_To_CASno(ByRef CompId As Object) As String
        Dim C As HYSYS.Component
        C = compId_To_hyComp(CompId, m_fluid)
        If Not C Is Nothing Then

            compId_To_CASno = hyUtils.getCASNumberFromHysysID(C.IDNumber)
        End If

    End Function
    ''' <summary>
    ''' Bundles what property tokens need: the parent container, the phase object from getPhase (the
    ''' fluid for Overall, Nothing for an absent phase), the fluid and the stream.
    ''' </summary>
    Friend Function setHYcallbacks(ByRef phaseName As String) As hyUtils.HYcallbacks
        setHYcallbacks.container = m_parent.hContainer
        setHYcallbacks.fluidPhase = getPhase(phaseName, m_fluid)
        setHYcallbacks.fluid = m_fluid
        setHYcallbacks.doNotUseStream = m_doNotUseStream
    End Function

    ''' <summary>
    ''' Overall returns the fluid itself. Other names are matched against the present phases:
    ''' VaporLiquid maps to the Liquid phase when there is one and otherwise to Liquid2, and
    ''' LiquidLiquid maps to Liquid2. With phases {Vapor, Liquid2}, VaporLiquid returns the Liquid2
    ''' phase object. No match or any runtime error gives Nothing.
    ''' </summary>
    Friend Function getPhase(ByRef phaseName As String, ByRef fluid As HYSYS.Fluid) As Object
        Dim rPhases() As Object
        Dim thermalMode As String
        On Error GoTo errH
        If COIdentifiers.sameId(phaseName, "Overall") Then
            Return fluid
        End If

        Dim phases As Object = getCOPhaseNames(rPhases)
        Dim i As Integer

        If contains(phases, "Liquid") Then
            thermalMode = "Liquid"
        Else

            thermalMode = "Liquid2"
        End If

        If varLength(phases, Nothing) > 0 Then

            For i = LBound(phases) To UBound(phases)

                If COIdentifiers.sameId(phaseName, phases(i)) Then  '"Overall", no pasa por aqui
                    Return rPhases(i)
                ElseIf COIdentifiers.sameId(phaseName, "VaporLiquid") Then
                    If COIdentifiers.sameId(phases(i), thermalMode) Then
                        Return rPhases(i)
                    End If
                ElseIf COIdentifiers.sameId(phaseName, "LiquidLiquid") Then
                    If COIdentifiers.sameId(phases(i), "Liquid2") Then
                        Return rPhases(i)
                    End If
                End If
            Next
        End If

        Exit Function
errH:
        Return Nothing

    End Function
    ''' <summary>
    ''' Upper-cases the first letter and lower-cases the rest, e.g. liquid becomes Liquid and VAPOR
    ''' becomes Vapor; strings of one character or less are left as they are.
    ''' </summary>
    Private Sub firstCap(ByRef cadena As String)

        If Len(cadena) > 1 Then

            cadena = UCase(Mid(cadena, 1, 1)) & LCase(Mid(cadena, 2))

        End If

    End Sub
    ' property may be returned modified - handle this
    Private Function prepareGetSetParams(ByRef property_Renamed As String, ByRef phase As String, _
                                    ByRef CalcType As String, ByRef basis As String, ByRef compIds As Object, ByRef isSetting As Boolean) As PropQualif
        ' The ByRef arguments change the caller's values: an empty phase becomes Overall, the
        ' basis is lower-cased, and CalcType and phase get firstCap. An empty basis is sent to the
        ' qualifier as mole while the caller's basis stays empty, which GetProp relies on in
        ' BasisApplies.
        If phase = vbNullString Then 'It is forbidden to pass nothing
            phase = "Overall"
        End If

        basis = LCase(basis)
        ' no se pide ninguna base, se saca la propiedad en la base por defecto de cape-open para
        ' esa propiedad base-free

        firstCap(CalcType) ' First letter capital
        firstCap(phase)    ' First letter capital

        If basis = vbNullString Then 'It is forbidden to pas nothing

            prepareGetSetParams = COProperties.loadPropQualifCO(property_Renamed, phase, CalcType, "mole", compIds, isSetting)


        Else
            prepareGetSetParams = COProperties.loadPropQualifCO(property_Renamed, phase, CalcType, basis, compIds, isSetting)

        End If
        ' Gives the qualifier every fluid component id, so tokens can place a partial component
        ' list within the full vector.
        prepareGetSetParams.allCompids = m_compIds

    End Function

    ''' <summary>
    ''' True only when hyUtils.isHYSYS31 returns True and the fluid package uses COMThermo;
    ''' otherwise the function returns its default False.
    ''' </summary>
    Friend Function exposesCOMThermoProps() As Boolean


        If hyUtils.isHYSYS31() Then
            If hyUtils.fluidPackUsesCOMThermo(m_fluid.FluidPackage) Then

                Return True
            End If
        End If
    End Function

    ''' <summary>
    ''' Needs the phase's mole fraction first; if that read fails the error is reported as a bad
    ''' call order. It then tries a direct COMThermo calculation, falls back to the liquid/vapour
    ''' combination for kvalues and logKvalues, and otherwise asks the COTH client for the property.
    ''' </summary>
    Friend Function getCOMThermoProp(ByRef qual As PropQualif) As Object
        Dim resultArray() As Object
        On Error GoTo logPitos


        Dim vapFrac As Object
        ' Reading the fraction through GetPropCore reuses the normal Get path, so an unset
        ' fraction raises and lands in the bad-order handler.
        vapFrac = GetPropCore(COProperties.loadPropQualifCO("fraction", qual.phases, Nothing, "mole", Nothing, False))
        On Error GoTo errHandler1

        '  Variables to process the call to COMThermoPropertyCalculation
        Dim comThPropName As String
        Dim idx As Integer
        Dim hyPhase As HYSYS.PhaseTypeModel_enum
        Dim COthermoProps As Object
        Dim COthermoPropsMultiplier As Object

        If exposesCOMThermoProps() Then
            hyPhase = COMTh2Hy.CO2HYphase(CStr(qual.phases))
            ' An empty mapped name means the property package has no counterpart, reported as
            ' ECapeLimitedImpl.
            comThPropName = getCOTHclient().CO2COTHpropName(CStr(SAGetProp(qual.PropNames)))
            If Len(comThPropName) = 0 Then
                GoTo cleverError
            End If

            getCOMThermoProp = m_utHy3.COMThermoPropertyCalculation(m_fluid.FluidPackage.PropertyPackage, getTdegK(), getPkPa(), vapFrac, hyPhase, comThPropName)
            If Not IsNothing(getCOMThermoProp) Then
                getCOMThermoProp = CType(qual.COproperty_Renamed, COProperty).HY2COfull(qual, getCOMThermoProp, vapFrac, setHYcallbacks(CStr(qual.phases)))
            End If
        End If
        If Not IsNothing(getCOMThermoProp) Then
            Exit Function
        End If
        On Error GoTo 0

        'comprobar si no es kvalues o logkvalues
        '
        ' Cálculo especial con COMThermo:
        '       Propiedad : Kvalue y logKvalue
        '       Se piden las fugacidades de la fase liquida y de la fase vapor
        '       y se hace la division ||| la resta
        '
        If qual.PropNames = "kvalues" Or qual.PropNames = "logKvalues" Then

            ' These assignments change the caller's qualifier, which ends with phases set to
            ' Vapor; each side's own phase fraction is passed with its call.
            qual.phases = "Liquid"
            COthermoPropsMultiplier = getCOTHclient.getCOMThermoProp(qual, getTdegK(), getPkPa(), vapFrac, setHYcallbacks(CStr(qual.phases)))

            qual.phases = "Vapor"
            vapFrac = GetPropCore(COProperties.loadPropQualifCO("fraction", qual.phases, Nothing, "mole", Nothing, False))

            COthermoProps = getCOTHclient.getCOMThermoProp(qual, getTdegK(), getPkPa(), vapFrac, setHYcallbacks(CStr(qual.phases)))


            If qual.PropNames = "kvalues" Then
                ' kvalues divide the liquid result by the vapour result per component and
                ' logKvalues subtract them, e.g. 2.0 and 0.5 give 4.0 for kvalues and 1.5 for
                ' logKvalues.
                For idx = 0 To UBound(COthermoPropsMultiplier)
                    ReDim Preserve resultArray(idx)
                    resultArray(idx) = COthermoPropsMultiplier(idx) / COthermoProps(idx)

                Next idx
            Else
                For idx = 0 To UBound(COthermoProps)
                    ReDim Preserve resultArray(idx)
                    resultArray(idx) = COthermoPropsMultiplier(idx) - COthermoProps(idx)

                Next idx
            End If

            getCOMThermoProp = resultArray
            Exit Function
        End If


        getCOMThermoProp = getCOTHclient.getCOMThermoProp(qual, getTdegK, getPkPa, vapFrac, setHYcallbacks(CStr(qual.phases)))

        Exit Function

cleverError:
        m_error.setRequestedOperation(m_methodName)
        setCOError(m_methodName, "Cannot calculate " + COIdentifiers.propQualifToStrAlways(qual) + " because the property is not available in the stream's property package", eCapeErrorInterfaceHR_tag.ECapeLimitedImplHR)
        Exit Function
logPitos:

        m_error.setRequestedOperation(m_methodName)
        setCOError(m_methodName, "Cannot calculate property " & COIdentifiers.propQualifToStrAlways(qual) _
                        + " because the phase fraction has not been set", eCapeErrorInterfaceHR_tag.ECapeBadInvOrderHR)

        Exit Function
errHandler1:
        popUpError(100, "UNEXPECTED_ERROR calculating a COMThermo property", Nothing)

    End Function

    ''' <summary>
    ''' Adds 273.15 to the fluid's temperature value, e.g. 25 gives 298.15, the temperature passed
    ''' on to COMThermo calls.
    ''' </summary>
    Friend Function getTdegK() As Double
        getTdegK = m_fluid.TemperatureValue + 273.15

    End Function
    ''' <summary>
    ''' Passes the fluid's pressure value through unchanged.
    ''' </summary>
    Friend Function getPkPa() As Double

        getPkPa = m_fluid.PressureValue
    End Function

    ''' <summary>
    ''' Normalises the arguments, checks in turn CalcType (position 4), basis existence and fit
    ''' (position 5), property name (position 1) and phase, then uses one of three routes:
    ''' COMThermo-group properties go to getCOMThermoProp, Pure requests of scalar-vector properties
    ''' use the per-component loop, and everything else goes to GetPropCore.
    ''' </summary>
    Private Function GetProp(ByVal property_Renamed As String, ByVal phase As String, _
                            ByVal compIds As Object, ByVal CalcType As String, ByVal basis As String) As Object Implements ICapeThermoMaterialObject.GetProp
        Dim i As Integer
        Dim obtRes As Object  'results according to CO way of doing things
        Dim gvHY As Object 'HYSYS-form results
        Dim moleF As Object
        Dim aux As Object
        Dim auxVal As Object
        Dim hyCompVector() As HYSYS.Component
        Dim k1, k2 As Integer
        Dim compNpos As Short
        Dim errDesc As String

        Dim isSetting As Boolean = False

        Dim qual As PropQualif

        StartMethod(GET_PROP)

        On Error GoTo genericError

        qual = prepareGetSetParams(property_Renamed, phase, CalcType, basis, compIds, isSetting)

        Dim HYtoken As COProperty = qual.COproperty_Renamed

        ' Let's switch to check if CalcType exists and so on
        If isCapeCalcType(CalcType) Then
            If isCapeBasis(basis) Then
                ' Verification that basis applies to propname
                If BasisApplies(CStr(qual.PropNames), basis) Then

                    ' The name checks run only when no COProperty token was found for the name.
                    If qual.COproperty_Renamed Is Nothing Then ' First, we prove if it is a cape-open property known by this class
                        If Not isCapeOpenProp(qual.PropNames) Then GoTo propName_HR
                        If isNonImplementedProp(qual.PropNames) Then GoTo NonImplementedHR
                    End If
                    If isCapePhase(CStr(qual.phases)) Then
                        If HYtoken.belongsTo(COProperty.COargGroup.coag_COMThermo) Then
                            On Error GoTo 0

                            GetProp = getCOMThermoProp(qual)

                            Exit Function
                        ElseIf COIdentifiers.sameId(CalcType, "Pure") And COIdentifiers.sameId(HYtoken.argGroup, COProperty.COargGroup.coag_scalarvector) Then
                            ' Special treatment for pure properties with component Id's in some of the arguments

                            On Error GoTo PureComp_HR


                            ' For each requested component the fluid's composition is set to that
                            ' component alone, flashed at TP and read; the original fractions are
                            ' restored and the fluid re-flashed afterwards. With fluid order {A,
                            ' B, C} and request {C, A}, the unit entry goes to slot 2 and then
                            ' slot 0, and the results come back in request order.
                            If IsNothing(compIds) Then
                                compIds = componentIds
                            End If
                            ' With this sentence i avoid putting compIds = componentIds in every CO from which GetProp is called

                            If checkCompIds(compIds, hyCompVector) Then

                                moleF = m_fluid.MolarFractions.Values

                                k1 = LBound(compIds)
                                k2 = UBound(compIds)

                                ' Upper bound k2, so with a zero lower bound there is one slot per
                                ' requested component.
                                ReDim obtRes(k2)

                                ReDim aux(UBound(componentIds))

                                For i = k1 To k2

                                    ' Each pass starts from a fresh copy of the empty full-length
                                    ' vector, so only the current component's slot is set.
                                    auxVal = aux.Clone()

                                    ' Position of the component in the fluid (because of the order of the arguments of the props...)
                                    compNpos = findPosition(componentIds, compIds(i))
                                    auxVal(compNpos) = 1

                                    ' HYSYS manipulation of flash and fraction vector
                                    m_fluid.MolarFractions.SetValues(auxVal)

                                    ' Expected flash for thermic mode
                                    If m_fluid.TPFlash <> 0 Or getPhase(phase, m_fluid) Is Nothing Then
                                        ' A failed flash or a missing phase for one pure component
                                        ' ends the call, but only after the original composition
                                        ' has been restored and the fluid re-flashed.
                                        GoTo passFwdHs
                                    End If

                                    ' Perform property calculation
                                    gvHY = GetPropCore(qual)


                                    ' Fill obtRes
                                    obtRes(i) = gvHY(0)

                                Next

                                ' Make the vector fractions worth the same as before the calculus.
                                m_fluid.MolarFractions.SetValues(moleF)
                                m_fluid.TPFlash()


                                GetProp = obtRes

                                Exit Function
                            End If
                        Else
                            obtRes = GetPropCore(qual)


                            GetProp = obtRes
                            Exit Function

                        End If
                        ' Reached only when the pure-component route rejects the component ids,
                        ' which are argument 3 of GetProp.
                        On Error GoTo 0
                        m_error.setArgumentPosition(3)

                        errDesc = "Some of the components are not valid"
                        setCOError(m_methodName, errDesc, eCapeErrorInterfaceHR_tag.ECapeInvalidArgumentHR)
                    Else

                        On Error GoTo 0
                        errDesc = "Phase " & qual.phases & " is not supported"
                        setCOError(m_methodName, errDesc, eCapeErrorInterfaceHR_tag.ECapeLimitedImplHR)

                    End If
                Else


                    On Error GoTo 0


                    m_error.setArgumentPosition(5)

                    errDesc = "Basis " & basis & " does not apply for " & qual.PropNames
                    setCOError(m_methodName, errDesc, eCapeErrorInterfaceHR_tag.ECapeInvalidArgumentHR)
                End If
            Else
                On Error GoTo 0

                m_error.setArgumentPosition(5)
                errDesc = "Basis " + basis + " does not exist"

                setCOError(m_methodName, errDesc, eCapeErrorInterfaceHR_tag.ECapeInvalidArgumentHR)
            End If
        Else
            On Error GoTo 0
            m_error.setArgumentPosition(4)
            errDesc = "Calculation Type " + CalcType + " does not exist"
            setCOError(m_methodName, errDesc, eCapeErrorInterfaceHR_tag.ECapeInvalidArgumentHR)
        End If

        Exit Function

NonImplementedHR:
        On Error GoTo 0
        errDesc = "Property " + qual.PropNames + " has not been yet implemented"
        setCOError(m_methodName, errDesc, eCapeErrorInterfaceHR_tag.ECapeLimitedImplHR)

        Exit Function
propName_HR:
        On Error GoTo 0
        m_error.setArgumentPosition(1)
        errDesc = "Wrong argument in position (" & ArgError().position & "). Property name is not a CAPE-OPEN property"
        setCOError(m_methodName, errDesc, eCapeErrorInterfaceHR_tag.ECapeInvalidArgumentHR)

        Exit Function
' Any runtime error outside the pure loop is reported as ECapeUnknown with the runtime message.
genericError:
        setCOError(m_methodName, Err.Description, eCapeErrorInterfaceHR_tag.ECapeUnknownHR)
        Exit Function
' Errors inside the pure loop restore the original composition and re-flash before reporting, so
' the fluid is not left with a single-component composition.
PureComp_HR:
        m_fluid.MolarFractions.SetValues(moleF)
        m_fluid.TPFlash()
        On Error GoTo 0

        setCOError(m_methodName, "Internal Error: " & Err.Description, eCapeErrorInterfaceHR_tag.ECapeUnknownHR)

        Exit Function
passFwdHs:
        m_fluid.MolarFractions.SetValues(moleF)
        m_fluid.TPFlash()

        On Error GoTo 0
        errDesc = compIds(i) & " is not present in phase " & phase

        setCOError(m_methodName, errDesc, eCapeErrorInterfaceHR_tag.ECapeLimitedImplHR)
        Exit Function

    End Function


    ''' <summary>
    ''' Core read used by GetProp and getCOMThermoProp: checks that the phase exists, reads through
    ''' GetPropPM, cuts array results down to the requested components when qual.compIds is set,
    ''' wraps the result as an array and rejects it if any entry is empty.
    ''' </summary>
    Friend Function GetPropCore(ByRef qual As PropQualif) As Object
        On Error GoTo errHandler

        Dim HYcallback As hyUtils.HYcallbacks
        Dim obtRes As Object

        Dim errDesc As String


        Dim COprop As COProperty = qual.COproperty_Renamed

        HYcallback = setHYcallbacks(CStr(qual.phases))


        If COprop.checkPhase(qual, HYcallback, m_fluid) Then

            If COprop.HYvalueIsArray(qual) Then
                obtRes = GetPropPM(HYcallback, qual)

                ' Nothing has VarType vbObject, so subsetting happens only when a result came back
                ' and compIds were given.
                If VarType(obtRes) <> vbObject And VarType(qual.compIds) <> vbObject Then
                    obtRes = getForSomeComps(obtRes, HYcallback, qual.compIds)
                End If
            Else
                obtRes = GetPropPM(HYcallback, qual)
            End If

            obtRes = SASetProp(obtRes)

            If checkValuesOK(obtRes) Then
                GetPropCore = obtRes
            Else
                On Error GoTo 0

                errDesc = "Values for property " & propQualifToStrAlways(qual) & " are not available"
                setCOError(m_methodName, errDesc, eCapeErrorInterfaceHR_tag.ECapeUnknownHR)
                Exit Function
            End If

        Else


            On Error GoTo 0
            errDesc = "fluid does not have the phase " & qual.phases

            setCOError(m_methodName, errDesc, eCapeErrorInterfaceHR_tag.ECapeUnknownHR)

            Exit Function
        End If

        Exit Function
        ' *********** *********** ************* 
errHandler:
        ' A zero error number is raised as code 200 with context; a real runtime error is passed
        ' on through forwardError.
        If Err.Number = 0 Then
            raiseError(200, "ERROR IN GETPROP. " + Err.Description, Nothing)
        Else


            forwardError("")

            ' *********** *********** ************* 
        End If

    End Function

    ''' <summary>
    ''' Accepts only a Double array (vbArray + vbDouble) with no HYSYS empty-value entry, e.g. {1.2,
    ''' 3.4} passes and {1.2, HEmpty} or Nothing fails. SetProp uses the same test on incoming
    ''' values.
    ''' </summary>
    Private Function checkValuesOK(ByRef val_Renamed As Object) As Boolean
        checkValuesOK = False

        If IsNothing(val_Renamed) = False And VarType(val_Renamed) = VariantType.Array + VariantType.Double Then
            Dim i As Integer

            ' Loop to look for empty values in 'val' array

            For i = LBound(val_Renamed) To UBound(val_Renamed)
                If val_Renamed(i) = HYSYS.EmptyValue_enum.HEmpty Then
                    Exit Function
                End If
            Next
            checkValuesOK = True
        End If

    End Function


    ''' <summary>
    ''' Picks requested components out of a full vector by their fluid positions, e.g. all values
    ''' {10, 20, 30} for {A, B, C} and a request for {C, A} give {30, 10}; any unknown id returns
    ''' Nothing.
    ''' </summary>
    Friend Function getForSomeComps(ByRef allProps As Object, ByRef hyphase As hyUtils.HYcallbacks, _
                                        ByRef findIds As Object) As Object
        Dim j As Object
        Dim someProps(UBound(findIds)) As Double
        For j = LBound(findIds) To UBound(findIds)

            Dim i As Short = findPosition(m_compIds, findIds(j))
            If i < 0 Then Return Nothing

            someProps(j) = allProps(i)
        Next
        getForSomeComps = someProps
    End Function

    ''' <summary>
    ''' Reads through the property's token and then applies the get-side basis conversion, which
    ''' changes only mass-basis phaseFraction.
    ''' </summary>
    Private Function GetPropPM(ByRef hyphase As hyUtils.HYcallbacks, ByRef q As PropQualif) As Object
        GetPropPM = Nothing

        'Obtains all the properties in molar Basis respect all the substances of the fraction, for some TP conditions and phase
        Dim HYtoken As COProperty = q.COproperty_Renamed

        'Gets property values from stream only

        GetPropPM = HYtoken.getValue(hyphase, q)
        handleConversions(q, HYtoken, GetPropPM, False)

    End Function


    ''' <summary>
    ''' Derivative names are reduced to their root first; the answer is True when COProperties has
    ''' no token for that name.
    ''' </summary>
    Friend Function isNonImplementedProp(ByVal propName As String) As Boolean

        If COIdentifiers.isDerivative(propName) Then
            Dim root As String = COIdentifiers.getRootProperty(propName)
            propName = root
        End If


        Return COProperties.FindCOProperty(propName) Is Nothing
    End Function

    ''' <summary>
    ''' True when the root name is in the implemented list. Otherwise it is True when no token
    ''' exists, so callers can go on to report ECapeNoImpl, and False when a token exists but the
    ''' name is not in the implemented list.
    ''' </summary>
    Friend Function isCapeOpenProp(ByVal propName As String) As Boolean
        Dim prop As Object
        isCapeOpenProp = True

        If COIdentifiers.isDerivative(propName) Then
            Dim root As String = COIdentifiers.getRootProperty(propName)
            propName = root
        End If

        For Each prop In ImplementedProps
            If COIdentifiers.sameId(propName, prop) Then
                Exit Function
            End If
        Next prop

        If Not Me.isNonImplementedProp(propName) Then
            isCapeOpenProp = False
        End If
    End Function


    ''' <summary>
    ''' Compared with COIdentifiers.sameId, the same comparison every name check here uses.
    ''' </summary>
    Friend Function isNonImplementedConst(ByVal Constname As String) As Boolean
        Dim const1 As Object

        For Each const1 In m_nonImplementedConsts
            If COIdentifiers.sameId(Constname, const1) Then
                Return True
            End If
        Next const1

        Return False
    End Function

    ''' <summary>
    ''' True when a basis is given and the property accepts a mole basis, or when no basis is given
    ''' and it does not; e.g. a basis-accepting property with an empty basis fails.
    ''' </summary>
    Friend Function BasisApplies(ByRef propName As String, ByRef basis As String) As Boolean
        Return COIdentifiers.acceptsMoleBasis(propName) = (Len(basis) <> 0)
    End Function

    ''' <summary>
    ''' Accepts names from both the implemented and the non-implemented constant lists, so callers
    ''' must check isNonImplementedConst separately to answer ECapeNoImpl.
    ''' </summary>
    Friend Function isCapeOpenConst(ByVal Constname As String) As Boolean
        Dim const1 As Object
        isCapeOpenConst = True
        If isNonImplementedConst(Constname) Then Exit Function
        For Each const1 In m_ImplementedConsts
            If COIdentifiers.sameId(Constname, const1) Then
                Exit Function
            End If
        Next const1

        isCapeOpenConst = False
    End Function


    '=========================================================================================================================
    '       Capeopen identifiers of phases, properties, constants... and reported
    '
    '=========================================================================================================================
    Friend Sub otherConsts()

        'physical properties
        m_phaseIDs = New Object(2) {}
        m_phaseIDs(0) = "Vapor"
        m_phaseIDs(1) = "Liquid"
        m_phaseIDs(2) = "VaporLiquid"

        ' Set of properties mathematically identified not implemented yet, so not reported
        m_nonImplementedConsts = New Collection
        ' isCapeOpenConst accepts these names, and GetComponentConstant answers them with
        ' ECapeNoImpl instead of a bad-argument error.
        With m_nonImplementedConsts
            .Add("Parachor")
            .Add("associationParameter")
            .Add("diffusionVolume")
            .Add("diffusionCoefficient")
            .Add("vanderwaalsVolume")
            .Add("vanderwaalsArea")
            .Add("energyLennardJones")
            .Add("lengthLennardJones")
            .Add("heatOfVaporizationAtNormalBoilingPoint")
            .Add("normalFreezingPoint")
            .Add("heatOfFusionAtNormalFreezingPoint")
            .Add("idealGasGibbsFreeEnergyOfFormationAt25C")
            .Add("idealGasEnthalpyOfFormationAt25C")
            .Add("standardFormationEnthalpySolid")
            .Add("standardFormationEnthalpyLiquid")
            .Add("standardFreeFormationEnthalpySolid")
            .Add("standardFreeFormationEnthalpyLiquid")
            .Add("standardFreeFormationEnthalpyGas")
            .Add("standardEntropySolid")
            .Add("standardEntropyLiquid")
            .Add("standardEntropyGas")
            .Add("triplePointTemperature")
            .Add("triplePointPressure")

        End With

    End Sub
    Friend Sub otherProps()
        ' Set of properties mathematically identified not implemented yet, so not reported
        m_nonImplementedProps = New Collection
        With m_nonImplementedProps
            .Add("vaporPressure")
            .Add("sublimationPressure")
            .Add("meltingPressure")
            .Add("glassTransitionTemperature")
            .Add("glassTransitionPressure")
            .Add("solidSolidPhaseTransitionTemperature")
            .Add("virialCoefficient")
            .Add("expansivity")
            .Add("jouleThomsonCoefficient")
            .Add("heatOfVaporization")
            .Add("heatOfSublimation")
            .Add("heatOfFusion")
            .Add("heatOfSolidSolidPhaseTransition")
            .Add("volumeChangeUponVaporization")
            .Add("volumeChangeUponSublimation")
            .Add("volumeChangeUponMelting")
            .Add("volumeChangeUponSolidSolidPhaseTransition")
            .Add("idealGasHeatCapacity")
            .Add("idealGasEnthalpy")
            .Add("excessEnthalpy")
            .Add("excessEnergy")
            .Add("excessGibbsFreeEnergy")
            .Add("excessHelmholtzFreeEnergy")
            .Add("excessEntropy")
            .Add("excessVolume")
            .Add("partialMolarEnthalpy")
            .Add("partialMolarEnergy")
            .Add("partialGibbsFreeEnergy")
            .Add("partialHelmholtzFreeEnergy")
            .Add("partialMolarVolume")
            .Add("selfDiffusionCoefficient")
            .Add("bubblePointPressure")
            .Add("BubblePointTemperature")
            .Add("dewPointPressure")
            .Add("dewPointTemperature")
            .Add("moles")
            .Add("mass")
            .Add("energy")
            .Add("freeEnergy")
            .Add("gibbsFreeEnergy")
            .Add("helmholtzFreeEnergy")
            .Add("molecularWeight")
            .Add("WatsonK")
            .Add("TrueVaporPressure")
            .Add("ReidVaporPressure")
            .Add("FlashPoint")
            .Add("PourPoint")
            .Add("CloudPoint")
            .Add("FreezePoint")
            .Add("AnilinePoint")
            .Add("ViscosityAt100F")
            .Add("ViscosityAt210F")
            .Add("RefractiveIndex")
            .Add("NormalParafinsIndex")
            .Add("CetaneIndex")
            .Add("RON")
            .Add("MON")
            .Add("Paraffins")
            .Add("Olefins")
            .Add("IsoParafins")
            .Add("Napthenes")
            .Add("Aromatics")
            .Add("MercaptanSulphur")
            .Add("Sulphur")
            .Add("Nickel")
            .Add("Nitrogen")
            .Add("Vanadium")
            .Add("ConradsonCarbon")
            .Add("Asphaltenes")

            'Adding missing Cut Point Curve Properties (by requirements)

            .Add("CutPointCurve")
            .Add("D86Curve")
            .Add("D86CorrectedCurve")
            .Add("TBPCurve")
            .Add("D1160VacCurve")
            .Add("D1160AtmCurve")

            .Add("CriticalTemperatureCurve")
            .Add("CriticalPressureCurve")
            .Add("AcentricFactorCurve")
            .Add("MoleWeightCurve")
            .Add("SPGRCurve")
            .Add("MassDensityCurve")

            .Add("ParaffinsCurve")
            .Add("OlefinsCurve")
            .Add("IsoParafinsCurve")
            .Add("NapthenesCurve")
            .Add("AromaticsCurve")
            .Add("SulphurCurve")
            .Add("CriticalTemperature")
            .Add("CriticalPressure")
            .Add("CriticalVolume")
            .Add("Acentricity")
            .Add("LiquidDensity")

            ' These fugacity, activity and K-value names are added only when hyUtils.isHYSYS31
            ' returns False.
            If Not hyUtils.isHYSYS31() Then
                .Add("fugacity")
                .Add("fugacityCoefficient")
                .Add("activity")
                .Add("activityCoefficient")
                .Add("logFugacityCoefficient")
                .Add("kvalues")
                .Add("logKvalues")
            End If

        End With
    End Sub


    '************************************
    '   Check property availability
    '************************************

    '******** Check Property Availability  *********
    '   For those values that are not available, they
    '   exist in extended list... propCheckExtended

    Private Function PropCheck(ByVal props As Object) As Object Implements ICapeThermoMaterialObject.PropCheck
        ' Returns one flag per requested name, True when it matches an entry of the standard list
        ' or of the extended ids. The flag array has upper bound i1, so with a lower bound above
        ' zero the leading slots stay False. A non-string-array argument raises error 103.
        Dim i0, i1, i, j As Integer

        If CheckSAFEARRAY(props, 8200, i0, i1, Nothing) Then      'Err 103, #define ERROR_ERRORINARGUMENTS  103L

            Dim propCheck_ReturnCheck(i1) As Boolean

            For i = i0 To i1
                For j = 0 To m_numProps - 1
                    If COIdentifiers.sameId(ImplementedProps(j), props(i)) Then

                        propCheck_ReturnCheck(i) = True
                        Exit For
                    End If
                Next
                'if the property has not been met in the ImplementedProps list
                'then, take a look if it is in the m_extendedMaterial.propIDs list

                If Not propCheck_ReturnCheck(i) Then

                    For j = 0 To m_extendedMaterial.numProps - 1
                        If COIdentifiers.sameId(m_extendedMaterial.propIDs(j), props(i)) Then

                            propCheck_ReturnCheck(i) = True
                            Exit For
                        End If
                    Next
                End If
            Next
            PropCheck = propCheck_ReturnCheck
        Else
            Err.Number = 103
            Err.Description = "ERROR_ERRORINARGUMENTS"
            Err.Source = vbNullString
            Err.Raise(103)
        End If
    End Function

    '   m_compIds lista de todos los componentes en el fluido de HYSYS
    '   qual.compIds - lista de componentes para los que se fijan propiedades en la corriente
    Private Function setForAllComps(ByRef qual As PropQualif, _
                                     ByRef hyphase As hyUtils.HYcallbacks, ByRef values As Object) As Object
        ' Builds a full-length value vector from a partial one: when every component is being set
        ' it starts from an empty full array, otherwise from the current values read through
        ' GetProp, so untouched components keep their values. With current {1, 2, 3} for {A, B,
        ' C}, setting C to 9 gives {1, 2, 9}. An unknown id returns Nothing.
        Dim j As Object

        Dim returnVals As Object
        Dim i As Short
        Dim cls As ICapeThermoMaterialObject = Me
        setForAllComps = Nothing
        On Error GoTo setPropsInAnyWay
        If equalVariants(m_compIds, qual.compIds) Then
            returnVals = New Object(UBound(m_compIds)) {}
        Else
            returnVals = cls.GetProp(CType(qual.PropNames, String), CType(qual.phases, String), Nothing, CType(qual.calcType, String), CType(qual.basis, String))
        End If
setPropsInAnyWay:
        ' If the current values cannot be read, the base has one empty slot per fluid component,
        ' as when every component is being set.
        If IsNothing(returnVals) Then
            returnVals = New Object(UBound(m_compIds)) {}
        End If
        For j = LBound(qual.compIds) To UBound(qual.compIds)
            i = 0
            i = findPosition(m_compIds, qual.compIds(j))

            If i > -1 Then
                returnVals(i) = values(j)
            Else
                Exit Function
            End If
        Next
        setForAllComps = returnVals
    End Function
    ''' <summary>
    ''' Checks run in a fixed order before anything is written: property name, phase, value format
    ''' and length, component ids, whether the property can be set, CalcType, phase presence, mass
    ''' basis, then per-phase settability. Nothing for compIds means every component, since the
    ''' fluid is always set with full component vectors.
    ''' </summary>
    Public Sub SetProp(ByVal property_Renamed As String, ByVal phase As String, _
                         ByVal compIds As Object, ByVal CalcType As String, ByVal basis As String, ByVal values As Object) Implements ICapeThermoMaterialObject.SetProp


        Dim errDesc As String
        Dim propQual As PropQualif
        Dim HYcallback As hyUtils.HYcallbacks
        Dim isSetting As Boolean = True
        Dim compVector() As HYSYS.Component
        Dim HYp As COProperty

        StartMethod(SET_PROP)

        On Error GoTo errorhandler
        'set default cape-open answer for compIds empty,
        'that is = all component, HYSYS does not manage empty compIds
        If IsNothing(compIds) Then compIds = componentIds

        ' obtain Hysys Property required by the component
        propQual = prepareGetSetParams(property_Renamed, phase, CalcType, basis, compIds, isSetting)

        HYp = propQual.COproperty_Renamed
        If propQual.COproperty_Renamed Is Nothing Then
            If isCapeOpenProp(propQual.PropNames) Then
                If isNonImplementedProp(propQual.PropNames) Then
                    GoTo NoImplHandler
                End If
            Else
                GoTo propName_HR
            End If
        End If
        If isCapePhase(phase) Then
            ' ********************************
            '      CapeOpen checking
            ' *********************************

            If Not checkValuesOK(values) Then
                GoTo passValues_HR
            End If
            If Not HYp.checkValues(propQual, values) Then
                GoTo errInValues
            End If

            If Not checkCompIds(compIds, compVector) Then
                GoTo errCompneeds
            End If
            If Not HYp.canBeSet Then
                GoTo PropIsNotSet
            End If

            ' Only an empty CalcType or Mixture may be set.
            If CalcType <> vbNullString And Not sameId(CalcType, "Mixture") Then
                GoTo CalcType_HR
            End If


            HYcallback = setHYcallbacks(phase)

            If Not HYp.checkPhase(propQual, HYcallback, m_fluid) Then
                GoTo NoPhaseExists_HR
            End If

            ' Mass basis is accepted only for this group of properties; handleConversions then
            ' converts enthalpy and entropy and rejects phaseFraction.
            If sameId(basis, "mass") Then
                Select Case CapeId(property_Renamed)
                    Case CapeId("totalFlow"), CapeId("flow"), CapeId("fraction"), CapeId("enthalpy"), CapeId("entropy"), CapeId("phaseFraction"), CapeId("LiquidDensity")
                    Case Else
                        GoTo noMassBasisAllowed
                End Select
            End If

            ' A phase that does not exist yet is skipped with a trace message rather than an
            ' error, unless the token works without a phase.
            If HYcallback.fluidPhase Is Nothing And Not HYp.worksWithoutPhase Then
                TraceMsg("Ignoring SetProp " + COIdentifiers.propQualifToStr(propQual) + " because the phase has not yet been created")
                Return
            End If
            If Len(phase) > 0 And Not sameId(phase, "Overall") Then
                If Not HYp.phaseCanBeSet And Not hyUtils.isCOMThermo() Then
                    GoTo PropCanNotbeSet
                End If
            End If

            values = SASetProp(values)
            HYp = propQual.COproperty_Renamed

            ' Array-valued properties are merged into a full component vector before writing;
            ' scalar ones are unwrapped to a single value by SAGetProp.
            If HYp.HYvalueIsArray(propQual) Then
                values = setForAllComps(propQual, HYcallback, values)

                SetPropPM(HYcallback, propQual, compIds, values)


            Else
                SetPropPM(HYcallback, propQual, Nothing, SAGetProp(values))

            End If
            EndMethod()

            Exit Sub


        Else
            On Error GoTo 0

            errDesc = "Phase " & propQual.phases & " is not supported"

            setCOError(m_methodName, errDesc, eCapeErrorInterfaceHR_tag.ECapeLimitedImplHR)


        End If

        Exit Sub

propName_HR:
        On Error GoTo 0


        m_error.setArgumentPosition(1)
        errDesc = "Wrong argument in position (" & ArgError().position & "). Property name is not a CAPE-OPEN property"
        setCOError(m_methodName, errDesc, eCapeErrorInterfaceHR_tag.ECapeInvalidArgumentHR)

        Exit Sub

errCompneeds:
        On Error GoTo 0
        m_error.setArgumentPosition(3)

        errDesc = "Some of the components are not valid"
        setCOError(m_methodName, errDesc, eCapeErrorInterfaceHR_tag.ECapeInvalidArgumentHR)

        Exit Sub
CalcType_HR:
        On Error GoTo 0
        m_error.setArgumentPosition(4)
        errDesc = "Calculation Type " + CalcType + " does not exist"

        setCOError(m_methodName, errDesc, eCapeErrorInterfaceHR_tag.ECapeInvalidArgumentHR)
        Exit Sub
NoPhaseExists_HR:
        On Error GoTo 0
        errDesc = "Property " & propQual.PropNames & " cannot be set for phase " & propQual.phases

        setCOError(m_methodName, errDesc, eCapeErrorInterfaceHR_tag.ECapeLimitedImplHR)

        Exit Sub
errInValues:
        On Error GoTo 0
        m_error.setArgumentPosition(6)

        errDesc = "ERROR: The 'values' argument length " & varLength(values, Nothing) & _
                    " does not match the property qualifiers: " + propQualifToStrAlways(propQual)

        setCOError(m_methodName, errDesc, eCapeErrorInterfaceHR_tag.ECapeInvalidArgumentHR)
        Exit Sub

PropCanNotbeSet:
        On Error GoTo 0

        errDesc = "Property " & propQual.PropNames & " cannot be set for phases different that Overall "
        setCOError(m_methodName, errDesc, eCapeErrorInterfaceHR_tag.ECapeLimitedImplHR)

        Exit Sub

PropIsNotSet:
        On Error GoTo 0
        errDesc = "Property " & propQual.PropNames & " cannot be set."
        setCOError(m_methodName, errDesc, eCapeErrorInterfaceHR_tag.ECapeLimitedImplHR)
        Exit Sub
NoImplHandler:
        On Error GoTo 0
        errDesc = "Property " + propQual.PropNames + " has not been yet implemented"
        setCOError(m_methodName, errDesc, eCapeErrorInterfaceHR_tag.ECapeNoImplHR)

        Exit Sub
passValues_HR:
        On Error GoTo 0
        m_error.setArgumentPosition(6)
        errDesc = "ERROR: The format of the 'values' argument " & variantToStrAlways(values, Nothing, False) _
                     & " is not valid. It should be an array of doubles"

        setCOError(m_methodName, errDesc, eCapeErrorInterfaceHR_tag.ECapeInvalidArgumentHR)

        Exit Sub
noMassBasisAllowed:

        On Error GoTo 0
        errDesc = "Basis mass is not supported for setting properties (any??) and phaseFraction (?)"

        setCOError(m_methodName, errDesc, eCapeErrorInterfaceHR_tag.ECapeLimitedImplHR)


        Exit Sub
        ' *********** *********** ************* 
errorhandler:
        ' Same scheme as GetPropCore: a zero error number is raised as code 200, anything else is
        ' passed on through forwardError.
        If Err.Number = 0 Then
            raiseError(200, "ERROR IN SETPROP. " + Err.Description, Nothing)
        Else

            forwardError("")

            ' *********** *********** ************* 
        End If

    End Sub

    '   SetPropPM attempts to set properties in the property package that will be consistent with the stream
    Private Sub SetPropPM(ByRef hyphase As hyUtils.HYcallbacks, ByRef q As PropQualif, _
                                    ByRef CompId As Object, ByRef values As Object)

        ' The basis conversion must come before setValue so the token receives mole-basis values
        ' and the qualifier's basis already reads mole.
        Dim HYtoken As COProperty

        HYtoken = q.COproperty_Renamed

        ' the conversions with the basis are done here
        handleConversions(q, HYtoken, values, True)


        ' the property is calculated and stored in the property package
        HYtoken.setValue(hyphase, q, values)


    End Sub

    '   q.basis is the basis requested by the user (mole or mass)
    '   the default basis is the mole basis
    '   In hysys the default basis for the property is that one imposed by hysys
    Private Function handleConversions(ByRef q As PropQualif, ByRef coprop As COProperty, ByRef values As Object, ByRef setting As Boolean) As Object
        ' Setting: only mass-basis enthalpy and entropy are converted, multiplying by the phase
        ' molecular weight / 1000, e.g. 2000 with a weight of 18 gives 36, and the basis becomes
        ' mole; mass phaseFraction records an error. Getting: only mass phaseFraction is
        ' converted, dividing the mole value by fluid weight / phase weight, e.g. 0.5 with 30 and
        ' 18 gives 0.3.
        Dim i As Integer
        Dim molarWeight As Object
        Dim phName As String
        Dim propId As String

        On Error GoTo error_hysys


        If setting Then
            'translate the value to molar basis, the basis in which HYSYS actually sets the values
            ' this default basis can be changed in the future, so the code is thought static, just in this point.
            If Not COIdentifiers.sameId(q.basis, "mass") Then
                Exit Function
            End If

            propId = CapeId(q.PropNames)
            If propId <> CapeId("enthalpy") AndAlso propId <> CapeId("entropy") Then
                If propId <> CapeId("phaseFraction") Then
                    Exit Function
                End If
                On Error GoTo 0
                m_error.setCOError(SET_PROP, "Sorry, HYSYS does not allow to set a mass phase fraction")
                Exit Function
            End If

            ' The basis is switched to mole before the arithmetic, and getPhase returns the fluid
            ' itself for Overall, so that case uses the fluid's own molecular weight.
            q.basis = "mole"
            phName = q.phases
            molarWeight = getPhase(phName, m_fluid)


            If coprop.COvalueIsArray(q) Then
                For i = LBound(values) To UBound(values)
                    values(i) = values(i) * (molarWeight.MolecularWeightValue / 1000)

                Next
                Exit Function
            Else
                values = values * (molarWeight.MolecularWeightValue / 1000)

                Exit Function
            End If

        Else       ' Code for GetProp, decision about conversions

            If Not COIdentifiers.sameId(q.basis, "mass") Then
                Exit Function
            End If
            If CapeId(q.PropNames) <> CapeId("phaseFraction") Then
                Exit Function
            End If


            ' The basis is already mole when flashQuery fails, so an unflashable fluid gives the
            ' mole value unconverted.
            q.basis = "mole"
            If Not flashQuery(q) = True Then
                Exit Function
            End If

            phName = q.phases
            molarWeight = getPhase(phName, m_fluid)

            If coprop.COvalueIsArray(q) Then
                For i = LBound(values) To UBound(values)
                    values(i) = (values(i) / (m_fluid.MolecularWeightValue / molarWeight.MolecularWeightValue))
                Next
                Exit Function
            Else
                values = (values / (m_fluid.MolecularWeightValue / molarWeight.MolecularWeightValue))
                Exit Function
            End If
        End If
error_hysys:
        ' Every normal path exits before this label, so it is reached only on a runtime error,
        ' which is shown and raised again so that no partly converted values are used.
        MsgBox("Error in handleConversions.")
        forwardError("")
    End Function
    '   Force a flash before buying something depending on its value... and get the values
    Private Function flashQuery(ByRef q As PropQualif) As Boolean
        ' Runs an equilibrium flash when the fluid has no phases, or when the requested phase's
        ' molecular weight is not known; False only when that flash returns a nonzero status.
        Dim fluidPhases As HYSYS.FluidPhases = m_fluid.FluidPhases
        Dim phaseH As Object
        Dim MW_var As RealVariable

        flashQuery = True
        If fluidPhases.Count = 0 Then
            ' perform a flash to get the current phase
            If m_fluid.EquilibriumFlash <> 0 Then
                flashQuery = False
            End If
        Else
            phaseH = getPhase(CStr(q.phases), m_fluid)
            MW_var = phaseH.MolecularWeight
            If Not MW_var.IsKnown Then
                If m_fluid.EquilibriumFlash <> 0 Then
                    flashQuery = False
                End If
            End If
        End If

    End Function
    ''' <summary>
    ''' Requires a string array and matches each id against the fluid components with sameId,
    ''' filling compVector at the id's own index. One unmatched id makes the result False, e.g. {A,
    ''' X} against a fluid {A, B} fails.
    ''' </summary>
    Private Function checkCompIds(ByRef compIds As Object, ByRef compVector() As HYSYS.Component) As Boolean
        Dim i, j As Integer

        If CheckSAFEARRAY(compIds, 8200, i, j, Nothing) Then
            ReDim compVector(j)

            checkCompIds = False
            For i = i To j

                For j = 0 To numComponents - 1
                    Dim Component As HYSYS.Component = m_fluid.Components.Item(j)
                    If COIdentifiers.sameId(Component.name, compIds(i)) Then
                        compVector(i) = Component
                        Exit For
                    End If
                Next
                If j > numComponents - 1 Then
                    Exit Function
                End If
            Next

            checkCompIds = True
        End If
    End Function

    ''' <summary>
    ''' Every error report in this class goes through here into the shared error object; the HR tag
    ''' selects which CAPE-OPEN error interface the error presents.
    ''' </summary>
    Friend Sub setCOError(ByRef operation As String, Optional ByRef rootName As String = "", _
      Optional ByRef e As eCapeErrorInterfaceHR_tag = Nothing, Optional ByRef aCode As Integer = 0, Optional ByRef interface_Renamed As String = "")
        m_error.setCOError(operation, rootName, e, aCode, interface_Renamed)
    End Sub

#Region "Generic Thermo Manipulation Calls"

    ''' <summary>
    ''' Forwards to the COTH client together with this object, so the client can act on this
    ''' material's fluid.
    ''' </summary>
    Friend Sub SetCOMThermoModel(ByRef vaporModel As String, ByRef liquidModel As String, Optional ByRef flashModel As String = "")

        getCOTHclient().SetCOMThermoModel(Me, vaporModel, liquidModel, flashModel)

    End Sub
#End Region


    ''' <summary>
    ''' Uses the cached component count, so it follows the fluid last given to SetFluid.
    ''' </summary>
    Friend Function componentIDNumbers() As Object
        Dim i As Integer
        Dim Component As HYSYS.Component

        Dim returnArray(m_numcomps - 1) As Integer

        For i = 0 To m_numcomps - 1
            Component = m_fluid.Components.Item(i)

            returnArray(i) = Component.IDNumber
        Next

        componentIDNumbers = returnArray
    End Function
    ''' <summary>
    ''' After this, getCOTHclient returns Nothing, so COMThermo calls and Duplicate can no longer
    ''' use the client.
    ''' </summary>
    Friend Sub Terminate()
        m_COTHclient.Terminate()
        m_COTHclient = Nothing
    End Sub
    ''' <summary>
    ''' Converts each constant from the component's own values; an unrecognised name falls through
    ''' every case and returns Nothing.
    ''' </summary>
    Public Function getCompConstFromHy(ByRef coprop As String, ByRef comp As HYSYS.Component) As Object
        Dim nameConst As String = CapeId(coprop)

        Select Case nameConst

            Case CapeId("iupacName")
                getCompConstFromHy = comp.name

            Case CapeId("molecularWeight")
                getCompConstFromHy = comp.MolecularWeightValue

            Case CapeId("structureFormula")
                getCompConstFromHy = Trim(comp.Formula)

            Case CapeId("chemicalFormula")
                getCompConstFromHy = Trim(comp.Formula)

            Case CapeId("normalBoilingPoint")
                ' The boiling point value has 273.15 added, e.g. 100 gives 373.15.
                getCompConstFromHy = comp.NormalBoilingPointValue + 273.15

            Case CapeId("liquidDensityAt25C")
                ' Density in kg/m3 times 1000 divided by molecular weight, e.g. 1000 and 18 give
                ' about 55,555.6.
                getCompConstFromHy = comp.StdLiquidDensity.GetValue("kg/m3")

                getCompConstFromHy = (getCompConstFromHy * 1000) / comp.MolecularWeight.Value


            Case CapeId("standardFormationEnthalpyGas")
                getCompConstFromHy = comp.HeatOfFormation.Value

            Case CapeId("criticalTemperature")

                getCompConstFromHy = comp.CriticalTemperature.Value + 273.15

            Case CapeId("criticalPressure")
                ' The critical pressure value is multiplied by 1000, e.g. 4600 gives 4,600,000.
                getCompConstFromHy = comp.CriticalPressure.Value * 1000.0

            Case CapeId("criticalVolume")
                getCompConstFromHy = comp.CriticalVolume.Value / 1000.0

            Case CapeId("acentricFactor")
                getCompConstFromHy = comp.Acentricity.Value

            Case CapeId("criticalDensity")
                ' Reciprocal of the critical volume read in m3/gmole.
                getCompConstFromHy = 1.0 / comp.CriticalVolume.GetValue("m3/gmole")

            Case CapeId("CriticalCompressibilityFactor")
                ' Computes Pc * Vc / (R * Tc) with the pressure scaled by 1000, the volume in
                ' m3/gmole, the temperature in K and R taken from UcMOLARGASCONSTANT.
                getCompConstFromHy = comp.CriticalPressure.Value * 1000.0 * comp.CriticalVolume.GetValue("m3/gmole") / (UcMOLARGASCONSTANT * comp.CriticalTemperature.GetValue("K"))


            Case CapeId("liquidVolumeAt25C")
                ' Reciprocal of the molar density from the case above, e.g. about 55,555.6 gives
                ' about 1.8e-5.
                getCompConstFromHy = 1 / getCompConstFromHy("liquidDensityAt25C", comp)

            Case CapeId("DipoleMoment")
                ' The component's dipole moment value is scaled by the fixed factor 3.335641E-30.
                getCompConstFromHy = comp.DipoleMomentValue * 3.335641E-30


            Case CapeId("GyrationRadius")
                ' The radius of gyration value is scaled by 10 ^ -10.
                getCompConstFromHy = comp.RadiusOfGyrationValue * 10 ^ -10
        End Select
    End Function
End Class

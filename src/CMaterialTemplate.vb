' Implements a CAPE-OPEN thermo material template bound to one HYSYS fluid package, and creates
' material objects from a stream that uses that package. Initialize must run first, because
' CreateMaterialObject reads both the fluid package and the parent ActiveXtension.
' CreateMaterialObject searches the flowsheet tree for a suitable stream. It may temporarily
' switch the main flowsheet's fluid package and add a temporary stream, builds the material
' through the parent, and then undoes those changes. The many ECape interfaces are answered from
' the CapeErrorCO held in m_error, which also records failures passed in through setCOError.
Imports CapeError
Imports CAPEOPEN
Imports HYSYS


Partial Class CMaterialTemplate
    Implements CAPEOPEN.ICapeThermoMaterialTemplate
    Implements ECapeRoot
    Implements ECapeUser
    Implements ECapeUnknown
    Implements ECapeImplementation
    Implements ECapeNoImpl
    Implements ECapeLimitedImpl
    Implements ECapeData
    Implements ECapeLicenceError
    Implements ECapeBadArgument
    Implements ECapeInvalidArgument
    ''' <summary>
    ''' Fluid package this template represents; its name is matched against each flowsheet's package
    ''' name during the search in CreateMaterialObject.
    ''' </summary>
    Dim m_fp As FluidPackage
    Dim m_parent As ActiveXtension
    Dim m_error As CapeErrorCO


    ''' <summary>
    ''' Creating CapeErrorCO is the only step that can fail here; a failure is reported through
    ''' popUpError instead of being raised to the caller.
    ''' </summary>
    Private Sub Class_Initialize_Renamed()
        On Error GoTo error_handler
        m_error = New CapeErrorCO
        Exit Sub

error_handler:
        popUpError(100, "Missing file CapeError.dll" & _
        "Please contact support@helpdesk.example. ")
    End Sub

    Public Sub New()
        MyBase.New()
        Class_Initialize_Renamed()
    End Sub
    ' Initialize and Terminate common to all controlled object.

    Private Sub Class_Terminate_Renamed()
        Terminate()
    End Sub

    Private Sub Terminate()

        m_fp = Nothing
        m_parent = Nothing
        ' must be the last call since it releases m_error
        m_error = Nothing

    End Sub

    Public Function CreateMaterialObject() As Object Implements ICapeThermoMaterialTemplate.CreateMaterialObject
        Dim oFlws As Collection = New Collection
        Dim hyCase As HYSYS.SimulationCase
        Dim templateFlsw As Flowsheet
        Dim hyStr As ProcessStream
        Dim streamRemove As Boolean
        Dim oFp As Object
        Dim oldFluidPackage As FluidPackage

        On Error GoTo error_handler
        oFp = m_fp.Parent
        hyCase = m_parent.hContainer.SimulationCase
        oFlws.Add(hyCase.Flowsheet)
        Dim flsw As Flowsheet

        'Find a stream living in the same flsw for the current flowPackage
        Do While oFlws.Count > 0
            ' Collection indexes start at 1, so this is the head of the queue.
            flsw = oFlws(1)
            If flsw.FluidPackage.name = m_fp.name Then
                templateFlsw = flsw
                If flsw.Streams.Count > 0 Then
                    hyStr = flsw.Streams(0)
                    Exit Do
                End If
            End If
            For Each item In flsw.Flowsheets
                flsw = item
                oFlws.Add(flsw)
            Next
            oFlws.Remove(1)
        Loop
        ' No stream was found. If no flowsheet uses the package at all, the main flowsheet is
        ' switched to m_fp and its old package is remembered. In either case a temporary stream is
        ' added to templateFlsw and flagged for removal.
        If hyStr Is Nothing Then
            If templateFlsw Is Nothing Then
                templateFlsw = hyCase.Flowsheet
                oldFluidPackage = templateFlsw.FluidPackage
                ' The package assignment is made between entering and leaving the basis
                ' environment, and the restore steps follow the same pattern.
                hyCase.EnterPseudoBasisEnvironment()
                templateFlsw.FluidPackage = m_fp

                hyCase.ExitPseudoEnvironment()
            End If
            hyStr = templateFlsw.Streams.Add("temporalProcStreamCAPEOPEN")
            streamRemove = True
        End If

        ' The material is built and registered with the parent before any cleanup, so it is
        ' created while the temporary stream and switched package still exist.
        CreateMaterialObject = m_parent.CreateMaterial(Nothing, hyStr)

        m_parent.registerCreatedMatClass(CreateMaterialObject)
        ' oldFluidPackage is set only in the branch that switched the main flowsheet, so the
        ' package is put back only when this call changed it.
        If Not oldFluidPackage Is Nothing Then
            hyCase.EnterPseudoBasisEnvironment()
            templateFlsw.FluidPackage = oldFluidPackage
            hyCase.ExitPseudoEnvironment()
        End If
        Dim material As MaterialClass = CType(CreateMaterialObject, MaterialClass)
        ' Packages that do not use COM thermo get the parent's vapour and liquid models. The extra
        ' parentheses pass the values by value, not the properties by reference.
        If Not hyUtils.fluidPackUsesCOMThermo(m_fp) Then
            material.SetCOMThermoModel((m_parent.vaporModel), (m_parent.liquidModel))
        End If
        If streamRemove Then
            templateFlsw.Streams.Remove("temporalProcStreamCAPEOPEN")
        End If
        Exit Function
' Any failure restores the fluid package and removes the temporary stream where this call
' changed them, then records an ECapeUnknownHR error and raises it.
error_handler:
        ' Same restore-then-remove order as the success path. If the failure came before a package
        ' switch or stream creation, the oldFluidPackage and streamRemove guards skip these steps.
        If Not oldFluidPackage Is Nothing Then
            hyCase.EnterPseudoBasisEnvironment()
            templateFlsw.FluidPackage = oldFluidPackage
            hyCase.ExitPseudoEnvironment()
        End If
        If streamRemove Then templateFlsw.Streams.Remove("temporalProcStreamCAPEOPEN")
        m_error.setCOError("CreateMaterialObject", "Unexpected error when ", eCapeErrorInterfaceHR_tag.ECapeUnknownHR, 0, "ICapeThermoMaterialTemplate")
    End Function


    ''' <summary>
    ''' Lets other classes record a CAPE-OPEN error against this template; omitted arguments default
    ''' to empty text and zero.
    ''' </summary>
    Friend Sub setCOError(ByRef operation As String, Optional ByRef rootName As String = "", Optional ByRef e As eCapeErrorInterfaceHR_tag = 0, Optional ByRef aCode As Integer = 0, Optional ByRef interface_Renamed As String = "")
        m_error.setCOError(operation, rootName, e, aCode, interface_Renamed)
    End Sub

    ''' <summary>
    ''' Every ECapeUser member reads through this view of m_error, so they all report the error most
    ''' recently recorded there.
    ''' </summary>
    Private ReadOnly Property getECapeUser() As ECapeUser
        Get
            getECapeUser = m_error
        End Get
    End Property
    Public ReadOnly Property name() As String Implements ECapeRoot.name
        Get
            name = m_error.name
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

    Public ReadOnly Property position() As Short Implements ECapeBadArgument.position
        Get
            position = m_error.position
        End Get
    End Property

    Private ReadOnly Property ECapeBadInvOrder_requestedOperation() As String
        Get
            ECapeBadInvOrder_requestedOperation = CType(m_error, ECapeBadInvOrder).requestedOperation
        End Get
    End Property

    Private ReadOnly Property ECapePersistenceNotFound_itemName() As String
        Get
            ECapePersistenceNotFound_itemName = CType(m_error, ECapePersistenceNotFound).itemName
        End Get
    End Property
    ''' <summary>
    ''' Accepts any property name and values and stores nothing.
    ''' </summary>
    Public Sub SetProp(ByVal property_Renamed As String, _
                ByVal values As Object) Implements ICapeThermoMaterialTemplate.SetProp

    End Sub
    ''' <summary>
    ''' Both fields are read by CreateMaterialObject, so this must run before it.
    ''' </summary>
    Friend Function Initialize(ByRef fp As FluidPackage, ByRef parent As ActiveXtension)
        m_fp = fp
        m_parent = parent
    End Function

End Class

Namespace CapeError

    ''' <summary>
    ''' Records the CAPE-OPEN error of a component and raises it, so that the component's caller
    ''' fails and reads the error back through the ECape* interfaces.
    ''' </summary>
    <System.Runtime.InteropServices.ProgId("CapeError.CapeErrorCO")> Public Class CapeErrorCO
        Implements ECapeRoot, ECapeUser, ECapeBadArgument, ECapeBadInvOrder, ECapePersistenceNotFound

        ''' <summary>
        ''' Used as the interface name whenever setCOError receives none.
        ''' </summary>
        Public m_defaultInterface As String = ""
        Private m_name As String = ""
        Private m_code As Integer
        Private m_description As String = ""
        Private m_interfaceName As String = ""
        Private m_operation As String = ""
        Private m_scope As String = ""
        Private m_position As Short
        Private m_requestedOperation As String = ""

        ''' <summary>
        ''' An HRESULT of 0 is recorded as ECapeUnknownHR, and aCode 0 as the HRESULT.
        ''' </summary>
        Public Sub setCOError(ByVal operation As String, Optional ByVal description As String = "", Optional ByVal hr As eCapeErrorInterfaceHR_tag = 0, Optional ByVal aCode As Integer = 0, Optional ByVal interfaceName As String = "")
            ' An hr of 0 becomes ECapeUnknownHR, and the stored code is aCode unless that is 0, in
            ' which case it is the HRESULT.
            If hr = 0 Then hr = eCapeErrorInterfaceHR_tag.ECapeUnknownHR
            m_operation = operation
            m_description = description
            m_code = If(aCode = 0, hr, aCode)
            ' The stored name is the HRESULT's enum name with "HR" removed, so ECapeUnknownHR
            ' gives ECapeUnknown.
            m_name = Replace([Enum].GetName(GetType(eCapeErrorInterfaceHR_tag), hr), "HR", "")
            m_interfaceName = If(Len(interfaceName) = 0, m_defaultInterface, interfaceName)
            m_scope = m_interfaceName & "." & operation
            ' Everything is stored before the raise, so the caller that catches the error can
            ' still read it through the ECape properties.
            Err.Raise(hr, m_scope, description)
        End Sub

        ''' <summary>
        ''' Read back through ECapeBadArgument.position.
        ''' </summary>
        Public Sub setArgumentPosition(ByVal pos As Short)
            m_position = pos
        End Sub

        ''' <summary>
        ''' Read back through ECapeBadInvOrder.requestedOperation.
        ''' </summary>
        Public Sub setRequestedOperation(ByVal op As String)
            m_requestedOperation = op
        End Sub

        Public ReadOnly Property name As String Implements ECapeRoot.name
            Get
                Return m_name
            End Get
        End Property
        Public ReadOnly Property code As Integer Implements ECapeUser.code
            Get
                Return m_code
            End Get
        End Property
        Public ReadOnly Property description As String Implements ECapeUser.description
            Get
                Return m_description
            End Get
        End Property
        Public ReadOnly Property interfaceName As String Implements ECapeUser.interfaceName
            Get
                Return m_interfaceName
            End Get
        End Property
        ''' <summary>
        ''' Always empty; no extra information is recorded.
        ''' </summary>
        Public ReadOnly Property moreInfo As String Implements ECapeUser.moreInfo
            Get
                Return ""
            End Get
        End Property
        Public ReadOnly Property operation As String Implements ECapeUser.operation
            Get
                Return m_operation
            End Get
        End Property
        Public ReadOnly Property scope As String Implements ECapeUser.scope
            Get
                Return m_scope
            End Get
        End Property
        Public ReadOnly Property position As Short Implements ECapeBadArgument.position
            Get
                Return m_position
            End Get
        End Property
        Public ReadOnly Property requestedOperation As String Implements ECapeBadInvOrder.requestedOperation
            Get
                Return m_requestedOperation
            End Get
        End Property
        ''' <summary>
        ''' Always empty; setCOError records no item name.
        ''' </summary>
        Public ReadOnly Property itemName As String Implements ECapePersistenceNotFound.itemName
            Get
                Return ""
            End Get
        End Property
    End Class

    ''' <summary>Reads a component's CAPE-OPEN error as text.</summary>
    <System.Runtime.InteropServices.ProgId("CapeError.CapeErrorUtils")> Public Class CapeErrorUtils
        ''' <summary>
        ''' Text for an object that does not implement ECapeUser says so after the prefix. Otherwise
        ''' the text joins name, description, code and interface.operation; for example, prefix
        ''' "Calculate failed:" gives "Calculate failed: ECapeUnknown: ... [code N, I.op]".
        ''' </summary>
        Public Function getCOError(ByVal prefix As String, ByVal coObject As Object, ByVal flag As Integer) As Object
            Dim u As ECapeUser = TryCast(coObject, ECapeUser)
            If u Is Nothing Then Return prefix & " (no CAPE-OPEN error information)"
            Dim root As ECapeRoot = TryCast(coObject, ECapeRoot)
            ' The "name: " part is left out when the object does not implement ECapeRoot.
            Return prefix & " " & If(root Is Nothing, "", root.name & ": ") & u.description & " [code " & u.code & ", " & u.interfaceName & "." & u.operation & "]"
        End Function
    End Class

    ''' <summary>Host exception type; the project only imports its name.</summary>
    Public Class HyException
    End Class

End Namespace

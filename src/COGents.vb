' Interprets text notifications sent to a unit socket, and builds or parses an XML description of
' the unit's ports. COGents_InterpretNotification dispatches on the message. The read and write
' requests exchange port XML through the unit's MyConfig text variable. DisconnectPort builds XML
' for the port named in MyConfig and hands it to disconnectPorts. Notify and NotifyEnd attach or
' detach a CapeMonitoring object on the unit wrapper. WDATA assembles the XML from CreatePortRow,
' XMLStringToMatrix reads the same attributes back into a string matrix, and
' COGents_ForwardMonitoring reports a parameter change to a listener.
Imports HYSYS
Imports MSXML2
Imports CapeError
Imports PMEinterfaces

Partial Friend Module COGents

    ''' <summary>
    ''' Row indexes into the matrix filled by XMLStringToMatrix; each column holds one port.
    ''' </summary>
    Enum PortMatrix_enum
        PortMatrixPortName = 0
        PortMatrixDir = 1
        PortMatrixType = 2
        PortMatrixFluidName = 3
    End Enum

    ''' <summary>
    ''' Both lookups run for every message, before dispatch, including Notify and NotifyEnd, which
    ''' do not use MyConfig.
    ''' </summary>
    Sub COGents_InterpretNotification(ByRef msg As String, ByRef ActX As ActiveXtension)

        Dim capUnit As CAPEOPEN.ICapeUnit
        Dim myConfig As InternalTextVariable

        capUnit = ActX.capeunit
        myConfig = ActX.findVariable("MyConfig").Variable

        If msg = "RDATAOnto" Then
            RDATAOnto(myConfig, ActX)
        ElseIf InStr(1, msg, "WDATA", vbTextCompare) = 1 Then
            Dim newMsg As String

            newMsg = Right(msg, Len(msg) - Len("WDATA"))
            myConfig.Value = WDATA(ActX, newMsg)

        ElseIf msg = "RDATA" Then
            RDATA(myConfig, ActX)

        ElseIf COIdentifiers.sameId(msg, "DisconnectPort") Then
            Dim newMsg As String
            newMsg = myConfig.Value
            Dim retVal As String
            retVal = WDATA(ActX, newMsg)
            disconnectPorts(retVal, ActX)
        ElseIf msg = "Notify" Then
            ' The unit is converted to Unit93Wrapper, so Notify and NotifyEnd need a unit of that
            ' type.
            Dim myunit As Unit93Wrapper
            Dim myMon As CapeMonitoring
            myunit = ActX.capeunit
            myMon = New CapeMonitoring
            myMon.InitPMEListener()
            myunit.myMonitoring = myMon
        ElseIf msg = "NotifyEnd" Then
            Dim myunit As Unit93Wrapper
            myunit = ActX.capeunit
            myunit.myMonitoring = Nothing

        Else
            Err.Raise(100, "Unit socket", "notification message " & msg & " is not valid")
        End If

    End Sub

    ''' <summary>
    ''' monNo is 0, the default for any field of this type.
    ''' </summary>
    Enum Monitoring_Enum
        monNo
        monYes
        monOnlyFailed
    End Enum

    ''' <summary>
    ''' Builds the attribute text for one port, or returns Nothing when nothing is connected; WDATA
    ''' then writes a bare element such as &lt;port2 /&gt;. Names are XML-escaped, and an unmatched
    ''' direction leaves dir empty.
    ''' </summary>
    Private Function CreatePortRow(ByRef ICUP As CAPEOPEN.ICapeUnitPort) As String
        Dim aux, auxCI As CAPEOPEN.ICapeIdentification
        Dim fluidName, portName As String

        aux = ICUP.connectedObject
        If Not aux Is Nothing Then
            Dim dir As String
            Dim porttype As String

            fluidName = aux.ComponentName
            auxCI = ICUP
            portName = auxCI.ComponentName
            Select Case ICUP.direction
                Case CAPEOPEN.CapePortDirection.CAPE_INLET: dir = "Inlet"
                Case CAPEOPEN.CapePortDirection.CAPE_OUTLET: dir = "Outlet"
                Case CAPEOPEN.CapePortDirection.CAPE_INLET_OUTLET: dir = "Inlet/Outlet"
            End Select

            Select Case ICUP.portType
                Case CapeOpen.CapePortType.CAPE_MATERIAL
                    porttype = "Material"
                Case Else
                    porttype = "NotSup"
            End Select

            CreatePortRow = "portName=""" & System.Security.SecurityElement.Escape(portName) & """"
            CreatePortRow = CreatePortRow & " direction=""" & dir & """"
            CreatePortRow = CreatePortRow & " portType=""" & porttype & """"
            CreatePortRow = CreatePortRow & " nameOfFluid=""" & System.Security.SecurityElement.Escape(fluidName) & """"

        End If

    End Function

    ''' <summary>
    ''' Ports are included when their name matches portName via sameId, or all of them when portName
    ''' is empty. Element names carry the 1-based index, for example &lt;port1 .../&gt;, so readers
    ''' identify ports by position.
    ''' </summary>
    Private Function WDATA(ByRef ActX As ActiveXtension, Optional ByRef portName As String = "") As String
        Dim conf As String
        conf = "<?xml version='1.0'?>"
        conf = conf & "<unit>"

        ' code to write port configuration
        conf = conf & "<ports>"

        Dim ICUP As CapeOpen.ICapeUnitPort
        Dim index As Integer

        For index = 1 To ActX.ports_count
            ICUP = ActX.ports_item(index)

            ' added port name comparison
            If COIdentifiers.sameId(CType(ICUP, CAPEOPEN.ICapeIdentification).ComponentName, portName) Or Len(portName) = 0 Then
                conf = conf & "<port" & index & " " & CreatePortRow(ICUP) & "/>"
            End If

        Next

        conf = conf & "</ports>"
        conf = conf & "</unit>"

        WDATA = conf
    End Function

    Private Sub XMLStringToMatrix(ByRef content As String, ByRef numPorts As Integer, ByRef XMLMatrix As String(,))

        Dim doc As DOMDocument60
        doc = New DOMDocument60
        doc.loadXML(content)

        Dim item As IXMLDOMElement
        Dim items As IXMLDOMNodeList
        Dim itemPort As IXMLDOMElement
        Dim itemsPorts As IXMLDOMNodeList

        items = doc.documentElement.childNodes

        ' code to read configration... for now only ports.
        For Each item In items
            If item.nodeName = "ports" Then

                ' code to read ports...
                itemsPorts = item.childNodes
                numPorts = itemsPorts.length
                ' Four rows and one column for each child of the ports element, including children
                ' that lack a direction attribute.
                ReDim XMLMatrix(3, numPorts - 1)
                Dim index As Integer
                index = 0
                For Each itemPort In itemsPorts
                    ' Elements without a direction, such as an unconnected <port2 />, leave their
                    ' column empty but still advance index, so column k always matches the k-th
                    ' child.
                    If Not IsDBNull(itemPort.getAttribute("direction")) Then
                        XMLMatrix(PortMatrix_enum.PortMatrixPortName, index) = itemPort.getAttribute("portName")
                        XMLMatrix(PortMatrix_enum.PortMatrixDir, index) = itemPort.getAttribute("direction")
                        XMLMatrix(PortMatrix_enum.PortMatrixType, index) = itemPort.getAttribute("portType")
                        XMLMatrix(PortMatrix_enum.PortMatrixFluidName, index) = itemPort.getAttribute("nameOfFluid")
                    End If
                    index = index + 1
                Next
            End If
        Next

    End Sub
    Private Sub postChangeConnections(ByRef ActX As ActiveXtension)
        ActX.UnitValidate()
    End Sub

    Public Sub COGents_ForwardMonitoring(ByRef myparam As CAPEOPEN.ICapeParameter, ByRef userVal As Object, _
    ByRef PMCName As String, ByRef varName As String, ByRef myListener As PMEinterfaces.ICapeListener)
        Dim message As String
        ' Validate fills message by reference, and that text becomes errorDescription. The value
        ' is wrapped in parentheses so a copy, not the property itself, goes ByRef.
        myparam.Validate(message)
        myListener.SetVariableChanged(PMCName, varName, (myparam.value), message)

    End Sub

End Module

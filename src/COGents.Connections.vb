Imports HYSYS

Partial Friend Module COGents

    ''' <summary>
    ''' Replaces the unit's connections with those in MyConfig: every port is disconnected, then
    ''' each listed port is connected to its stream.
    ''' </summary>
    Sub RDATA(ByRef myConfig As InternalTextVariable, ByRef ActX As ActiveXtension)
        Dim index As Integer
        For index = 1 To ActX.ports_count
            ActX.Disconnect("", "", CType(ActX.ports_item(index), CAPEOPEN.ICapeIdentification).ComponentName, "")
        Next
        RDATAOnto(myConfig, ActX)
    End Sub

    ''' <summary>
    ''' Connects the ports listed in MyConfig onto the existing connections; ports it does not list
    ''' keep theirs.
    ''' </summary>
    Sub RDATAOnto(ByRef myConfig As InternalTextVariable, ByRef ActX As ActiveXtension)
        forEachConfiguredPort(myConfig.Value, AddressOf ActX.Connect)
        postChangeConnections(ActX)
    End Sub

    ''' <summary>Disconnects the connected ports that the configuration text lists.</summary>
    Sub disconnectPorts(ByVal xml As String, ByRef ActX As ActiveXtension)
        forEachConfiguredPort(xml, AddressOf ActX.Disconnect)
        postChangeConnections(ActX)
    End Sub

    ''' <summary>Calls portAction(direction, type, port name, fluid) for each port element with a direction.</summary>
    Private Sub forEachConfiguredPort(ByVal xml As String, ByVal portAction As Action(Of String, String, String, String))
        Dim numPorts As Integer
        Dim matrix(,) As String = Nothing
        XMLStringToMatrix(xml, numPorts, matrix)
        For index = 0 To numPorts - 1
            If Not matrix(PortMatrix_enum.PortMatrixDir, index) Is Nothing Then
                portAction(matrix(PortMatrix_enum.PortMatrixDir, index), matrix(PortMatrix_enum.PortMatrixType, index), matrix(PortMatrix_enum.PortMatrixPortName, index), matrix(PortMatrix_enum.PortMatrixFluidName, index))
            End If
        Next
    End Sub

End Module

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
        Dim numPorts As Integer
        Dim matrix(,) As String = Nothing
        XMLStringToMatrix(myConfig.Value, numPorts, matrix)
        For index = 0 To numPorts - 1
            If Not matrix(PortMatrix_enum.PortMatrixDir, index) Is Nothing Then
                ActX.Connect(matrix(PortMatrix_enum.PortMatrixDir, index), matrix(PortMatrix_enum.PortMatrixType, index), matrix(PortMatrix_enum.PortMatrixPortName, index), matrix(PortMatrix_enum.PortMatrixFluidName, index))
            End If
        Next
        postChangeConnections(ActX)
    End Sub

    ''' <summary>Disconnects the connected ports that the configuration text lists.</summary>
    Sub disconnectPorts(ByVal xml As String, ByRef ActX As ActiveXtension)
        Dim numPorts As Integer
        Dim matrix(,) As String = Nothing
        XMLStringToMatrix(xml, numPorts, matrix)
        For index = 0 To numPorts - 1
            If Not matrix(PortMatrix_enum.PortMatrixDir, index) Is Nothing Then
                ActX.Disconnect(matrix(PortMatrix_enum.PortMatrixDir, index), matrix(PortMatrix_enum.PortMatrixType, index), matrix(PortMatrix_enum.PortMatrixPortName, index), matrix(PortMatrix_enum.PortMatrixFluidName, index))
            End If
        Next
        postChangeConnections(ActX)
    End Sub

End Module

''' <summary>
''' Access to the HYSYS host: the trace, the version of the running application, component CAS
''' numbers and what a material needs of its stream.
''' </summary>
Module hyUtils

    ''' <summary>What a property needs to reach its HYSYS variables.</summary>
    Public Structure HYcallbacks
        Public container As Object
        ''' <summary>A HYSYS.FluidPhase, the whole HYSYS.Fluid for Overall, or Nothing.</summary>
        Public fluidPhase As Object
        Public fluid As HYSYS.Fluid
        Public doNotUseStream As HYSYS.ProcessStream
    End Structure

    ''' <summary>The running HYSYS application, set when the extension is initialized.</summary>
    Friend hyApplication As HYSYS.Application

    ''' <summary>CAS numbers of the HYSYS library components, by HYSYS id.</summary>
    Private ReadOnly CASNumbers As New Dictionary(Of Integer, String) From {
        {1, "1333-74-0"}, {2, "74-82-8"}, {3, "71-43-2"}, {4, "108-88-3"}, {5, "92-52-4"}}

    Public Sub HyTraceError(ByVal container As Object, ByVal msg As String, Optional ByVal appendErrDesc As Object = Nothing)
        If Not IsNothing(appendErrDesc) AndAlso appendErrDesc Then msg = msg & ": " & Err.Description
        container.Trace(msg, True)
    End Sub

    Public Sub HyTraceMsg(ByVal container As Object, ByVal msg As String)
        container.Trace(msg, False)
    End Sub

    ''' <summary>"" when the id is not a library component.</summary>
    Public Function getCASNumberFromHysysID(ByVal idNumber As Integer) As String
        Dim cas As String = ""
        CASNumbers.TryGetValue(idNumber, cas)
        Return cas
    End Function

    ''' <summary>major * 1000 + minor * 100 + release * 10; 0 before the host is known.</summary>
    Public Function GetHyVersion() As Integer
        If hyApplication Is Nothing Then Return 0
        Return hyApplication.Version
    End Function

    Public Function isHYSYS3() As Boolean
        Return GetHyVersion() >= 3000
    End Function

    Public Function isHYSYS31() As Boolean
        Return GetHyVersion() >= 3100
    End Function

    Public Function fluidPackUsesCOMThermo(ByVal fp As Object) As Boolean
        Return fp.UsesCOMThermo
    End Function

    ''' <summary>True when the active case's main fluid package uses COMThermo.</summary>
    Public Function isCOMThermo() As Boolean
        If hyApplication Is Nothing Then Return False
        Return fluidPackUsesCOMThermo(CType(hyApplication.ActiveDocument, HYSYS.SimulationCase).Flowsheet.FluidPackage)
    End Function

End Module

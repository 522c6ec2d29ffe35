''' <summary>Builds what the host example builds: a case, its streams and an initialized extension.</summary>
Friend Class Host
    ''' <summary>
    ''' The case holds the five-component Basis-1 package and the Gas, Liquid and Mixed streams;
    ''' Mixed is left unspecified so that Execute can fill it.
    ''' </summary>
    Public ReadOnly Case_ As HYSYS.SimulationCase
    Public ReadOnly Container As HYSYS.ExtnUnitOperationContainer
    Public ReadOnly Ext As New ActiveXtension

    ''' <summary>
    ''' The order matters: extensionProgID is filled and Container.Extension set before Initialize
    ''' creates the unit from that progID, and Connect needs the ports that Initialize listed. With
    ''' connect False the ports stay free, so a test can connect them itself.
    ''' </summary>
    Public Sub New(Optional ByVal connect As Boolean = True)
        ' The installer's part: COMThermo's files lie under CommonFilesDir.
        Microsoft.Win32.Registry.LocalMachine.CreateSubKey("SOFTWARE\Microsoft\Windows\CurrentVersion").SetValue("CommonFilesDir", IO.Path.Combine(IO.Path.GetDirectoryName(GetType(Host).Assembly.Location), "files"))
        Case_ = New HYSYS.SimulationCase(New HYSYS.Application, New HYSYS.FluidPackage("Basis-1", "Hydrogen", "Methane", "Benzene", "Toluene", "Biphenyl"))
        Specify(Case_.Flowsheet.Streams.Add("Gas"), 40, 2500, 0.05, 0.45, 0.35, 0.05, 0.15, 0.0)
        Specify(Case_.Flowsheet.Streams.Add("Liquid"), 150, 2600, 0.03, 0.0, 0.0, 0.3, 0.6, 0.1)
        Case_.Flowsheet.Streams.Add("Mixed")
        ' The second name list holds only EnableLogicals, a numeric variable that the dialog sets
        ' to 1.0; the first list holds the text variables the extension reads and writes through
        ' FindVariable.
        Container = New HYSYS.ExtnUnitOperationContainer(Case_.Flowsheet, {"extensionProgID", "MyConfig", "Notification", "vaporModel", "liquidModel"}, {"EnableLogicals"})
        Container.FindVariable("extensionProgID").Variable.Value = "SampleUnit.Mixer"
        Container.Extension = Ext
        Ext.Initialize(Container, False)
        If connect Then
            Ext.Connect("Inlet", "Material", "Feed1", "Gas")
            Ext.Connect("Inlet", "Material", "Feed2", "Liquid")
            Ext.Connect("Outlet", "Material", "Product", "Mixed")
        End If
    End Sub

    ''' <summary>
    ''' tC is in °C, pkPa in kPa and flow in kgmole/s, with fractions set before the flow and the TP
    ''' flash last. For example, Gas at 40, 2500 and 0.05 reads back in CAPE-OPEN units as 313.15 K
    ''' and 50 mol/s.
    ''' </summary>
    Public Shared Sub Specify(ByVal s As HYSYS.ProcessStream, ByVal tC As Double, ByVal pkPa As Double, ByVal flow As Double, ByVal ParamArray x As Double())
        s.Fluid.Temperature.SetValue(tC)
        s.Fluid.Pressure.SetValue(pkPa)
        s.Fluid.MolarFractions.SetValues(x)
        s.Fluid.MolarFlow.SetValue(flow)
        s.Fluid.TPFlash()
    End Sub

    Public Function Material(ByVal port As String) As ICapeThermoMaterialObject
        ' Port names map to ports 1 to 3 in the order Feed1, Feed2, Product, so IndexOf plus one
        ' gives the port number.
        Return Ext.ports_item(Array.IndexOf({"Feed1", "Feed2", "Product"}, port) + 1).connectedObject
    End Function

    ''' <summary>Runs the call and returns the CAPE-OPEN error the object then reports.</summary>
    Public Shared Function COError(ByVal obj As Object, ByVal call_ As Action) As ECapeUser
        ' The call must throw; the return value is the object the call was made on, cast to
        ' ECapeUser, because the error details are read from that object after the failed call.
        Dim ex = Assert.ThrowsAny(Of Exception)(call_)
        Return CType(obj, ECapeUser)
    End Function
End Class

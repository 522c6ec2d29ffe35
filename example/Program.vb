' The host's part: a case with five components, two feeds and a product stream, the extension
' installed with the sample unit's ProgID, then the dialog (view), a solve (solve), or a message
' written to the extension's Notification variable as an automation client would (notify MSG).
Module Program
    ''' <summary>
    ''' Builds the case and installs the extension. With "view" it opens the dialog; otherwise it
    ''' connects the three ports and solves. It then prints either the ports after a notification or
    ''' the Mixed stream, and in every case that gets this far it prints the trace and terminates
    ''' the extension.
    ''' </summary>
    Function Main(ByVal args As String()) As Integer
        Dim app As New HYSYS.Application
        ' The component order here is the order of the five mole fractions given to SpecifyStream
        ' and of the composition printed at the end.
        Dim sc As New HYSYS.SimulationCase(app, New HYSYS.FluidPackage("Basis-1", "Hydrogen", "Methane", "Benzene", "Toluene", "Biphenyl"))
        ' The Gas fractions 0.45+0.35+0.05+0.15+0.0 sum to 1, as do the Liquid's
        ' 0.0+0.0+0.3+0.6+0.1.
        SpecifyStream(sc.Flowsheet.Streams.Add("Gas"), 40, 2500, 0.05, 0.45, 0.35, 0.05, 0.15, 0.0)
        SpecifyStream(sc.Flowsheet.Streams.Add("Liquid"), 150, 2600, 0.03, 0.0, 0.0, 0.3, 0.6, 0.1)
        sc.Flowsheet.Streams.Add("Mixed")
        ' The installer's part: COMThermo's files lie under CommonFilesDir.
        Microsoft.Win32.Registry.LocalMachine.CreateSubKey("SOFTWARE\Microsoft\Windows\CurrentVersion").SetValue("CommonFilesDir", IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "files"))

        Dim container As New HYSYS.ExtnUnitOperationContainer(sc.Flowsheet,
            {"extensionProgID", "MyConfig", "Notification", "vaporModel", "liquidModel"}, {"EnableLogicals"})
        ' The ProgID must be in place before Initialize, which creates the CAPE-OPEN unit from
        ' this variable.
        container.FindVariable("extensionProgID").Variable.Value = "SampleUnit.Mixer"
        Dim ext As New ActiveXtender.ActiveXtension
        container.Extension = ext
        ext.Initialize(container, False)

        If args.Length > 0 AndAlso args(0) = "view" Then
            ext.View()
            ' View shows the dialog modelessly and returns at once, so this loop pumps messages
            ' until no form is visible, sleeping 20 ms between passes.
            Do While System.Windows.Forms.Application.OpenForms.Cast(Of System.Windows.Forms.Form).Any(Function(f) f.Visible)
                System.Windows.Forms.Application.DoEvents()
                Threading.Thread.Sleep(20)
            Loop
        Else
            ' Feed1, Feed2 and Product must be port names of the unit, or Connect raises.
            ext.Connect("Inlet", "Material", "Feed1", "Gas")
            ext.Connect("Inlet", "Material", "Feed2", "Liquid")
            ext.Connect("Outlet", "Material", "Product", "Mixed")
            ext.Execute(False)
        End If
        ' With "notify", args(0) is not "view", so the ports were already connected and the unit
        ' solved before the message is written.
        If args.Length > 1 AndAlso args(0) = "notify" Then
            container.FindVariable("Notification").Variable.Value = args(1)
            Console.WriteLine("MyConfig: " & container.FindVariable("MyConfig").Variable.Value)
            For i = 1 To ext.ports_count()
                Dim port = ext.ports_item(i)
                Console.WriteLine(CType(port, CAPEOPEN.ICapeIdentification).ComponentName & ": " & If(port.connectedObject Is Nothing, "-", CType(port.connectedObject, CAPEOPEN.ICapeIdentification).ComponentName))
            Next
        ElseIf args.Length = 0 OrElse args(0) = "solve" Then
            ' Execute replaced this fluid with the outlet material's.
            Dim f = sc.Flowsheet.Streams.Item("Mixed").Fluid
            Console.WriteLine("Mixed: T = {0:F2} C, P = {1:F1} kPa, flow = {2:F4} kgmole/s, vapour fraction = {3:F4}",
                              f.TemperatureValue, f.PressureValue, f.MolarFlow.Value, f.VapourFraction.Value)
            Console.WriteLine("  composition: " & String.Join(", ", CType(f.MolarFractions.GetValues(), Double()).Select(Function(x) x.ToString("F4"))))
        End If
        For Each line In container.TraceLines
            Console.WriteLine("trace: " & line)
        Next
        ext.Terminate()
        Return 0
    End Function

    ''' <summary>
    ''' The ParamArray x holds one mole fraction per component, in fluid package order; the TP flash
    ''' runs after all four values are set.
    ''' </summary>
    Private Sub SpecifyStream(ByVal s As HYSYS.ProcessStream, ByVal tC As Double, ByVal pkPa As Double, ByVal flow As Double, ByVal ParamArray x As Double())
        s.Fluid.Temperature.SetValue(tC)
        s.Fluid.Pressure.SetValue(pkPa)
        s.Fluid.MolarFractions.SetValues(x)
        s.Fluid.MolarFlow.SetValue(flow)
        s.Fluid.TPFlash()
    End Sub
End Module

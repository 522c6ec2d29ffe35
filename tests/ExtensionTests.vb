''' <summary>
''' Drives the extension without its dialog, along the path a host takes: Initialize creates the
''' CAPE-OPEN unit named by the container's extensionProgID and wraps its three ports, which are
''' numbered from 1, and Connect and Disconnect tie those ports to the case's streams. Execute then
''' runs the unit and writes the product stream, or leaves it unknown and traces the reason. Each
''' test builds its own Host, passing connect:=False where ports must start free.
''' CreateMaterialTemplate makes materials for a named fluid package; for another package it works
''' through a temporary stream, and the root flowsheet gets its own package back afterwards, even
''' when making the material fails.
''' </summary>
Public Class ExtensionTests

    <Fact>
    Public Sub InitializeCreatesWrapsAndListsThePorts()
        Dim h As New Host(connect:=False)
        Assert.IsType(Of SampleUnit.Mixer)(h.Ext.capeunit.getUnit())
        Assert.Equal(3, h.Ext.ports_count())
        Assert.Equal("Product", CType(h.Ext.ports_item(3), ICapeIdentification).ComponentName)
    End Sub

    <Fact>
    Public Sub AnUnknownProgIDFailsInitializeAndIsTraced()
        Dim h As New Host(connect:=False)
        h.Container.FindVariable("extensionProgID").Variable.Value = "No.SuchUnit"
        Assert.ThrowsAny(Of Exception)(Sub() h.Ext.Initialize(h.Container, False))
        Assert.Contains("Error: The CAPE-OPEN unit No.SuchUnit cannot be created", h.Container.TraceLines(0))
    End Sub

    <Fact>
    Public Sub ExecuteWritesTheMixedFeedsToTheProductStream()
        Dim h As New Host
        h.Ext.Execute(False)
        Dim product = h.Case_.Flowsheet.Streams.Item("Mixed").Fluid
        Assert.Equal(0.08, product.MolarFlow.Value, 9)
        ' hydrogen: 0.05 * 0.45 of 0.08 in all
        Assert.Equal(0.05 * 0.45 / 0.08, product.MolarFractions.GetValues()(0), 9)
        Assert.Equal(2500, product.PressureValue, 6)
        Assert.InRange(product.TemperatureValue, 40, 150)
        Assert.Contains("Mixer solved", h.Container.TraceLines)
    End Sub

    <Fact>
    Public Sub ExecuteOfAnInvalidUnitLeavesTheProductAndTracesWhy()
        Dim h As New Host(connect:=False)
        h.Ext.Connect("Inlet", "Material", "Feed1", "Gas")
        h.Ext.Execute(False)
        Assert.False(h.Case_.Flowsheet.Streams.Item("Mixed").Fluid.MolarFlow.IsKnown)
        Assert.Contains(h.Container.TraceLines, Function(l) l.Contains("is not connected"))
    End Sub

    <Fact>
    Public Sub DisconnectFreesThePortAndTheStream()
        Dim h As New Host
        h.Ext.Disconnect("Inlet", "Material", "Feed2", "Liquid")
        Assert.Null(h.Ext.ports_item(2).connectedObject)
        Assert.Equal(1, h.Container.Feeds.Count)
        Assert.Equal(2, h.Ext.materials.Count())
    End Sub

    <Fact>
    Public Sub ATemplateMakesAMaterialAndLeavesTheCaseAsItWas()
        Dim h As New Host
        Dim template As ICapeThermoMaterialTemplate = h.Ext.CreateMaterialTemplate("Basis-1")
        Dim mo As ICapeThermoMaterialObject = template.CreateMaterialObject()
        Assert.Equal(5, mo.GetNumComponents())
        Assert.Equal(3, h.Case_.Flowsheet.Streams.Count)
    End Sub

    <Fact>
    Public Sub ATemplateForAnotherPackageGoesThroughATemporaryStream()
        Dim h As New Host
        Dim sub_ As New HYSYS.Flowsheet(h.Case_, New HYSYS.FluidPackage("Light", "Hydrogen", "Methane"))
        h.Case_.Flowsheet.Flowsheets.Add(sub_)
        Dim mo As ICapeThermoMaterialObject = CType(h.Ext.CreateMaterialTemplate("Light"), ICapeThermoMaterialTemplate).CreateMaterialObject()
        Assert.Equal(2, mo.GetNumComponents())
        Assert.Equal(0, sub_.Streams.Count)
        Assert.Equal("Basis-1", h.Case_.Flowsheet.FluidPackage.name)
        ' Once no flowsheet uses the package, the root flowsheet lends it, and gets its own back
        ' when the material cannot be made.
        Dim template As ICapeThermoMaterialTemplate = h.Ext.CreateMaterialTemplate("Light")
        h.Case_.Flowsheet.Flowsheets.Remove(sub_)
        h.Case_.Flowsheet.Streams.Add("temporalProcStreamCAPEOPEN")
        Host.COError(template, Sub() template.CreateMaterialObject())
        Assert.Equal("Basis-1", h.Case_.Flowsheet.FluidPackage.name)
    End Sub
End Class

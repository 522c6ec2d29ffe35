''' <summary>
''' Drives the extension through the container's Notification variable: writing a message to it
''' makes the extension act, and MyConfig carries the data it reads or writes. WDATA writes port
''' settings into MyConfig as XML (only the named port when a name follows), RDATA reconnects the
''' ports that the XML names, DisconnectPort frees the port named in MyConfig, and any other message
''' raises error 100.
''' </summary>
Public Class NotificationTests
    Private ReadOnly h As New Host

    Private Sub Notify(ByVal msg As String)
        h.Container.FindVariable("Notification").Variable.Value = msg
    End Sub

    Private ReadOnly Property MyConfig As HYSYS.InternalTextVariable
        Get
            Return h.Container.FindVariable("MyConfig").Variable
        End Get
    End Property

    <Fact>
    Public Sub WDATAWritesThePortsConfiguration()
        Notify("WDATAFeed2")
        Assert.Equal("<?xml version='1.0'?><unit><ports><port2 portName=""Feed2"" direction=""Inlet"" portType=""Material"" nameOfFluid=""Liquid""/></ports></unit>", MyConfig.Value)
    End Sub

    <Fact>
    Public Sub RDATAConnectsThePortsThatMyConfigNames()
        Notify("WDATA")
        Dim saved = MyConfig.Value
        h.Ext.Disconnect("", "", "Feed1", "")
        h.Ext.Disconnect("", "", "Product", "")
        MyConfig.Value = saved
        Notify("RDATA")
        Assert.Equal("Gas", CType(h.Ext.ports_item(1).connectedObject, ICapeIdentification).ComponentName)
        Assert.Equal(3, h.Ext.materials.Count())
    End Sub

    <Fact>
    Public Sub DisconnectPortDisconnectsThePortNamedInMyConfig()
        MyConfig.Value = "Feed1"
        Notify("DisconnectPort")
        Assert.Null(h.Ext.ports_item(1).connectedObject)
        Assert.NotNull(h.Ext.ports_item(2).connectedObject)
    End Sub

    <Fact>
    Public Sub AnUnknownMessageRaisesError100()
        Dim ex = Assert.ThrowsAny(Of Exception)(Sub() Notify("Hello"))
        Assert.Equal(100, Err.Number)
    End Sub
End Class

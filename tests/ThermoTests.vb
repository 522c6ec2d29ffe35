''' <summary>Fugacity, activity and K-value properties through COMThermo.</summary>
Public Class ThermoTests
    Private ReadOnly h As New Host
    ''' <summary>
    ''' The test class creates its own Host, and every test reads properties of its Feed1 material.
    ''' </summary>
    Private ReadOnly mo As ICapeThermoMaterialObject = h.Material("Feed1")
    ''' <summary>
    ''' The models folder is located beside the test assembly, so the tests work from any working
    ''' directory.
    ''' </summary>
    Private ReadOnly models As String = IO.Path.Combine(IO.Path.GetDirectoryName(GetType(Host).Assembly.Location), "files", "hyprotech", "comthermo", "Models")

    ''' <summary>Wilson vapour pressure (kPa) of the feed's components at the feed's 313.15 K.</summary>
    Private Function Psat() As Double()
        ' Wilson correlation, Psat = Pc·exp(5.373(1+ω)(1−Tc/T)) with T fixed at 313.15; at Tc =
        ' 313.15 the exponent is zero and Psat equals Pc.
        Return h.Case_.Flowsheet.FluidPackage.Components.Cast(Of HYSYS.Component).Select(
            Function(c) c.CriticalPressure.Value * Math.Exp(5.373 * (1 + c.Acentricity.Value) * (1 - c.CriticalTemperature.GetValue("K") / 313.15))).ToArray()
    End Function

    Private Sub ChooseModels(ByVal vapour As String, ByVal liquid As String)
        h.Ext.vaporModel = IO.Path.Combine(models, vapour)
        ' An empty liquid name stays empty so that no liquid model is set, which
        ' ActivityNeedsALiquidAndAnActivityModel relies on.
        h.Ext.liquidModel = If(liquid = "", "", IO.Path.Combine(models, liquid))
        ' Both paths are set before this call.
        h.Ext.SetCOMThermoModel("")
    End Sub

    <Fact>
    Public Sub TheChosenModelsGiveIdealActivityAndKValues()
        ChooseModels("idealgas_vapour.xml", "idealsolution_liquid.xml")
        ' An ideal solution gives every activity coefficient as 1, checked to nine decimals.
        Assert.All(CType(mo.GetProp("activityCoefficient", "Liquid", Nothing, "", ""), Object()), Sub(g) Assert.Equal(1.0, CDbl(g), 9))
        Dim k As Object() = mo.GetProp("kvalues", "VaporLiquid", Nothing, "", "")
        ' With an ideal gas and an ideal solution, K = Psat/P at the 2500 kPa used here, so Psat
        ' 500 gives K 0.2.
        Dim expected = Psat().Select(Function(p) p / 2500).ToArray()
        ' The loop checks five components, so the feed must hold at least five.
        For i = 0 To 4
            Assert.Equal(expected(i), CDbl(k(i)), 6)
        Next
    End Sub

    <Fact>
    Public Sub AComthermoFluidPackageComputesThePropertyItself()
        Dim fp = h.Case_.Flowsheet.FluidPackage
        Dim manager As New ThPropertyManagerLib.COTHPropertyManager
        Dim compounds As New ThContainersLib.COTHCompoundCollection
        For Each c As HYSYS.Component In fp.Components
            Dim compound As New ThContainersLib.COTHCompound
            ' Each compound is loaded by its ID number from the databases folder that sits next to
            ' Models.
            compound.Init(IO.Path.Combine(models, "..", "databases"), c.IDNumber)
            compounds.AddCompound(compound)
        Next
        manager.SetCompoundCollection(compounds)
        manager.SetPropModelCreatePropObjects(IO.Path.Combine(models, "idealsolution_liquid.xml"), ThPropertyManagerLib.tagPhasePropEnum.xpLiquidPhase)
        fp.UsesCOMThermo = True
        ' Once the manager is the package, the material's GetProp goes through it instead of the
        ' models chosen through Ext.
        fp.PropertyPackage = manager
        Dim phi As Object() = mo.GetProp("fugacityCoefficient", "Liquid", Nothing, "", "")
        Dim p = Psat()
        For i = 0 To 4
            ' For an ideal liquid, the fugacity coefficient equals Psat/P, the same values as the
            ' K-values above.
            Assert.Equal(p(i) / 2500, CDbl(phi(i)), 6)
        Next
    End Sub

    <Fact>
    Public Sub ActivityNeedsALiquidAndAnActivityModel()
        ChooseModels("idealgas_vapour.xml", "idealsolution_liquid.xml")
        Dim e = Host.COError(mo, Sub() mo.GetProp("activityCoefficient", "Vapor", Nothing, "", ""))
        Assert.Contains("only defined for Liquid phase", e.description)
        ' With no liquid model chosen, the liquid phase has no activity model, so even the Liquid
        ' phase fails.
        ChooseModels("idealgas_vapour.xml", "")
        e = Host.COError(mo, Sub() mo.GetProp("activityCoefficient", "Liquid", Nothing, "", ""))
        Assert.Contains("not activity based", e.description)
    End Sub
End Class

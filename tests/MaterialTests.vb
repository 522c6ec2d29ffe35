''' <summary>
''' Exercises the CAPE-OPEN material object that the extension attaches to the Feed1 port, where
''' Host set the Gas stream to 40 °C, 2500 kPa and 0.05 kgmole/s. GetProp and SetProp give and take
''' values in CAPE-OPEN units, so 40 °C reads back as 313.15 K and 0.05 kgmole/s as 50 mol/s. A new
''' Host is built for each test, so SetProp changes in one test never reach another. Failures are
''' checked on the object itself: after a failed call it reports the error code, the position of the
''' bad argument, the operation, the interface and a description.
''' </summary>
Public Class MaterialTests
    Private ReadOnly h As New Host
    Private ReadOnly mo As ICapeThermoMaterialObject = h.Material("Feed1")

    <Fact>
    Public Sub SetPropThenGetPropGivesTheValueBackInCapeOpenUnits()
        mo.SetProp("pressure", "Overall", Nothing, "", "", New Double() {200000})
        Assert.Equal(200000, mo.GetProp("pressure", "Overall", Nothing, "", "")(0), 6)
        ' flow is kgmole/s in HYSYS and mol/s in CAPE-OPEN
        Assert.Equal(50, mo.GetProp("totalFlow", "Overall", Nothing, "", "mole")(0), 6)
        Assert.Equal(313.15, mo.GetProp("temperature", "Overall", Nothing, "", "")(0), 6)
        ' On an empty material, in another order than the material's own
        Dim fresh As ICapeThermoMaterialObject = mo.CreateMaterialObject()
        fresh.SetProp("fraction", "Overall", New String() {"Toluene", "Benzene", "Methane", "Hydrogen", "Biphenyl"}, "", "mass", New Double() {0.4, 0.3, 0.2, 0.1, 0})
        Dim mass As Double() = fresh.GetProp("fraction", "Overall", Nothing, "", "mass")
        Assert.Equal(New Double() {0.1, 0.2, 0.3, 0.4, 0}, mass.Select(Function(f) Math.Round(f, 9)))
        fresh = mo.CreateMaterialObject()
        fresh.SetProp("fraction", "Overall", New String() {"Toluene", "Benzene"}, "", "mole", New Double() {0.6, 0.4})
        Assert.Equal(New Double() {0, 0, 0.4, 0.6, 0}, fresh.GetProp("fraction", "Overall", Nothing, "", "mole"))
        mo.SetProp("entropy", "Overall", Nothing, "", "mole", New Double() {-50})
        Assert.Equal(-50, mo.GetProp("entropy", "Overall", Nothing, "", "mole")(0), 6)
    End Sub

    <Fact>
    Public Sub MolecularWeightOfTheMixtureIsTheMoleFractionAverage()
        ' Gas: hydrogen 0.45, methane 0.35, benzene 0.05, toluene 0.15
        Dim mixture As Double() = mo.GetProp("molecularWeight", "Overall", Nothing, "Mixture", "")
        Assert.Equal(24.2491, Assert.Single(mixture), 4)
        Assert.Equal(78.114, mo.GetProp("molecularWeight", "Overall", New String() {"Benzene"}, "Mixture", "")(0), 6)
    End Sub

    <Fact>
    Public Sub ATPFlashSplitsTheFeedIntoPhasesThatAddUp()
        mo.SetProp("temperature", "Overall", Nothing, "", "", New Double() {350})
        mo.SetProp("pressure", "Overall", Nothing, "", "", New Double() {2000000})
        mo.CalcEquilibrium("TP", Nothing)
        Dim v As Double = mo.GetProp("phaseFraction", "Vapor", Nothing, "", "mole")(0)
        Dim l As Double = mo.GetProp("phaseFraction", "Liquid", Nothing, "", "mole")(0)
        Assert.InRange(v, 0.01, 0.99)
        Assert.Equal(1, v + l, 9)
        Assert.Equal(New Object() {"Vapor", "Liquid"}, mo.PhaseIds)
        mo.SetProp("phaseFraction", "Liquid", Nothing, "", "mole", New Double() {0.3})
        Assert.Equal(0.3, mo.GetProp("phaseFraction", "Liquid", Nothing, "", "mole")(0), 9)
        mo.CalcEquilibrium("PVF", Nothing)
        Assert.Equal(0.3, mo.GetProp("phaseFraction", "Liquid", Nothing, "", "mole")(0), 6)
    End Sub

    <Fact>
    Public Sub ComponentConstantsComeInCapeOpenUnits()
        Dim r As Object() = mo.GetComponentConstant(New String() {"molecularWeight", "casRegistryNumber", "criticalPressure"}, New String() {"Methane"})
        Assert.Equal(16.043, r(0), 6)
        Assert.Equal("74-82-8", r(1))
        Assert.Equal(4599000, r(2), 3)
    End Sub

    <Fact>
    Public Sub PureCalculationGivesOneValuePerComponentAndRestoresTheMixture()
        Dim before = mo.GetProp("fraction", "Overall", Nothing, "", "mole")
        Dim pure As Object() = mo.GetProp("enthalpy", "Vapor", New String() {"Hydrogen", "Methane"}, "Pure", "mole")
        Assert.Equal(2, pure.Length)
        Assert.Equal(before, mo.GetProp("fraction", "Overall", Nothing, "", "mole"))
    End Sub

    <Fact>
    Public Sub DuplicateIsIndependentOfItsOriginal()
        Dim dup As ICapeThermoMaterialObject = mo.Duplicate()
        dup.SetProp("temperature", "Overall", Nothing, "", "", New Double() {500})
        Assert.Equal(313.15, mo.GetProp("temperature", "Overall", Nothing, "", "")(0), 6)
        Assert.Equal(500, dup.GetProp("temperature", "Overall", Nothing, "", "")(0), 6)
    End Sub

    <Fact>
    Public Sub WrongArgumentsGiveTheirCapeOpenErrors()
        Dim e = Host.COError(mo, Sub() mo.GetProp("pressure", "Overall", Nothing, "", "volume"))
        Assert.Equal(eCapeErrorInterfaceHR_tag.ECapeInvalidArgumentHR, CType(e.code, eCapeErrorInterfaceHR_tag))
        Assert.Equal(5, CType(mo, ECapeBadArgument).position)
        Host.COError(mo, Sub() mo.GetProp("pressure", "Overall", Nothing, "Average", ""))
        Assert.Equal(4, CType(mo, ECapeBadArgument).position)
        Host.COError(mo, Sub() mo.GetComponentConstant(New String() {"molecularWeight"}, New String() {"Water"}))
        Assert.Equal(2, CType(mo, ECapeBadArgument).position)
        e = Host.COError(mo, Sub() mo.SetProp("fraction", "Overall", Nothing, "", "mole", New Double() {1, 0}))
        Assert.Equal(6, CType(mo, ECapeBadArgument).position)
        Assert.Equal("ICapeThermoMaterialObject", e.interfaceName)
    End Sub

    <Fact>
    Public Sub UnsupportedRequestsGiveTheirCapeOpenErrors()
        Dim e = Host.COError(mo, Sub() mo.CalcEquilibrium("TH", Nothing))
        Assert.Equal(eCapeErrorInterfaceHR_tag.ECapeNoImplHR, CType(e.code, eCapeErrorInterfaceHR_tag))
        Host.COError(mo, Sub() mo.CalcEquilibrium("XY", Nothing))
        Assert.Equal(1, CType(mo, ECapeBadArgument).position)
        e = Host.COError(mo, Sub() mo.GetUniversalConstant(New String() {"avogadroConstant"}))
        Assert.Equal("GetUniversalConstant", e.operation)
        e = Host.COError(mo, Sub() mo.GetProp("pressure", "Plasma", Nothing, "", ""))
        Assert.Equal(eCapeErrorInterfaceHR_tag.ECapeLimitedImplHR, CType(e.code, eCapeErrorInterfaceHR_tag))
        Assert.ThrowsAny(Of Exception)(Sub() mo.SetProp("phaseFraction", "Solid", Nothing, "", "mole", New Double() {0.1}))
        e = Host.COError(mo, Sub() mo.SetProp("phaseFraction", "Vapor", Nothing, "", "mass", New Double() {0.1}))
        Assert.Contains("mass phase fraction", e.description)
    End Sub

    <Fact>
    Public Sub PropCheckAndAvailablePropsAgreeOnTheRegistry()
        Dim check As Boolean() = mo.PropCheck(New String() {"enthalpy", "noSuchProperty"})
        Assert.Equal(New Boolean() {True, False}, check)
        Assert.Contains("enthalpy", CType(mo.AvailableProps(), String()))
    End Sub
End Class

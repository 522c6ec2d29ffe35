''' <summary>Rules of the first commit's code that need no host.</summary>
Public Class RulesTests

    ''' <summary>
    ''' xUnit builds a new instance for each test, so every test sees an application set on hyUtils
    ''' before the registry is used.
    ''' </summary>
    Public Sub New()
        ' The property registry is built for the running HYSYS version, which the extension
        ' learns at its start.
        hyUtils.hyApplication = New HYSYS.Application
    End Sub

    <Fact>
    Public Sub IdentifiersAreCaseInsensitiveAndMissingQualifiersAreValid()
        Assert.True(COIdentifiers.isCapePhase("vapor"))
        Assert.False(COIdentifiers.isCapePhase("Plasma"))
        ' Nothing and "" count as valid qualifiers, unknown names such as Average or volume do
        ' not, and the comparison ignores case.
        Assert.True(COIdentifiers.isCapeCalcType(Nothing))
        Assert.True(COIdentifiers.isCapeCalcType("PURE"))
        Assert.False(COIdentifiers.isCapeCalcType("Average"))
        Assert.True(COIdentifiers.isCapeBasis(""))
        Assert.True(COIdentifiers.isCapeBasis("Mass"))
        Assert.False(COIdentifiers.isCapeBasis("volume"))
    End Sub

    <Fact>
    Public Sub DerivativesAreJudgedByTheirRootProperty()
        ' A derivative adds a dotted suffix to its root property; getRootProperty returns the part
        ' before the dot and leaves a plain name as it is.
        Assert.True(COIdentifiers.isDerivative("enthalpy.Dtemperature"))
        Assert.False(COIdentifiers.isDerivative("enthalpy"))
        Assert.Equal("enthalpy", COIdentifiers.getRootProperty("enthalpy.Dtemperature"))
        Assert.Equal("enthalpy", COIdentifiers.getRootProperty("enthalpy"))
    End Sub

    <Fact>
    Public Sub DirectionAndParameterTypeNamesReadBackToTheirValues()
        Assert.Equal("Inlet/Outlet", COIdentifiers.portDirectionName(CapePortDirection.CAPE_INLET_OUTLET))
        Assert.Equal(CapePortDirection.CAPE_OUTLET, COIdentifiers.portDirectionVal("outlet"))
        Assert.Equal(eCapeParamType.CAPE_OPTION, COIdentifiers.paramType(COIdentifiers.paramTypeName(eCapeParamType.CAPE_OPTION)))
        ' An array of doubles maps to CAPE_ARRAY; a Short has no CAPE-OPEN type and gives
        ' CAPE_BAD_INT, whose type name reads "(Non-long) integer".
        Assert.Equal(eCapeParamType.CAPE_ARRAY, COIdentifiers.paramCAPEType(VariantType.Array Or VariantType.Double))
        Assert.Equal(CInt(COIdentifiers.CAPE_BAD_INT), CInt(COIdentifiers.paramCAPEType(VariantType.Short)))
        Assert.Equal("(Non-long) integer", COIdentifiers.paramTypeName(COIdentifiers.CAPE_BAD_INT))
    End Sub

    <Fact>
    Public Sub TheRegistryFindsPropertiesAndListsTheNonConstantOnes()
        Assert.Equal("pressure", COProperties.FindCOProperty("PRESSURE").name)
        Assert.Null(COProperties.FindCOProperty("noSuchProperty"))
        ' Asked with True for the constant group, the list leaves out constant properties such as
        ' CriticalTemperature and TBPCurve.
        Dim listed As String() = COProperties.ImplementedCOProperties(COProperty.COargGroup.coag_constProp, True)
        Assert.Contains("enthalpy", listed)
        Assert.DoesNotContain("CriticalTemperature", listed)
        Assert.DoesNotContain("TBPCurve", listed)
    End Sub

    ''' <summary>
    ''' Builds a qualifier with no component list and no calculation type; setting marks a qualifier
    ''' meant for a value being written rather than read.
    ''' </summary>
    Private Shared Function Qualif(ByVal prop As String, ByVal phase As String, ByVal basis As String, Optional ByVal setting As Boolean = False) As PropQualif
        Return COProperties.loadPropQualifCO(prop, phase, Nothing, basis, Nothing, setting)
    End Function

    <Fact>
    Public Sub ConversionsBetweenHysysAndCapeOpenUnitsInvertEachOther()
        Dim hy As New hyUtils.HYcallbacks
        Dim q = Qualif("pressure", "Overall", "mole")
        ' Pressure differs by a factor of 1000 between kPa and Pa: 101.325 gives 101325, and CO2HY
        ' turns it back.
        Assert.Equal(101325, q.COproperty_Renamed.HY2CO(101.325, q, hy), 6)
        Assert.Equal(101.325, q.COproperty_Renamed.CO2HY(101325, q, hy), 9)
        q = Qualif("volume", "Vapor", "mass")
        ' A mass volume is the inverse of the HYSYS value, so 800 gives 1/800.
        Assert.Equal(1 / 800.0, q.COproperty_Renamed.HY2CO(800, q, hy), 12)
        q = Qualif("LogFugacity", "Vapor", "mole")
        ' LogFugacity adds ln(1000) to the HYSYS value, so 2 becomes ln(1000) + 2.
        Assert.Equal(Math.Log(1000) + 2, q.COproperty_Renamed.HY2CO(2, q, hy), 12)
    End Sub

    <Fact>
    Public Sub ASecondLiquidPhaseFractionIsSetAsTheVapourComplement()
        Dim hy As New hyUtils.HYcallbacks
        ' Writing 0.3 for Liquid2 gives 1 - 0.3 = 0.7 on the HYSYS side; Liquid passes 0.3
        ' through, and Overall gives 0.
        Dim q = Qualif("phaseFraction", "Liquid2", "mole", True)
        Assert.Equal(0.7, q.COproperty_Renamed.CO2HY(0.3, q, hy), 12)
        q = Qualif("phaseFraction", "Liquid", "mole", True)
        Assert.Equal(0.3, q.COproperty_Renamed.CO2HY(0.3, q, hy), 12)
        q = Qualif("phaseFraction", "Overall", "mole", True)
        Assert.Equal(0, q.COproperty_Renamed.CO2HY(0.3, q, hy), 12)
    End Sub

    <Fact>
    Public Sub TheExtendedStoreKeepsValuesByPhaseAndRefusesWhatItCannotHold()
        Dim store As New ExtnMaterialClass
        ' numPhases and phaseIDs are set by hand because the store is used alone, with no host to
        ' fill them.
        store.numPhases = 1
        store.phaseIDs = New String() {"Vapor"}
        ' A value set as octane is kept under octaneCOMPBASED, the name it is read back by and the
        ' one Duplicate lists.
        store.SetProp("octane", "Vapor", Nothing, "", "", 92.0)
        Assert.Equal(92.0, store.GetProp("octaneCOMPBASED", "Vapor", Nothing, "", ""))
        ' Error 101 comes for a phase or calculation type the store cannot hold, and error 100 for
        ' a property name it does not know.
        Assert.ThrowsAny(Of Exception)(Sub() store.GetProp("octaneCOMPBASED", "Liquid", Nothing, "", ""))
        Assert.Equal(101, Err.Number)
        Assert.ThrowsAny(Of Exception)(Sub() store.GetProp("cetane", "Vapor", Nothing, "", ""))
        Assert.Equal(100, Err.Number)
        Assert.ThrowsAny(Of Exception)(Sub() store.SetProp("octane", "Vapor", Nothing, "Pure", "", 1.0))
        Assert.Equal(101, Err.Number)
        Assert.Equal(New String() {"octaneCOMPBASED"}, store.Duplicate().propIDs)
        ' After a second phase is added, the duplicate still keeps the Vapor value stored earlier.
        store.numPhases = 2
        store.phaseIDs = New String() {"Vapor", "Liquid"}
        Assert.Equal(92.0, store.Duplicate().GetProp("octaneCOMPBASED", "Vapor", Nothing, "", ""))
        ' numProps follows the length of propIDs, here two elements counted from index 1.
        store.propIDs = Array.CreateInstance(GetType(String), {2}, {1})
        Assert.Equal(2, store.numProps)
    End Sub

    <Fact>
    Public Sub TheExtendedStoreGivesEachConstantItsOwnRowAndRefusesUnknownNames()
        Dim store As New ExtnMaterialClass
        ' Row 0 holds the component ids, and each later row holds one constant, in the order of
        ' pureCompConstantNames.
        store.pureCompConstantNames = New String() {"id", "mw", "tc"}
        store.pureCompConstants = New Object(,) {{"A", "B"}, {2.0, 3.0}, {100.0, 200.0}}
        ' The result has one row per constant asked and one column per component, so mw and tc for
        ' A and B give a 2 by 2 table; an unknown component (C) or constant (pc) raises error 101.
        Dim r As Object(,) = store.GetComponentConstant(New String() {"mw", "tc"}, New String() {"A", "B"})
        Assert.Equal(New Object(,) {{2.0, 3.0}, {100.0, 200.0}}, r)
        Assert.ThrowsAny(Of Exception)(Sub() store.GetComponentConstant(New String() {"mw"}, New String() {"A", "C"}))
        Assert.Equal(101, Err.Number)
        Assert.ThrowsAny(Of Exception)(Sub() store.GetComponentConstant(New String() {"mw", "pc"}, New String() {"A"}))
        Assert.Equal(101, Err.Number)
    End Sub

    <Fact>
    Public Sub EnergiesComeFromEnthalpyEntropyAndCompressibility()
        Dim f = New Host(connect:=False).Case_.Flowsheet.Streams.Item("Gas").Fluid
        ' Both fluid and fluidPhase point at the Gas stream's fluid, so the special properties are
        ' worked out for the whole stream.
        Dim hy As New hyUtils.HYcallbacks With {.fluidPhase = f, .fluid = f}
        ' zRT uses the gas constant in J/(mol K): energy is H - zRT, Helmholtz energy also
        ' subtracts TS, and mass Gibbs energy divides H - TS by the molecular weight and
        ' multiplies by 1000, taking J/g to J/kg.
        Dim t = f.Temperature.GetValue("K"), h = f.MolarEnthalpy.GetValue("J/gmole"), s = f.MolarEntropy.GetValue("J/gmole-K"), zRT = f.Compressibility.Value * 8.314472 * t
        Dim special = Function(name As String, basis As String)
                          Dim p As New COProperty
                          p.init(name, 1)
                          Return p.getValueSpecialProps(hy, Qualif(name, "Overall", basis))
                      End Function
        Assert.Equal(h - zRT, special("energy", "mole"), 6)
        Assert.Equal(h - zRT - t * s, special("HelmholtzfreeEnergy", "mole"), 6)
        Assert.Equal((h - t * s) / f.MolecularWeightValue * 1000, special("GibbsFreeEnergy", "mass"), 4)
    End Sub

    <Fact>
    Public Sub AMaterialOffersItsExtendedPropertiesAndItsDuplicateKeepsThem()
        Dim h As New Host
        Dim mat As MaterialClass = h.Material("Feed1")
        ' Setting propIDs on the material's extended store makes octane appear in AvailableProps
        ' and PropCheck, and Duplicate carries it over to the copy.
        mat.extendedMaterial.propIDs = New String() {"octane"}
        Assert.Contains("octane", CType(mat.AvailableProps(), String()))
        Assert.Equal(New Boolean() {True}, CType(mat, ICapeThermoMaterialObject).PropCheck(New String() {"octane"}))
        Assert.Contains("octane", CType(CType(mat.Duplicate(), MaterialClass).AvailableProps(), String()))
    End Sub
End Class

' Runs conformance checks on CAPE-OPEN thermodynamic material objects for a five-component system.
' States are set with SetProp, properties are calculated and read back, and results are compared
' with hard-coded or file-based references. Each mismatch is reported through popUpError or a
' message box and the run continues. testTMObjects runs the stages in a fixed order on a feed
' object, a delta object and an optional product object. setMatObj must run before the property
' checks, because it fills m_supportedProps and puts each object into the reference two-phase
' state. GetAndCheck and SetAndCheck are the shared check primitives, steered by module fields
' such as m_allcomps, m_testingUnit and m_testOptions.
Imports CAPEOPEN
Imports CapeError

Partial Module Tests
    ''' <summary>
    ''' Reference pressure for every setup and check, in the SI units that CAPE-OPEN SetProp
    ''' expects, so 200000 Pa is 2 bar.
    ''' </summary>
    Private Const REFERENCE_P As Double = 200000.0#
    ''' <summary>
    ''' Reference temperature in K. setMatObj sets the delta object 0.1 K above this, and afterwards
    ''' runs testFugCoef back at exactly this value.
    ''' </summary>
    Private Const REFERENCE_T As Double = 300.0#
    ''' <summary>
    ''' Reference overall molar flow. testTHRM456 derives component flows from it as fraction times
    ''' flow, so the component with fraction 0.4 gets 40.
    ''' </summary>
    Private Const REFERENCE_MOL_FLOW As Double = 100.0#

    ''' <summary>
    ''' m_useOverall adds a pass in setMatObj that includes the Overall phase in CalcProp requests,
    ''' and it also decides whether argsSupportedByPP lets Overall-phase calculated properties
    ''' through. m_calcPropIndep makes moCalcPropCore issue one CalcProp per property instead of a
    ''' single batched call.
    ''' </summary>
    Public Structure TestOptions
        Public m_useOverall As Boolean
        Public m_calcPropIndep As Boolean
    End Structure

    Private g_calcType As String

    ''' <summary>
    ''' Component ids in the order benzene, biphenyl, hydrogen, methane, toluene. Every expected
    ''' per-component array passed with m_allcomps as compIds must be written in this order, not in
    ''' the material object's own order.
    ''' </summary>
    Private m_allcomps(4) As String
    ''' <summary>
    ''' Set from the testingUnit argument of testTMObjects. When true, extreme tests, direct phase
    ''' setup and the second pass are skipped, and set checks are limited to what the CO property
    ''' tables mark as settable.
    ''' </summary>
    Private m_testingUnit As Boolean

    ''' <summary>
    ''' Created in testTMObjects. showCOerror, GetCCAndCheck and CallToGetCC read error details
    ''' through it, so they depend on testTMObjects having run first.
    ''' </summary>
    Private m_errorUtils As CapeErrorUtils

    ''' <summary>
    ''' Assigned only when ComponentIds has exactly five entries, which are then taken by position
    ''' as hydrogen, methane, benzene, toluene and biphenyl. If the user continues with another
    ''' count, these keep whatever values they already had.
    ''' </summary>
    Private CompHYDROGEN As String, CompMETHANE As String, CompBENZENE As String, _
            CompTOLUENE As String, CompBIPHENYL As String

    ''' <summary>
    ''' Component names as they appear in the reference file. Their order must match the order of
    ''' the object's ComponentIds, because HYcompNameToPPcompName maps one onto the other by
    ''' position.
    ''' </summary>
    Private Const HyHYDROGEN As String = "Hydrogen", HyMETHANE As String = "Methane", _
            HyBENZENE As String = "Benzene", HyTOLUENE As String = "Toluene", _
            HyBIPHENYL As String = "Biphenyl"

    ''' <summary>
    ''' Per-property test outcome. testComponentConstants stores these, and ptsToString turns them
    ''' into display text.
    ''' </summary>
    Public Enum propTestStatusEnum
        ptsok
        ptsFAILED
        ptsBADVALUE
        ptsNOTTESTED
        ptsNOTIMPLEMENTED
    End Enum

    ''' <summary>
    ''' m_ConstProps and m_ConstPropResult are filled together by testComponentConstants, one entry
    ''' per component constant read from the reference file, and are handed out by
    ''' getConstPropResult.
    ''' </summary>
    Private m_ConstPropResult() As propTestStatusEnum, _
            m_NonConstPropResult() As propTestStatusEnum, m_ConstProps() As String

    ''' <summary>
    ''' Property names from GetPropList minus the exclusions made by removeNotSupportedProps.
    ''' setMatObj reloads this for each object it prepares, so after it returns the list reflects
    ''' the delta object. MoCalcProp, testCOMThermoProp and testDeriv filter against it.
    ''' </summary>
    Private m_supportedProps As Object

    ''' <summary>
    ''' Multiplies the tolerance that GetAndCheck passes to equalDoubleArrays, with zero treated as
    ''' 1. For example, a 0.02 tolerance with a factor of 1.5 becomes 0.03.
    ''' </summary>
    Public m_accuracyFactor As Double
    ''' <summary>
    ''' When set, removeNotSupportedProps drops volume derivatives and every ".Dmoles" derivative,
    ''' and MoCalcProp never requests surfaceTension.
    ''' </summary>
    Public m_isMF As Boolean
    ''' <summary>
    ''' When true, MoCalcProp repeats each phase's calculation with calcType "Pure" after the
    ''' "Mixture" call.
    ''' </summary>
    Private m_pureFailed As Boolean

    ''' <summary>
    ''' When set, removeNotSupportedProps excludes a fixed list of properties, and surfaceTension
    ''' and its derivatives are treated as single-phase, to be requested on Liquid.
    ''' </summary>
    Public g_testingAspen As Boolean

    ''' <summary>
    ''' Stays at its default (both flags False) until setTestsOptions is called, so callers must set
    ''' it before testTMObjects if they want either option.
    ''' </summary>
    Private m_testOptions As TestOptions

    ''' <summary>
    ''' Takes a value copy of the structure, so later changes to the caller's variable have no
    ''' effect until this is called again.
    ''' </summary>
    Public Sub setTestsOptions(ByRef top As TestOptions)
        m_testOptions = top
    End Sub

    Public Function ptsToString(ByRef propStatus As propTestStatusEnum) As String
        Select Case propStatus
            Case propTestStatusEnum.ptsok
                ptsToString = "OK"
            Case propTestStatusEnum.ptsFAILED
                ptsToString = "Failed"
            Case propTestStatusEnum.ptsBADVALUE
                ptsToString = "Bad Value"
            Case propTestStatusEnum.ptsNOTTESTED
                ptsToString = "Not tested"
            Case propTestStatusEnum.ptsNOTIMPLEMENTED
                ptsToString = "Not implemented"
        End Select
    End Function

    ''' <summary>
    ''' Returns the module arrays themselves, not copies. They stay Nothing until
    ''' testComponentConstants has run.
    ''' </summary>
    Public Sub getConstPropResult(ByRef props() As String, ByRef propStatus() As propTestStatusEnum)
        props = m_ConstProps
        propStatus = m_ConstPropResult
    End Sub

    Public Sub getNonConstPropResult(ByRef props() As String, ByRef propStatus() As propTestStatusEnum)
        propStatus = m_NonConstPropResult
    End Sub

    ''' <summary>
    ''' Entry point. The order matters: m_testingUnit must be set before extremeTests reads it;
    ''' setMatObj must fill m_supportedProps and set the reference state before testTHRM456; and
    ''' failingCalls runs last on the feed because it removes the fraction and flow results. When
    ''' prodMatObj is given, it is checked against the same references.
    ''' </summary>
    Public Sub testTMObjects(ByRef feedMatobj As ICapeThermoMaterialObject, _
            ByRef deltaFeedMatobj As ICapeThermoMaterialObject, _
            ByRef prodMatObj As ICapeThermoMaterialObject, _
            Optional ByRef testingUnit As Boolean = False)
        ' An error that no called routine handles ends the whole run with one popup. Later stages
        ' are then skipped.
        On Error GoTo lbl_exit

        ' Both objects are created by ProgID through COM late binding. m_errorUtils must exist
        ' before any routine that extracts error details.
        m_error = CreateObject("CapeError.CapeErrorCO")
        m_errorUtils = CreateObject("CapeError.CapeErrorUtils")

        Dim comps As Object

        comps = feedMatobj.ComponentIds
        ' With a different component count the user may still go on, but the Comp* names and
        ' therefore m_allcomps are then not rebuilt from this object.
        If varLength(comps) <> 5 Then
            If MsgBox("tests is only designed for 5 components. Do you want to try any way?", MsgBoxStyle.YesNo) = MsgBoxResult.No Then
                Exit Sub
            End If
        Else
            CompHYDROGEN = comps(0)
            CompMETHANE = comps(1)
            CompBENZENE = comps(2)
            CompTOLUENE = comps(3)
            CompBIPHENYL = comps(4)
        End If

        '///////////////////////////////////////////
        m_allcomps(0) = CompBENZENE
        m_allcomps(1) = CompBIPHENYL
        m_allcomps(2) = CompHYDROGEN
        m_allcomps(3) = CompMETHANE
        m_allcomps(4) = CompTOLUENE

        ' extremeTests and the check routines read this field, so it is assigned before any of
        ' them runs.
        m_testingUnit = testingUnit
        extremeTests(feedMatobj)
        ' Prepares both the feed and delta objects and runs testFugCoef on the feed. Every later
        ' stage relies on the state and the m_supportedProps list it leaves behind.
        setMatObj(feedMatobj, deltaFeedMatobj, testingUnit)
        testTHRM456(feedMatobj, deltaFeedMatobj)
        testComponentConstants(feedMatobj)
        ' Removes the fraction and flow results from the feed object, so no check that needs those
        ' results may run on the feed afterwards.
        failingCalls(feedMatobj)

        ' Without a product object, only the feed and delta objects are tested.
        If prodMatObj Is Nothing Then
            Exit Sub
        End If

        testDup(prodMatObj)
        testProps(prodMatObj)

        ' The product object is held to the same reference values. deltaFeedMatobj is used again
        ' for the component-constant comparison inside testTHRM456.
        testTHRM456(prodMatObj, deltaFeedMatobj)

        Exit Sub
lbl_exit:
        popUpError(100, "Error while testing the unit.", Nothing)

    End Sub

    ''' <summary>
    ''' Calculates the liquid pressure derivative of the fugacity coefficient at 300 K and only 510
    ''' Pa, for a liquid dominated by one component. The value read back is not compared; the test
    ''' passes if CalcProp and GetProp do not raise. It runs only when the object lists the property
    ''' and no unit is being tested.
    ''' </summary>
    Public Sub extremeTests(ByRef mo As ICapeThermoMaterialObject)
        Dim ppProps As Object

        ppProps = mo.AvailableProps()
        If contains(ppProps, "fugacityCoefficient.Dpressure") _
                AndAlso Not m_testingUnit Then
            Dim dLnFCoDP As Object
            Dim x(4) As Double
            Dim props(0) As String
            Dim phases(0) As String

            ' The handler sits inside the If block and is reached only through an error, because
            ' the normal path leaves by Exit Sub just before the label.
            On Error GoTo ErrPpFUGACITYCOEFFICIENTDPRESSURE

            mo.SetProp("temperature", "Overall", Nothing, "Mixture", Nothing, _
                    SASetProp(REFERENCE_T))
            mo.SetProp("pressure", "Overall", Nothing, "Mixture", Nothing, _
                    SASetProp(510.0#))
            ' With compIds Nothing, SetProp takes the array in ComponentIds order, so x(2), the
            ' third component, dominates at about 0.995.
            x(0) = 0.0009470015402726
            x(1) = 0.0008252337002603
            x(2) = 0.9948464528673
            x(3) = 0.3293172810443
            x(4) = 0.000365002298364
            mo.SetProp("fraction", "Liquid", Nothing, Nothing, "mole", x)

            props(0) = "fugacityCoefficient.Dpressure"
            phases(0) = "Liquid"

            mo.CalcProp(props, phases, "Mixture")

            dLnFCoDP = mo.GetProp("fugacityCoefficient.Dpressure", "Liquid", _
                    Nothing, "Mixture", Nothing)

            Exit Sub
ErrPpFUGACITYCOEFFICIENTDPRESSURE:
            popUpError(100, "error calculating " & "PpFUGACITYCOEFFICIENTDPRESSURE", "extremeTests")
        End If

    End Sub

    Public Sub testGCORaiseError()
    End Sub

    ''' <summary>
    ''' Sets explicit overall, vapor and liquid compositions for three named components at 273.15 K
    ''' and 100000 Pa. It then checks the vapor enthalpy and reads fugacity coefficients and their
    ''' mole derivatives. The compositions must use the same compName order in every SetProp call,
    ''' because the arrays are positional.
    ''' </summary>
    Public Sub testCOProp(ByRef mo As ICapeThermoMaterialObject)
        Dim i As Integer

        Dim T As Double 'K
        Dim compName(2) As String
        Dim calctpe As String
        Dim fracMolar(2) As Double
        Dim props(1) As String
        Dim phases As Object
        Dim dLnFugCoef(2) As Double

        On Error GoTo err_exit

        T = 273.15

        compName(0) = "Propane"
        compName(1) = CompBENZENE
        compName(2) = CompMETHANE
        calctpe = "Mixture"

        props(0) = "enthalpy"
        props(1) = "entropy"
        phases = New String() {"Liquid", "Vapor"}

        'Test Flash
        fracMolar(0) = 0.3
        fracMolar(1) = 0.3
        fracMolar(2) = 0.4

        'Set  all overall composition 30-30-40 mol
        mo.SetProp("fraction", "Overall", compName, Nothing, "mole", fracMolar)

        fracMolar(0) = 0.399539676571332
        fracMolar(1) = 0.0346751995515725
        fracMolar(2) = 0.565785123877096

        'Set  vapor phase composition 40-3.5-56.5 mol
        mo.SetProp("fraction", "Vapor", compName, Nothing, "mole", fracMolar)

        fracMolar(0) = 0.061056558743137
        fracMolar(1) = 0.93690804565259
        fracMolar(2) = 0.00203539560427256

        'Set  liquid phase composition 6-94-0 mol
        mo.SetProp("fraction", "Liquid", compName, Nothing, "mole", fracMolar)
        mo.SetProp("temperature", "Overall", Nothing, "Mixture", Nothing, _
                SASetProp(T))
        mo.SetProp("pressure", "Overall", Nothing, "Mixture", Nothing, _
                SASetProp(100000.0#))
        mo.CalcProp(props, phases, "Mixture")
        ' No tolerance is passed, so GetAndCheck uses its default relative error of 0.001 around
        ' -82340.26 J/mol.
        GetAndCheck(mo, "enthalpy", "Vapor", Nothing, _
                calctpe, "mole", -82340.263898216) 'J/gmol

        props(0) = "fugacityCoefficient"
        props(1) = "FUGACITYCOEFFICIENT.Dmoles"

        mo.CalcProp(props, phases, "Mixture")
        GetAndCheck(mo, "fugacityCoefficient", "Liquid", compName, _
                calctpe, Nothing, dLnFugCoef)

        mo.GetProp(props(1), "Liquid", compName, calctpe, Nothing)

        ' The two pressures 99999 and 100001 Pa bracket the 100000 Pa state by 1 Pa each way, so
        ' lnF0 and lnF1 are fugacity coefficients 2 Pa apart.
        mo.SetProp("pressure", "Overall", Nothing, "Mixture", Nothing, SASetProp(99999.0#))

        props(0) = "fugacityCoefficient"
        props(1) = "fugacityCoefficient.Dpressure"
        mo.CalcProp(props, phases, "Mixture")
        Dim lnF0 As Object
        lnF0 = GetAndCheck(mo, "fugacityCoefficient", "Liquid", compName, _
        calctpe, Nothing, dLnFugCoef)

        mo.SetProp("pressure", "Overall", Nothing, "Mixture", Nothing, SASetProp(100001.0#))
        mo.CalcProp(props, phases, "Mixture")
        Dim lnF1 As Object
        lnF1 = GetAndCheck(mo, "fugacityCoefficient", "Liquid", compName, _
                calctpe, Nothing, dLnFugCoef)

        Dim avgLnF As Object 'interpolating lnF between the 2 previous state
        ReDim avgLnF(2)
        For i = LBound(compName) To UBound(compName)
            avgLnF(i) = (lnF1(i) - lnF0(i)) / 2
        Next
        Exit Sub
err_exit:
        popUpError(100, "error testing coproppack", "coproppack")
    End Sub

    ''' <summary>
    ''' Finds the position of the reference-file name in the fixed Hy list and returns the object's
    ''' component id at that same position. For example, "Benzene" is at position 2 and maps to
    ''' ComponentIds(2). This holds only when the object lists its components in the same order as
    ''' the Hy constants.
    ''' </summary>
    Public Function HYcompNameToPPcompName(ByRef mo As ICapeThermoMaterialObject, _
        ByRef HYcompName As String) As String
        Dim i As Integer
        Dim comps As Object

        comps = mo.ComponentIds
        Dim implementedHYcomponents As Object
        ReDim implementedHYcomponents(4)
        implementedHYcomponents(0) = HyHYDROGEN
        implementedHYcomponents(1) = HyMETHANE
        implementedHYcomponents(2) = HyBENZENE
        implementedHYcomponents(3) = HyTOLUENE
        implementedHYcomponents(4) = HyBIPHENYL

        i = findPosition(implementedHYcomponents, HYcompName)
        HYcompNameToPPcompName = comps(i)
    End Function

    '////////////////////////////////////////////////////////////////////////////////////////////////
    Public Sub subtractLists(ByRef main As Object, ByRef excludedlist As Object)
        ' Reports the whole exclusion list once, then removes each entry from main through
        ' removeIfExisting. A Nothing list does neither.
        Dim i As Integer

        If Not IsNothing(excludedlist) Then

            popUpError(100, "These properties won't be tested " & _
                    variantToStrAlways(excludedlist))
            For i = LBound(excludedlist) To UBound(excludedlist)
                removeIfExisting(main, excludedlist(i))
            Next
        End If
    End Sub

    ''' <summary>
    ''' Builds one exclusion list and removes it from m_supportedProps in a single subtractLists
    ''' call. speedOfsound is removed first and silently, without being reported.
    ''' </summary>
    Public Sub removeNotSupportedProps()

        removeIfExisting(m_supportedProps, "speedOfsound")

        Dim excludedlist As Object

        ' These names are excluded only when g_testingAspen is set. The list is built with
        ' addToVariant starting from Nothing.
        If g_testingAspen Then
            addToVariant(excludedlist, "normalBoilingPoint")
            addToVariant(excludedlist, "molecularWeight")
            addToVariant(excludedlist, "vaporPressure")
            addToVariant(excludedlist, "diffusionCoefficient")
            addToVariant(excludedlist, "diffusionCoefficient.Dtemperature")
            addToVariant(excludedlist, "diffusionCoefficient.Dpressure")
            addToVariant(excludedlist, "diffusionCoefficient.Dmoles")
            addToVariant(excludedlist, "diffusionCoefficient.Dmolfraction")
            addToVariant(excludedlist, "surfaceTension.Dtemperature")
            addToVariant(excludedlist, "surfaceTension.Dpressure")

            addToVariant(excludedlist, "surfaceTension.Dmoles")
            addToVariant(excludedlist, "surfaceTension.DmolFraction")
            addToVariant(excludedlist, "enthalpy.Dtemperature")
            addToVariant(excludedlist, "pH")
            addToVariant(excludedlist, "solubilityIndex")

        End If

        Dim i As Int16

        ' The loop only collects names and removes nothing while iterating. Because removal
        ' happens afterwards, the backward direction does not affect the result.
        For i = UBound(m_supportedProps) To LBound(m_supportedProps) Step -1
            If g_testingAspen Then
                ' Text comparison makes the substring tests case-insensitive. Because And binds
                ' tighter than Or, the density clause reads as "has density as its root but is not
                ' density itself". The first two clauses match on the substring alone.
                If InStr(1, m_supportedProps(i), "activityCoefficient.D", CompareMethod.Text) > 0 Or _
                        InStr(1, m_supportedProps(i), "thermalConductivity", CompareMethod.Text) > 0 Or _
                        hasAsRootProperty(m_supportedProps(i), "density") And _
                        Not sameId(m_supportedProps(i), "density") Then
                    addToVariant(excludedlist, m_supportedProps(i))
                End If
            Else
                ' Under m_isMF, any name containing "volume.D" or ".Dmoles" is excluded, for
                ' example "enthalpy.Dmoles".
                If m_isMF Then
                    If InStr(1, m_supportedProps(i), "volume.D", CompareMethod.Text) > 0 Or _
                            InStr(1, m_supportedProps(i), ".Dmoles", CompareMethod.Text) > 0 Then
                        addToVariant(excludedlist, m_supportedProps(i))
                    End If
                End If
            End If

        Next

        ' If nothing was collected, excludedlist is still Nothing and subtractLists leaves
        ' m_supportedProps unchanged.
        subtractLists(m_supportedProps, excludedlist)
    End Sub

    ''' <summary>
    ''' Prepares the feed object and then the delta object in turn: reload the property list, set
    ''' overall composition, temperature, pressure and, outside unit tests, explicit phase states,
    ''' then total flow. It then requests calculations in grouped passes and checks that PhaseIds is
    ''' exactly Vapor and Liquid. Temperature rises 0.1 K per object, from 300 to 300.1 to 300.2, so
    ''' the final testFugCoef call at mObjT - 0.2 runs at 300.0 K.
    ''' </summary>
    Public Sub setMatObj(ByRef matobj As ICapeThermoMaterialObject, ByRef deltaMatObj As ICapeThermoMaterialObject, Optional ByRef testingUnit As Boolean = False)
        On Error GoTo lbl_error

        Dim mo As ICapeThermoMaterialObject
        Dim i As Integer
        Dim phaseLbls As Object
        Dim mObjT As Double
        Dim presentPhases As Object
        Dim retlbls As Boolean
        Dim iPhase As Integer
        Dim props() As String
        Dim N As Int32, propN As String, maxP As Object
        Dim phaseForprops As Object, twoPhasePass As Boolean
        Dim withOverall As Boolean

        mObjT = REFERENCE_T

        Dim lmo As Integer, moArray(1) As ICapeThermoMaterialObject
        moArray(0) = matobj
        moArray(1) = deltaMatObj

        Dim comps(4) As String
        Dim fracMolar(4) As Double
        Dim phases(1) As String

        For lmo = 0 To 1
            mo = moArray(lmo)

            ' m_supportedProps is replaced for each object, so MoCalcProp filters each object
            ' against its own list.
            m_supportedProps = mo.GetPropList()
            removeNotSupportedProps()

            comps(0) = CompBENZENE
            comps(1) = CompBIPHENYL
            comps(2) = CompHYDROGEN
            comps(3) = CompMETHANE
            comps(4) = CompTOLUENE

            ' Overall mole fractions in m_allcomps order: benzene 0, biphenyl 0.1, hydrogen 0.2,
            ' methane 0.3, toluene 0.4. testFugCoef and GetAndCheck rely on benzene being the zero
            ' entry.
            fracMolar(0) = 0.0#
            fracMolar(1) = 0.1
            fracMolar(2) = 0.2
            fracMolar(3) = 0.3
            fracMolar(4) = 0.4
            'retrieve and set the composition of Overall Phase to make sure that
            'Overall Phase composition is consistent before the flash on T and P

            mo.SetProp("fraction", "Overall", comps, Nothing, "mole", fracMolar)
            ' The value read back is discarded. This only checks that the overall fractions can be
            ' read after being set.
            matobj.GetProp("fraction", "Overall", comps, Nothing, "mole")

            mo.SetProp("temperature", "Overall", Nothing, "Mixture", Nothing, _
                    SASetProp(mObjT))
            mo.SetProp("pressure", "Overall", Nothing, "Mixture", Nothing, _
                    SASetProp(REFERENCE_P))

            ' Outside unit tests, both phases get temperature, pressure, compositions and a vapor
            ' mole fraction directly, so properties can be calculated without an equilibrium call.
            If Not testingUnit Then
                mo.SetProp("temperature", "Vapor", Nothing, "Mixture", Nothing, _
                        SASetProp(mObjT))
                mo.SetProp("temperature", "Liquid", Nothing, "Mixture", Nothing, _
                        SASetProp(mObjT))
                mo.SetProp("pressure", "Vapor", Nothing, "Mixture", Nothing, _
                        SASetProp(REFERENCE_P))
                mo.SetProp("pressure", "Liquid", Nothing, "Mixture", Nothing, _
                        SASetProp(REFERENCE_P))

                fracMolar(0) = 0.0#
                fracMolar(1) = 0.00000616501471439048
                fracMolar(2) = 0.394077747002612
                fracMolar(3) = 0.58852807190438
                fracMolar(4) = 0.0173880160782935
                mo.SetProp("fraction", "Vapor", comps, Nothing, "mole", fracMolar)

                fracMolar(0) = 0.0#
                fracMolar(1) = 0.202955036724446
                fracMolar(2) = 0.000174865050509483
                fracMolar(3) = 0.00292750304735906
                fracMolar(4) = 0.793942595177685
                mo.SetProp("fraction", "Liquid", comps, Nothing, "mole", fracMolar)

                ' getTests later expects this vapor mole phase fraction back, and 0.507295...
                ' times the reference flow of 100 gives the vapor flow of 50.7295 it checks.
                mo.SetProp("phaseFraction", "Vapor", Nothing, Nothing, "mole", SASetProp(0.507295474367016))

            End If

            ' Total flow is set after the compositions, so the component flows derive from the
            ' fractions just set.
            mo.SetProp("totalFlow", "Overall", Nothing, Nothing, "mole", SASetProp(REFERENCE_MOL_FLOW))
            props = mo.GetPropList()

            phases(0) = "Liquid"
            phases(1) = "Vapor"
            phaseForprops = phases

            ' A value of 1 makes the inner loop run twice, without and with Overall. A value of 0
            ' runs it once without.
            presentPhases = IIf(m_testOptions.m_useOverall, 1, 0)
            ' Pass 1 requests single-phase properties on Vapor and Liquid, with Overall appended
            ' when required. Pass 2 requests two-phase properties on "VaporLiquid" and never adds
            ' Overall.
            For iPhase = 1 To 2
                twoPhasePass = iPhase = 2
                If twoPhasePass Then
                    ReDim phaseForprops(0)
                    phaseForprops(0) = "VaporLiquid"
                Else
                    ReDim phaseForprops(1)
                    phaseForprops(0) = "Vapor"
                    phaseForprops(1) = "Liquid"
                End If
                For i = 0 To presentPhases
                    withOverall = i = 1
                    If Not twoPhasePass Then
                        If withOverall Then
                            ' ReDim Preserve keeps Vapor and Liquid in the first two slots and
                            ' adds or drops the third, Overall slot as needed.
                            ReDim Preserve phaseForprops(2)
                            phaseForprops(2) = "Overall"
                        Else
                            ReDim Preserve phaseForprops(1)
                        End If
                    End If

                    props = Nothing
                    For N = LBound(m_supportedProps) To UBound(m_supportedProps)
                        propN = m_supportedProps(N)
                        ' A property joins the group only if it can be calculated, its two-phase
                        ' nature matches the current pass, and, when m_useOverall is on, whether
                        ' it accepts Overall matches whether this is the Overall round. Not binds
                        ' tighter than Or here.
                        If mayBeCalculated(propN) AndAlso twoPhasePass = _
                                flexibleAcceptsTwoPhase(propN) _
                                AndAlso (Not m_testOptions.m_useOverall Or _
                                withOverall = acceptsOverall(propN)) Then
                            addToVariant(props, propN)
                        End If
                    Next

                    ' If no property qualifies, props stays Nothing and no calculation is made for
                    ' that combination.
                    If Not IsNothing(props) Then
                        maxP = 28 'vba is not able to handle more than about 30 props
                        maxP = varLength(props)
                        ReDim Preserve props(maxP - 1)
                        ' Old results are removed first, so the values read later come from this
                        ' calculation and not from earlier state.
                        mo.RemoveResults(props)
                        MoCalcProp(mo, props, phaseForprops)
                    End If
                Next
            Next

            phaseLbls = mo.PhaseIds
            retlbls = False
            ' The check passes for exactly two labels, Vapor and Liquid, in either order. Any
            ' other list is reported but does not stop setup.
            If varLength(phaseLbls) = 2 Then
                If contains(phaseLbls, "Vapor") And contains(phaseLbls, "Liquid") Then
                    retlbls = True
                End If
            End If
            If Not retlbls Then
                popUpError(100, "PhaseIds returns a invalid list:" & _
                    variantToStrAlways(phaseLbls))
            End If

            mObjT = mObjT + 0.1
        Next
        ' testFugCoef is skipped for units, and its expected values hold only for the phase states
        ' set above.
        If Not testingUnit Then
            testFugCoef(matobj, mObjT - 0.2, REFERENCE_P)
        End If
        Exit Sub
' After this popup, any object not yet prepared stays unprepared and testFugCoef does not run.
lbl_error:
        popUpError(100, "error setting MatObj for testing", "setMatObj")
    End Sub

    ''' <summary>
    ''' Same as acceptsTwoPhase, except that under g_testingAspen surfaceTension and every property
    ''' rooted in it count as single-phase.
    ''' </summary>
    Private Function flexibleAcceptsTwoPhase(ByRef prop As String) As Boolean
        If g_testingAspen And hasAsRootProperty(prop, "surfaceTension") Then
            flexibleAcceptsTwoPhase = False
        Else
            flexibleAcceptsTwoPhase = acceptsTwoPhase(prop)
        End If
    End Function


    ''' <summary>
    ''' Uses getValidPhase unless flexibleAcceptsTwoPhase has turned off a property that normally
    ''' accepts two phases. In that case Liquid is used, for example surfaceTension under
    ''' g_testingAspen.
    ''' </summary>
    Private Function PhaseForProp(ByRef prop As String) As String

        Dim phase As String

        phase = getValidPhase(prop)
        If Not flexibleAcceptsTwoPhase(prop) And acceptsTwoPhase(prop) Then
            phase = "Liquid"
        End If

        PhaseForProp = phase
    End Function
    '//////////////////////////////////////////////////////////////////////////////////
    Public Sub MoCalcProp(ByRef mo As ICapeThermoMaterialObject, _
            ByVal props As Object, ByVal phases As Object)
        ' Issues calculations one phase at a time, so one failing phase is reported and the others
        ' still run; the handler resumes at the next statement. Property names not in
        ' m_supportedProps are dropped before any call.
        Dim i As Int16
        Dim phase(0) As String
        Dim phaseProps() As String
        Dim nPhases As Object
        Dim calctpe As String
        Dim maxC As Int16
        Dim pq As PropQualif

        On Error GoTo lbl_error2
        calctpe = "Mixture"


        For i = LBound(props) To UBound(props)
            If Not contains(m_supportedProps, props(i)) Then
                removeFromVariant(props, props(i))
            End If

        Next

        For i = LBound(phases) To UBound(phases)
            phase(0) = phases(i)
            phaseProps = props
            ' surfaceTension is never sent for the vapor phase, nor at all when m_isMF is set.
            If sameId(phase(0), "Vapor") Or m_isMF Then
                removeIfExisting(phaseProps, "surfaceTension")
            End If
            calctpe = "Mixture"
            nPhases = varLength(phaseProps)

            ' Trims the array to the counted number of names, so the call receives exactly the
            ' remaining property names.
            ReDim Preserve phaseProps(nPhases - 1)
            moCalcPropCore(mo, phaseProps, phase, calctpe)

            ' When m_pureFailed is set, each phase is also calculated with calcType "Pure", using
            ' the same property list.
            If m_pureFailed Then
                calctpe = "Pure"
                moCalcPropCore(mo, phaseProps, phase, calctpe)
                m_pureFailed = True
            End If
        Next

        ReDim Preserve phaseProps(maxC)

        props(0) = "viscosity"
        Exit Sub
' For the error report, the phase list is cut to its first entry when surfaceTension is involved.
' Resume Next then carries on after the statement that failed.
lbl_error2:
        If contains(props, "surfaceTension") Then
            ReDim Preserve phases(0)
        End If

        loadPropQualif(pq, props, phases, calctpe, "mole", Nothing, False)

        popUpError(100, "calcprop " & propQualifToStrAlways(pq) & "failed")

        Resume Next
    End Sub

    ''' <summary>
    ''' In independent mode, each property gets its own CalcProp and an immediate GetPropAuto read
    ''' on the first phase. phases1 holds the single property name for that call. Errors show a
    ''' message box and resume, so the remaining properties still run. In batched mode no handler is
    ''' installed here, so a failure reaches the caller's handler.
    ''' </summary>
    Public Sub moCalcPropCore(ByRef mo As ICapeThermoMaterialObject, _
        ByVal props As Object, _
        ByVal phases As Object, ByVal ct As String)

        Dim phases1(0) As String, i As Integer

        If m_testOptions.m_calcPropIndep Then

            On Error GoTo lbl_exit
            For i = LBound(props) To UBound(props)
                phases1(0) = props(i)
                mo.CalcProp(phases1, phases, ct)
                GetPropAuto(mo, phases1(0), phases(0))
            Next
            Exit Sub
        Else
            mo.CalcProp(props, phases, ct)

        End If
        Exit Sub
lbl_exit:
        MsgBox("CalcProp failed:" & _
            phases1(0) & _
            ", " & _
            variantToStrAlways(phases), MsgBoxStyle.OkOnly, Nothing)
        Resume Next
    End Sub

    ''' <summary>
    ''' Expected fugacity and activity coefficients at the setMatObj state, in m_allcomps order.
    ''' Index 0 is benzene, whose mole fraction was set to 0; GetAndCheck zeroes both expected and
    ''' actual values at a zero-fraction position, so that entry cannot fail. The function returns
    ''' the vapor fugacity coefficients from the first check.
    ''' </summary>
    Public Function testFugCoef(ByRef matobj As ICapeThermoMaterialObject, _
            ByVal T As Double, ByVal p As Double) As Object

        Dim liqFugCoef(4) As Double, vapFugCoef(4) As Double

        vapFugCoef(2) = 1.0035 : vapFugCoef(3) = 0.99707
        vapFugCoef(0) = Math.Exp(MIN_FUG)
        vapFugCoef(4) = 0.97324 : vapFugCoef(1) = 0.9552

        liqFugCoef(2) = 2379.4 : liqFugCoef(3) = 186.08
        liqFugCoef(0) = Math.Exp(MIN_FUG)
        liqFugCoef(4) = 0.0209 : liqFugCoef(1) = 0.0000239

        testFugCoef = testCOMThermoProp(matobj, "fugacityCoefficient", T, p, vapFugCoef, liqFugCoef)

        Dim actCoef(4) As Double
        actCoef(2) = 2376.1 : actCoef(3) = 186.72
        actCoef(0) = Math.Exp(MIN_FUG)
        actCoef(4) = 1.0032 : actCoef(1) = 1.0331

        ' Activity coefficients are checked for the liquid only. "activity" has no reference, so
        ' only the shape of its result is checked.
        testCOMThermoProp(matobj, "activityCoefficient", T, p, Nothing, actCoef)
        testCOMThermoProp(matobj, "activity", T, p, Nothing, Nothing)

        Dim i As Integer

        ' Converts the same references for the logarithmic property. For example, ln(0.99707) is
        ' about -0.00293.
        For i = 0 To 4
            vapFugCoef(i) = Math.Log(vapFugCoef(i))
            liqFugCoef(i) = Math.Log(liqFugCoef(i))
        Next

        testCOMThermoProp(matobj, "logFugacityCoefficient", _
        T, p, vapFugCoef, liqFugCoef)

        Dim dLnTfDT(4) As Double, dVmT(4) As Double

        dLnTfDT(2) = 78982.0707230963
        dLnTfDT(3) = 117307.50235716
        dLnTfDT(0) = 9.59358256760547E-101
        dLnTfDT(4) = 3380.26531290098
        dLnTfDT(1) = 1.1750642912063

        dVmT(2) = 69883.7727353648
        dVmT(3) = 102692.73420686
        dVmT(0) = 9.59358256760547E-101
        dVmT(4) = 3358.28577743917
        dVmT(1) = 1.15236572500155

        ' Checked only when the object lists fugacity among its available properties. The same
        ' arrays are reused as references.
        If contains(matobj.AvailableProps(), "fugacity") Then
            testCOMThermoProp(matobj, "fugacity", _
            T, p, dLnTfDT, dVmT)
        End If
    End Function

    ''' <summary>
    ''' Works on a duplicate at pressure p + 2 Pa, so the caller's object keeps its state. The vapor
    ''' tolerance is 0.001 and the liquid tolerance 0.2, both doubled for names starting with "log".
    ''' GetAndCheck replaces these with its own fixed tolerances for fugacity, fugacityCoefficient
    ''' and logFugacityCoefficient.
    ''' </summary>
    Public Function testCOMThermoProp(ByRef matobj As ICapeThermoMaterialObject, ByRef propName As String, _
    ByVal T As Double, ByVal p As Double, ByRef expectedVapVal As Object, ByRef expectedLiqVal As Object) As Object

        On Error GoTo ErrCrash

        If Not contains(m_supportedProps, propName) Then
            Exit Function
        End If

        Dim mo As ICapeThermoMaterialObject, props() As String
        Dim phas() As String
        Dim mult As Double

        mo = matobj.Duplicate()

        SetAndCheck(mo, "temperature", "Overall", Nothing, "Mixture", Nothing, _
                T)
        SetAndCheck(mo, "pressure", "Overall", Nothing, "Mixture", Nothing, _
                p + 2.0#)

        ReDim props(0)
        props(0) = propName

        ReDim phas(0)
        mult = 1.0#

        ' Binary comparison at position 1 makes this a case-sensitive prefix test.
        ' "logFugacityCoefficient" gets mult 2, but "LogX" would not.
        If InStr(1, propName, "log", CompareMethod.Binary) = 1 Then
            mult = 2.0#
        End If

        ' Names containing "activity" skip the vapor check and, further down, the combined
        ' two-phase pass. For those names the return value stays Nothing.
        If InStr(1, propName, "activity", CompareMethod.Binary) < 1 Then
            phas(0) = "Vapor"
            MoCalcProp(mo, props, phas)
            testCOMThermoProp = GetAndCheck(mo, propName, phas(0), m_allcomps, "Mixture", Nothing, _
                    expectedVapVal, 0.001 * mult)
        End If

        phas(0) = "Liquid"
        MoCalcProp(mo, props, phas)
        GetAndCheck(mo, propName, phas(0), m_allcomps, "Mixture", Nothing, _
                expectedLiqVal, 0.2 * mult)

        If InStr(1, propName, "activity", CompareMethod.Binary) >= 1 Then
            Exit Function
        End If

        ' Requests both phases in one call and rechecks the vapor values, which must still match
        ' after the liquid calculation. MoCalcProp still splits the request into one call per
        ' phase.
        ReDim phas(1)
        phas(0) = "Vapor"
        phas(1) = "Liquid"

        MoCalcProp(mo, props, phas)

        GetAndCheck(mo, propName, "Vapor", m_allcomps, "Mixture", Nothing, _
                expectedVapVal, 0.001 * mult)

        Exit Function
ErrCrash:
        popUpError(100, "crash in testFugCoef", Nothing)
    End Function

    ''' <summary>
    ''' First exercises the basic interface calls, whose errors go to lbl_error. The handler then
    ''' switches to lbl_exit2 for calls that use unknown property names or a Nothing phase entry,
    ''' where an error is the expected outcome. If those later calls succeed, the routine ends
    ''' without a message.
    ''' </summary>
    Public Sub testProps(ByRef matobj As ICapeThermoMaterialObject)
        On Error GoTo lbl_error

        If matobj Is Nothing Then
            Exit Sub
        End If

        Dim prop() As String, phase() As String

        ReDim prop(3)
        prop(0) = "fugacityCoefficient"
        prop(1) = "heatCapacity"
        prop(2) = "enthalpy"
        prop(3) = "entropy"

        ReDim phase(1)
        phase(0) = "Vapor"
        phase(1) = "Liquid"

        matobj.CalcProp(prop, phase, "Mixture")
        matobj.PropCheck(prop)

        ' Growing to five entries keeps the middle ones, so PropCheck sees "wontBeFound",
        ' heatCapacity, enthalpy and entropy twice: an unknown name and a duplicate in one call.
        ReDim Preserve prop(4)
        prop(0) = "wontBeFound"
        prop(4) = "entropy"

        matobj.PropCheck(prop)
        matobj.AvailableProps()
        matobj.GetPropList()

        On Error GoTo lbl_exit2

        prop(0) = "energy"
        prop(2) = "GibbsFreeEnergy"
        matobj.CalcProp(prop, phase, "Mixture")

        prop(0) = "enthalpy"
        prop(2) = "pressure"
        ' The second phase entry becomes Nothing while the first stays Vapor.
        phase(1) = Nothing
        matobj.CalcProp(prop, phase, "Mixture")
        Exit Sub

lbl_error:
        popUpError(100, "error testing material object functions", Nothing)
        Exit Sub
lbl_exit2:
        popUpError(100, "Exception send as expected", Nothing)
    End Sub

    ''' <summary>
    ''' Builds reference states for the mixture, then runs getTests and a set of set-and-read-back
    ''' checks six times per pass. Between retries the object is duplicated (retries 3 and 5), has
    ''' its results removed (retries 1, 4 and 5), and from retry 6 on uses calcType "Pure". Because
    ''' mx is never reset, a second pass runs entirely with "Pure". A final block sets further
    ''' states twice, the second time on a duplicate.
    ''' </summary>
    Private Sub testTHRM456(ByRef matobj As ICapeThermoMaterialObject, _
        ByRef deltaMatObj As ICapeThermoMaterialObject)
        Dim hcoIcrit() As String
        Dim j As Integer
        Dim mx As String
        Dim ff() As Double, ogKV() As Double
        Dim fracMolar() As Double, vFracMolar() As Double, lFracMolar() As Double, mf() As Double
        Dim H() As Double, myH() As Double
        Dim mvtm As Object, noComps As Object, res As Object, vals As Object
        Dim comptm() As Object, coIc As Object, comps As Object
        Dim compInd1 As Integer, compInd2 As Integer
        Dim mv() As Double, HV() As Double, HL() As Double
        Dim mt As Double, vmt As Double, mult As Double, lrMass As Double
        Dim nRetries As Integer, nPasses As Integer, iPass As Integer, iRetry As Integer
        Dim dup As ICapeThermoMaterialObject
        Dim ret As MsgBoxResult, doneType As String
        Dim fugV As Object, fugL As Object
        Dim dFugDTV As Object, dFugDTL As Object, dFugDPV As Object, dFugDPL As Object

        ' Reference K-values per component, and their natural logs for logKvalues. ogKV(2) is
        ' ln(1.0) = 0.
        ReDim ff(UBound(matobj.ComponentIds))
        ff(0) = 1992.561631
        ff(1) = 162.4508946
        ff(2) = 1.0
        ff(3) = 0.0218
        ff(4) = 0.0000288

        ReDim ogKV(UBound(matobj.ComponentIds))
        For j = 0 To 4
            ogKV(j) = Math.Log(ff(j))
        Next

        On Error GoTo lbl_error

        ReDim fracMolar(4)
        fracMolar(0) = 0
        fracMolar(1) = 0.1
        fracMolar(2) = 0.2
        fracMolar(3) = 0.3
        fracMolar(4) = 0.4

        ReDim vFracMolar(4)
        ' The same fractions in object order (hydrogen, methane, benzene, toluene, biphenyl): 0.2,
        ' 0.3, 0, 0.4, 0.1. getTests checks these with compIds Nothing, against fracMolar in
        ' m_allcomps order.
        vFracMolar(0) = fracMolar(2)
        vFracMolar(1) = fracMolar(3)
        vFracMolar(2) = fracMolar(0)
        vFracMolar(3) = fracMolar(4)
        vFracMolar(4) = fracMolar(1)

        ReDim lFracMolar(4)
        lFracMolar(0) = 0
        lFracMolar(1) = 0.0000803012539300469
        lFracMolar(2) = 0.067103952251361
        lFracMolar(3) = 0.797490861275612
        lFracMolar(4) = 0.135324885219097

        ReDim mf(4)
        mf(0) = 0
        mf(1) = 0.299500868315477
        mf(2) = 0.00000337348861285535
        mf(3) = 0.000449434006895496
        mf(4) = 0.700046324189014

        ReDim Preserve H(UBound(matobj.ComponentIds))

        ' H(j) = 0.1·j gives 0, 0.1, 0.2, 0.3, 0.4 for five components, a set that sums to 1.0. It
        ' is used later for full-list fraction and flow sets.
        For j = 0 To UBound(matobj.ComponentIds)
            H(j) = 0.1 * j
        Next

        noComps = Nothing
        res = 0.123

        ReDim hcoIcrit(2)

        hcoIcrit(0) = "casRegistryNumber"
        hcoIcrit(1) = "molecularWeight"
        hcoIcrit(2) = "criticalVolume"

        ReDim comptm(1)
        comptm(0) = Nothing
        comptm(1) = m_allcomps

        ' Both calls exercise GetComponentConstant with Nothing and with explicit ids. Only the
        ' second result, in m_allcomps order, survives in mvtm, which is later used as
        ' per-component molecular weight.
        For j = 0 To 1
            coIc = matobj.GetComponentConstant(hcoIcrit, comptm(j))
            mvtm = SAGetConstProp(coIc, varLength(m_allcomps), 1)
        Next

        hcoIcrit(1) = "molecularWeight"

        ReDim Preserve myH(1)
        compInd1 = 2
        compInd2 = 0
        ' compInd1 = 2 and compInd2 = 0 pick hydrogen and benzene, so partial-list reads and sets
        ' use the two ids in that order. coIc then holds their three constants as the reference
        ' for GetCCAndCheck.
        comps = New String() {m_allcomps(compInd1), m_allcomps(compInd2)}
        myH(0) = 0.5
        myH(1) = 0.6

        coIc = matobj.GetComponentConstant(hcoIcrit, comps)

        ReDim mv(4), HV(4), HL(4)

        mt = 0 : vmt = 0.600600009222287

        ' Component mass flow in kg is mol flow times molecular weight divided by 1000. For
        ' toluene, mv = 0.4 × 100 = 40 mol. mt is the total mass, mult is the vapor share vmt/mt,
        ' and HL gives the overall mass fractions.
        For j = 0 To 4
            mv(j) = fracMolar(j) * REFERENCE_MOL_FLOW
            HV(j) = mv(j) * mvtm(j) / 1000
            mt = mt + HV(j)
        Next
        mult = vmt / mt
        lrMass = 1 - mult

        For j = 0 To 4
            HL(j) = HV(j) / mt
        Next

        nRetries = 6
        mx = "Mixture"
        ' Unit tests get one pass. Otherwise a second pass follows, which uses "Pure" because mx
        ' is left as "Pure" at the end of pass 1.
        nPasses = IIf(m_testingUnit, 1, 2)

        For iPass = 1 To nPasses
            For iRetry = 1 To nRetries
                logVar("retry:" & iRetry, Nothing)
                getTests(matobj, REFERENCE_P, REFERENCE_T, mv, REFERENCE_MOL_FLOW, 50.72954743670161, mt, vmt, HV, _
                    fracMolar, vFracMolar, HL, lFracMolar, mf, mult, lrMass, _
                    -5073.64362518474, -43161.64492, 34142.2955, _
                    -88247.4236829168, -3645638.82745739, 326722.025605043, _
                    112.466292, 34.34019088, 192.9060189, _
                    1956.16035560954, 2900.536655448, 1845.99905591424, _
                    mx, compInd1, compInd2, comps, _
                    156.76403012496402, 80.2407999864478, 8666.64769964397, _
                    9.01289566208336, 0.949991230889595, 905.660541907093, _
                    0.0000116801327567195, 0.000738522815314975, _
                    0.999278988018388, 0.00925189856414002, _
                    0.00000499639494009194, 0.0000000462594928207001, _
                    0.0673801304137282, 0.144698439570832, _
                    0.03056948113)

                ' Finite-difference checks run once, on the first retry of the first pass, while
                ' the object is still in its initial state.
                If iPass = 1 And iRetry = 1 Then
                    testDeriv(matobj)
                End If

                Dim availprops As Object
                availprops = matobj.GetPropList()

                ' These values are read here so the set checks later in this same retry can write
                ' them back unchanged.
                If contains(availprops, "fugacityCoefficient") Then
                    fugV = matobj.GetProp("fugacityCoefficient", "Vapor", m_allcomps, mx, Nothing)
                    fugL = matobj.GetProp("fugacityCoefficient", "Liquid", m_allcomps, mx, Nothing)

                    dFugDTV = GetAndCheck(matobj, "fugacityCoefficient.Dtemperature", "Vapor", m_allcomps, mx, Nothing, Nothing)
                    dFugDTL = GetAndCheck(matobj, "fugacityCoefficient.Dtemperature", "Liquid", m_allcomps, mx, Nothing, Nothing)
                    dFugDPV = GetAndCheck(matobj, "fugacityCoefficient.Dpressure", "Vapor", m_allcomps, mx, Nothing, Nothing)
                    dFugDPL = GetAndCheck(matobj, "fugacityCoefficient.Dpressure", "Liquid", m_allcomps, mx, Nothing, Nothing)
                End If

                res = GetAndCheck(matobj, "volume", "Vapor", noComps, mx, "mole", 0.012462487913491567, 0.02)
                res = GetAndCheck(matobj, "volume", "Liquid", noComps, mx, "mole", 0.00011538486790470097, 0.2)
                res = GetAndCheck(matobj, "volume", "Overall", noComps, mx, "mole", 0.006379014364474125, 0.02)

                res = GetAndCheck(matobj, "volume", "Overall", noComps, mx, "mass", 0.1109521331980944, 0.02)
                res = GetAndCheck(matobj, "volume", "Vapor", noComps, mx, "mass", 1.0526412955028812, 0.02)
                res = GetAndCheck(matobj, "volume", "Liquid", noComps, mx, "mass", 0.0011041664660516753, 0.2)

                res = GetAndCheck(matobj, "kvalues", "VaporLiquid", Nothing, mx, Nothing, ff, 0.02)
                res = GetAndCheck(matobj, "logKvalues", "VaporLiquid", Nothing, mx, Nothing, ogKV, 0.05)

                ' From this point on, checks target a Duplicate, so later retries verify that
                ' copies carry the full state.
                If iRetry = 3 Then
                    dup = matobj.Duplicate()
                    matobj = dup
                End If

                ' Removing results forces the next getTests to recalculate or report missing
                ' values rather than return cached ones.
                If iRetry = 1 Or iRetry = 4 Or iRetry = 5 Then
                    matobj.RemoveResults(Nothing)
                End If
                If iRetry = 5 Then
                    dup = matobj.Duplicate()
                    matobj = dup
                End If

                ' Only the last retry switches mx, and it affects the set checks below as well as
                ' every later getTests call.
                If iRetry = nRetries Then
                    mx = "Pure"
                End If

                res = SetAndCheck(matobj, "fraction", "Overall", m_allcomps, Nothing, "mass", HL)

                ' Precedence reads this as "not a unit, or a retry other than 1, 4 and 5". So with
                ' a unit, retry 2 runs these sets and retry 4 skips them.
                If Not m_testingUnit Or Not (iRetry = 1) And Not (iRetry = 4) And Not (iRetry = 5) Then
                    res = SetAndCheck(matobj, "fraction", "Vapor", m_allcomps, Nothing, "mass", lFracMolar)
                    res = SetAndCheck(matobj, "fraction", "Liquid", m_allcomps, Nothing, "mass", mf)

                    res = matobj.GetProp("fraction", "Vapor", noComps, Nothing, "mole")
                    res = matobj.GetProp("fraction", "Liquid", noComps, Nothing, "mole")
                    res = matobj.GetProp("fraction", "Vapor", noComps, Nothing, "mass")
                    res = matobj.GetProp("fraction", "Liquid", noComps, Nothing, "mass")

                    ' Sets only the hydrogen and benzene entries, taken from the full arrays, so a
                    ' partial-list set must keep the same values.
                    myH(0) = mf(compInd1)
                    myH(1) = mf(compInd2)

                    res = SetAndCheck(matobj, "fraction", "Liquid", comps, Nothing, "mass", myH)

                    myH(0) = lFracMolar(compInd1)
                    myH(1) = lFracMolar(compInd2)

                    res = SetAndCheck(matobj, "fraction", "Vapor", comps, Nothing, "mass", myH)

                    res = matobj.GetProp("fraction", "Vapor", noComps, Nothing, "mole")
                    res = matobj.GetProp("fraction", "Liquid", noComps, Nothing, "mole")
                    res = matobj.GetProp("fraction", "Vapor", noComps, Nothing, "mass")
                    res = matobj.GetProp("fraction", "Liquid", noComps, Nothing, "mass")

                End If

                res = SetAndCheck(matobj, "totalFlow", "Overall", noComps, Nothing, "mass", mt)
                res = SetAndCheck(matobj, "totalFlow", "Vapor", noComps, Nothing, "mass", vmt)

                res = SetAndCheck(matobj, "temperature", "Overall", noComps, mx, Nothing, REFERENCE_T)
                res = SetAndCheck(matobj, "temperature", "Vapor", noComps, mx, Nothing, REFERENCE_T)
                res = SetAndCheck(matobj, "pressure", "Overall", noComps, mx, Nothing, REFERENCE_P)
                res = SetAndCheck(matobj, "pressure", "Vapor", noComps, mx, Nothing, REFERENCE_P)

                If Not m_testingUnit Then
                    ' mult, the vapor mass share, is set as the vapor mass phase fraction, and the
                    ' mole form is then read back.
                    res = SetAndCheck(matobj, "phaseFraction", "Vapor", Nothing, Nothing, "mass", mult)
                    res = matobj.GetProp("phaseFraction", "Vapor", noComps, Nothing, "mole")
                End If
                ' A unit in Pure mode skips the whole block. Otherwise each reference value is set
                ' and must read back unchanged.
                If Not (m_testingUnit And mx = "Pure") Then
                    res = SetAndCheck(matobj, "enthalpy", "Vapor", noComps, mx, "mass", -3645638.82745739, 0.02)
                    res = SetAndCheck(matobj, "enthalpy", "Liquid", noComps, mx, "mass", 326722.025605043, 0.02)
                    res = SetAndCheck(matobj, "enthalpy", "Overall", noComps, mx, "mass", -88247.4236829168, 0.02)

                    res = SetAndCheck(matobj, "entropy", "Vapor", noComps, mx, "mass", SASetProp(1.0#))
                    res = SetAndCheck(matobj, "entropy", "Liquid", noComps, mx, "mass", SASetProp(2.0#))
                    res = SetAndCheck(matobj, "entropy", "Overall", noComps, mx, "mass", SASetProp(3.0#))

                    res = SetAndCheck(matobj, "heatCapacity", "Vapor", noComps, mx, "mass", 2900.536655448)
                    res = SetAndCheck(matobj, "heatCapacity", "Liquid", noComps, mx, "mass", 1845.99905591424)
                    res = SetAndCheck(matobj, "heatCapacity", "Overall", noComps, mx, "mass", 1956.16035560954)

                    res = SetAndCheck(matobj, "enthalpy.Dtemperature", "Vapor", noComps, mx, "mass", 2900.536655448)
                    res = SetAndCheck(matobj, "enthalpy.Dtemperature", "Liquid", noComps, mx, "mass", 1845.99905591424)
                    res = SetAndCheck(matobj, "enthalpy.Dtemperature", "Overall", noComps, mx, "mass", 1956.16035560954)

                    res = SetAndCheck(matobj, "volume", "Overall", noComps, mx, "mass", 0.1109521331980944, 0.02)
                    res = SetAndCheck(matobj, "volume", "Vapor", noComps, mx, "mass", 1.0526412955028812, 0.02)
                    res = SetAndCheck(matobj, "volume", "Liquid", noComps, mx, "mass", 0.0011041664660516753, 0.2)

                    res = SetAndCheck(matobj, "fugacityCoefficient", "Vapor", m_allcomps, mx, Nothing, fugV)
                    res = SetAndCheck(matobj, "fugacityCoefficient", "Liquid", m_allcomps, mx, Nothing, fugL)
                    '*******FugacityCoefficient DT*********
                    If contains(m_supportedProps, "fugacityCoefficient.Dtemperature") Then
                        SetAndCheck(matobj, "fugacityCoefficient.Dtemperature", "Vapor", m_allcomps, mx, Nothing, dFugDTV)
                        SetAndCheck(matobj, "fugacityCoefficient.Dtemperature", "Liquid", m_allcomps, mx, Nothing, dFugDTL)
                        '*******FugacityCoefficient DP*********
                        res = SetAndCheck(matobj, "fugacityCoefficient.Dpressure", "Vapor", m_allcomps, mx, Nothing, dFugDPV)
                        res = SetAndCheck(matobj, "fugacityCoefficient.Dpressure", "Liquid", m_allcomps, mx, Nothing, dFugDPL)
                    End If

                    SetAndCheck(matobj, "kvalues", "VaporLiquid", Nothing, _
                        mx, Nothing, ff)
                    SetAndCheck(matobj, "logKvalues", "VaporLiquid", Nothing, _
                        mx, Nothing, ogKV)

                    res = SetAndCheck(matobj, "density", "Overall", noComps, _
                        mx, "mole", 156.76403012496402)
                    res = SetAndCheck(matobj, "density", "Vapor", noComps, _
                        mx, "mole", 80.2407999864478)
                    res = SetAndCheck(matobj, "density", "Liquid", noComps, _
                        mx, "mole", 8666.64769964397)
                    res = SetAndCheck(matobj, "density", "Overall", noComps, mx, _
                        "mass", 9.01289566208336)
                    res = SetAndCheck(matobj, "density", "Vapor", noComps, mx, _
                        "mass", 0.949991230889595)
                    res = SetAndCheck(matobj, "density", "Liquid", noComps, mx, _
                        "mass", 905.660541907093)

                    res = SetAndCheck(matobj, "viscosity", "Vapor", noComps, mx, _
                        Nothing, 0.0000116801327567195, 0.06)
                    res = SetAndCheck(matobj, "viscosity", "Liquid", noComps, mx, _
                        Nothing, 0.000738522815314975, 0.07)

                    res = SetAndCheck(matobj, "compressibilityFactor", "Vapor", noComps, mx, _
                        Nothing, 0.999278988018388, 0.001)
                    res = SetAndCheck(matobj, "compressibilityFactor", "Liquid", noComps, mx, _
                        Nothing, 0.00925189856414002, 0.15)
                    res = SetAndCheck(matobj, "compressibility", "Vapor", noComps, mx, _
                        Nothing, 0.00000499639494009194)
                    res = SetAndCheck(matobj, "compressibility", "Liquid", noComps, mx, _
                        Nothing, 0.0000000462594928207001)
                    res = SetAndCheck(matobj, "thermalConductivity", "Vapor", noComps, mx, _
                        Nothing, 0.0673801304137282, 0.01)
                    res = SetAndCheck(matobj, "thermalConductivity", "Liquid", noComps, mx, _
                        Nothing, 0.144698439570832, 0.01)

                    ' Uses the phase PhaseForProp picks, so under g_testingAspen surface tension
                    ' is set on Liquid.
                    res = SetAndCheck(matobj, "surfaceTension", PhaseForProp("surfaceTension"), noComps, mx, _
                        Nothing, 0.03056948113)
                End If

                ReDim hcoIcrit(2)
                hcoIcrit(0) = "casRegistryNumber"
                hcoIcrit(1) = "molecularWeight"
                hcoIcrit(2) = "criticalVolume"

                ' The constants for hydrogen and benzene must stay equal to coIc on the possibly
                ' duplicated object and on the delta object.
                GetCCAndCheck(matobj, hcoIcrit, comps, coIc)
                GetCCAndCheck(deltaMatObj, hcoIcrit, comps, coIc)
                If m_testingUnit Then
                    ' Units re-equilibrate at T and P after the state changes of each retry.
                    matobj.CalcEquilibrium("TP", noComps)
                End If
            Next iRetry

            ' After pass 1, Cancel leaves the routine, No skips the Pure pass but still runs the
            ' final block, and Yes continues.
            doneType = IIf(iPass = 1, "Mixture", "Pure")
            If iPass = 1 Then
                ret = MsgBox("Ready with Tests for calcType " & doneType & _
                    ".You want to do 'Pure'?", MsgBoxStyle.YesNoCancel)
                If ret = MsgBoxResult.Cancel Then Exit Sub
                If ret = MsgBoxResult.No Then Exit For
            Else
                ret = MsgBox("Ready with Tests for calcType " & doneType, MsgBoxStyle.OkOnly)
            End If
        Next

        ' res becomes a one-element array reused for each scalar set. The second iteration runs on
        ' a duplicate made at the end of the first.
        ReDim res(0)
        For iRetry = 1 To 2
            res(0) = REFERENCE_T
            SetAndCheck(matobj, "temperature", "Overall", noComps, mx, Nothing, res)
            res(0) = 25000
            SetAndCheck(matobj, "pressure", "Overall", noComps, mx, Nothing, res)
            If Not (m_testingUnit And mx = "Pure") Then
                res(0) = -90000
                SetAndCheck(matobj, "enthalpy", "Overall", noComps, _
                        mx, "mole", res)
                res(0) = 300
                SetAndCheck(matobj, "entropy", "Overall", noComps, _
                        mx, "mole", res)
            End If
            res(0) = 0.6
            SetAndCheck(matobj, "phaseFraction", "Vapor", Nothing, _
                Nothing, "mole", res)
            SetAndCheck(matobj, "phaseFraction", "Liquid", Nothing, _
                Nothing, "mole", res)
            If Not m_testingUnit Then
                SetAndCheck(matobj, "phaseFraction", "Vapor", Nothing, _
                Nothing, "mass", res)
                SetAndCheck(matobj, "phaseFraction", "Liquid", Nothing, _
                Nothing, "mass", res)
            End If
            SetAndCheck(matobj, "totalFlow", "Overall", Nothing, Nothing, "mole", res)
            SetAndCheck(matobj, "totalFlow", "Overall", Nothing, Nothing, "mass", res)

            vals = H
            SetAndCheck(matobj, "fraction", "Overall", Nothing, Nothing, "mole", vals)
            SetAndCheck(matobj, "fraction", "Vapor", Nothing, Nothing, "mole", vals)
            SetAndCheck(matobj, "fraction", "Liquid", Nothing, Nothing, "mole", vals)

            SetAndCheck(matobj, "fraction", "Overall", matobj.ComponentIds, Nothing, "mole", vals)
            SetAndCheck(matobj, "fraction", "Vapor", matobj.ComponentIds, Nothing, "mole", vals)

            ' myH still holds the two partial values written during the retries, so this tests a
            ' two-id set on Overall and Vapor.
            vals = myH
            SetAndCheck(matobj, "fraction", "Overall", comps, Nothing, "mole", vals)
            SetAndCheck(matobj, "fraction", "Vapor", comps, Nothing, "mole", vals)

            vals = H
            SetAndCheck(matobj, "flow", "Overall", Nothing, Nothing, "mole", vals)
            SetAndCheck(matobj, "flow", "Overall", matobj.ComponentIds, Nothing, "mole", vals)

            SetAndCheck(matobj, "flow", "Overall", comps, Nothing, "mole", myH)
            SetAndCheck(matobj, "flow", "Vapor", comps, Nothing, "mole", myH)

            dup = matobj.Duplicate()
            matobj = dup

            GetCCAndCheck(matobj, hcoIcrit, comps, coIc)
            GetCCAndCheck(deltaMatObj, hcoIcrit, comps, coIc)

        Next

        Exit Sub
lbl_error:
        ' Error details are pulled from the object before the generic popup, so both appear.
        showCOerror(matobj)
        popUpError(100, "error testing thrm456", Nothing)
    End Sub

    ''' <summary>
    ''' For each supported T or P derivative, perturbs the varied quantity to x·0.9995 and x·1.0005,
    ''' recalculates the root property at both points, and compares the central difference with the
    ''' reported derivative at 3% tolerance. The spacing is 0.001·x; at 300 K that is ±0.15 K with a
    ''' divisor of 0.3 K. The original value is restored and recalculated, so later checks see the
    ''' base state.
    ''' </summary>
    Public Sub testDeriv(ByRef matobj As ICapeThermoMaterialObject)
        Dim i As Int16
        Dim propName As String
        Dim j As Integer

        On Error GoTo lbl_error

        Dim x As Double
        Dim prop As String
        Dim op0 As Object, op1 As Object, difOp As Object
        Dim presProps() As String, presPhases() As String
        Dim variedProp As String

        ReDim presProps(0), presPhases(0)

        For i = LBound(m_supportedProps) To UBound(m_supportedProps)
            propName = m_supportedProps(i)
            If isTderivative(propName) Or isPderivative(propName) Then
                prop = getRootProperty(propName)
                presProps(0) = prop
                presPhases(0) = PhaseForProp(prop)

                ' The derivative name decides which state variable is perturbed. Names that are
                ' both kinds count as temperature derivatives.
                variedProp = IIf(isTderivative(propName), "temperature", "pressure")
                x = SAGetProp(GetPropAuto(matobj, variedProp, Nothing))

                SetPropAuto(matobj, variedProp, x * 0.9995, Nothing)

                matobj.CalcProp(presProps, presPhases, getCalctype(prop))
                op0 = GetPropAuto(matobj, prop, Nothing)
                ' If the root property cannot be read, its derivative is skipped rather than
                ' reported as wrong, once the original value is restored.
                If IsNothing(op0) Then
                    popUpError(100, "prop " & prop & " failed when trying to test " & propName)
                    SetPropAuto(matobj, variedProp, x, Nothing)
                    GoTo nxtProp
                End If
                SetPropAuto(matobj, variedProp, x * 1.0005, Nothing)

                matobj.CalcProp(presProps, presPhases, getCalctype(prop))
                op1 = GetPropAuto(matobj, prop, Nothing)
                ' difOp takes op1's size, and op0 is indexed the same way, so both reads must
                ' return arrays of equal length.
                ReDim difOp(UBound(op1))
                For j = LBound(op1) To UBound(op1)
                    difOp(j) = (op1(j) - op0(j)) / (x * 0.001) 'in SI units
                Next
                GetAndCheck(matobj, propName, presPhases(0), Nothing, getCalctype(propName), _
                            getBasis(propName), difOp, 0.03)
                SetPropAuto(matobj, variedProp, x, Nothing)

                matobj.CalcProp(presProps, presPhases, getCalctype(prop))
            End If
nxtProp:
        Next
        Exit Sub
lbl_error:
        popUpError(100, "Crash in testDeriv. Props:" & _
            variantToStrAlways(presProps) & _
            ", phases:" & _
            variantToStrAlways(presPhases))
    End Sub

    ''' <summary>
    ''' Reads properties only and compares each with the positional argument passed by testTHRM456.
    ''' For example, molFlowV is 50.7295 = 0.507295 vapor fraction × 100 mol, and massFractV
    ''' receives mult. The arguments must keep the exact order of the call site, because most are
    ''' untyped Objects.
    ''' </summary>
    Public Sub getTests(ByRef matobj As ICapeThermoMaterialObject, ByRef p As Double, ByRef T As Double, _
        ByRef flow As Object, ByRef molFlow As Object, ByRef molFlowV As Object, ByRef massF As Object, _
        ByRef massFv As Object, ByRef massFlow As Object, _
        ByRef molFractions As Object, ByRef molFractions2 As Object, ByRef massFractions As Object, _
        ByRef massFractionsV As Object, ByRef massFractionsL As Object, ByRef massFractV As Object, ByRef massFractL As Object, _
        ByRef enthalpy As Object, ByRef enthalpyV As Object, ByRef enthalpyL As Object, _
        ByRef enthalpyms As Object, ByRef enthalpymsV As Object, ByRef enthalpymsL As Object, _
        ByRef heatCapacity As Object, ByRef heatCapacityV As Object, ByRef heatCapacityL As Object, _
        ByRef heatCapacityms As Object, ByRef heatCapacitymsV As Object, ByRef heatCapacitymsL As Object, _
        ByRef CalcType As String, ByRef compInd1 As Integer, ByRef compInd2 As Integer, _
        ByRef comps As Object, _
        ByRef molDensity As Double, ByRef molDensityV As Double, ByRef molDensityL As Double, _
        ByRef massDensity As Double, ByRef massDensityV As Double, ByRef massDensityL As Double, _
        ByRef viscosityV As Object, ByRef viscosityL As Object, _
        ByRef compressibilityfactorV As Object, ByRef compressibilityfactorL As Object, _
        ByRef compressibilityV As Object, ByRef compressibilityL As Object, _
        ByRef thermalCondV As Object, ByRef thermalCondL As Object, _
        ByRef surfTensionVL As Object)

        On Error GoTo lbl_exit

        Dim vArr(1) As Double
        Dim dummy As Object

        dummy = Nothing

        GetAndCheck(matobj, "totalFlow", "Overall", _
            dummy, Nothing, "mole", molFlow)
        GetAndCheck(matobj, "totalFlow", "Vapor", _
            dummy, Nothing, "mole", molFlowV)

        GetAndCheck(matobj, "totalFlow", "Overall", _
            dummy, Nothing, "mass", massF)
        GetAndCheck(matobj, "totalFlow", "Vapor", _
            dummy, Nothing, "mass", massFv)

        GetAndCheck(matobj, "flow", "Overall", m_allcomps, _
        Nothing, "mole", flow)
        ' The partial-list read for compInd1 and compInd2 must return the same numbers as those
        ' positions in the full-list read.
        vArr(0) = flow(compInd1)
        vArr(1) = flow(compInd2)
        GetAndCheck(matobj, "flow", "Overall", comps, _
        Nothing, "mole", vArr)

        GetAndCheck(matobj, "flow", "Overall", m_allcomps, _
        Nothing, "mass", massFlow)
        vArr(0) = massFlow(compInd1)
        vArr(1) = massFlow(compInd2)
        GetAndCheck(matobj, "flow", "Overall", comps, _
        Nothing, "mass", vArr)

        ' With compIds Nothing, the result is in object order, so this expects the permuted
        ' fractions. The next read, with m_allcomps, expects them in m_allcomps order.
        GetAndCheck(matobj, "fraction", "Overall", _
            Nothing, Nothing, "mole", molFractions2)
        GetAndCheck(matobj, "fraction", "Overall", m_allcomps, _
            Nothing, "mole", molFractions)
        vArr(0) = molFractions(compInd1)
        vArr(1) = molFractions(compInd2)
        GetAndCheck(matobj, "fraction", "Overall", comps, _
            Nothing, "mole", vArr)

        GetAndCheck(matobj, "fraction", "Overall", m_allcomps, _
           Nothing, "mass", massFractions)
        vArr(0) = massFractions(compInd1)
        vArr(1) = massFractions(compInd2)
        GetAndCheck(matobj, "fraction", "Overall", comps, _
           Nothing, "mass", vArr)

        GetAndCheck(matobj, "fraction", "Vapor", m_allcomps, _
            Nothing, "mass", massFractionsV, 0.001)
        GetAndCheck(matobj, "fraction", "Liquid", m_allcomps, _
            Nothing, "mass", massFractionsL, 0.001)

        GetAndCheck(matobj, "phaseFraction", "Vapor", Nothing, Nothing, "mole", 0.507295474367016)

        GetAndCheck(matobj, "phaseFraction", "Vapor", Nothing, Nothing, "mass", massFractV)

        ' A tolerance of 0 here means GetAndCheck falls back to its default of 0.001.
        GetAndCheck(matobj, "temperature", "Overall", dummy, CalcType, _
            Nothing, T, 0)
        GetAndCheck(matobj, "temperature", "Vapor", dummy, CalcType, _
            Nothing, T, 0)
        GetAndCheck(matobj, "pressure", "Overall", dummy, CalcType, _
            Nothing, p, 0)
        GetAndCheck(matobj, "pressure", "Vapor", dummy, CalcType, _
            Nothing, p, 0)

        GetAndCheck(matobj, "density", "Overall", dummy, CalcType, "mole", molDensity)

        GetAndCheck(matobj, "density", "Vapor", dummy, CalcType, "mole", molDensityV)

        GetAndCheck(matobj, "density", "Liquid", dummy, CalcType, "mole", molDensityL, 0.003)

        GetAndCheck(matobj, "density", "Overall", dummy, CalcType, "mass", massDensity)

        GetAndCheck(matobj, "density", "Vapor", dummy, CalcType, "mass", massDensityV)

        GetAndCheck(matobj, "density", "Liquid", dummy, CalcType, "mass", massDensityL, 0.003)

        GetAndCheck(matobj, "viscosity", "Vapor", dummy, CalcType, _
            Nothing, viscosityV, 0.06)
        GetAndCheck(matobj, "viscosity", "Liquid", dummy, CalcType, _
            Nothing, viscosityL, 0.07)

        GetAndCheck(matobj, "compressibilityFactor", "Vapor", dummy, CalcType, _
           Nothing, compressibilityfactorV, 0.001)
        GetAndCheck(matobj, "compressibilityFactor", "Liquid", dummy, CalcType, _
           Nothing, compressibilityfactorL, 0.15)

        GetAndCheck(matobj, "compressibility", "Vapor", dummy, CalcType, _
           Nothing, compressibilityV)
        GetAndCheck(matobj, "compressibility", "Liquid", dummy, CalcType, _
           Nothing, compressibilityL)
        GetAndCheck(matobj, "thermalConductivity", "Vapor", dummy, CalcType, _
           Nothing, thermalCondV, 0.1)
        GetAndCheck(matobj, "thermalConductivity", "Liquid", dummy, CalcType, _
           Nothing, thermalCondL, 0.1)

        GetAndCheck(matobj, "surfaceTension", PhaseForProp("surfaceTension"), dummy, CalcType, _
        Nothing, surfTensionVL, 0.02)

        GetAndCheck(matobj, "enthalpy", "Vapor", dummy, CalcType, "mole", enthalpyV, 0.02)
        GetAndCheck(matobj, "enthalpy", "Liquid", dummy, CalcType, "mole", enthalpyL, 0.02)
        GetAndCheck(matobj, "enthalpy", "Overall", dummy, CalcType, "mole", enthalpy, 0.02)

        GetAndCheck(matobj, "enthalpy", "Vapor", dummy, CalcType, "mass", enthalpymsV, 0.02)
        GetAndCheck(matobj, "enthalpy", "Liquid", dummy, CalcType, "mass", enthalpymsL, 0.02)
        GetAndCheck(matobj, "enthalpy", "Overall", dummy, CalcType, "mass", enthalpyms, 0.02)
        ' For units, a failing entropy read jumps to lbl_ret, skipping the remaining entropy reads
        ' but keeping the heat capacity checks. Otherwise errors go to lbl_exit and end the
        ' routine.
        If m_testingUnit Then
            On Error GoTo lbl_ret
        End If
        GetPropWrapper(matobj, "entropy", "Vapor", dummy, CalcType, "mole")
        GetPropWrapper(matobj, "entropy", "Liquid", dummy, CalcType, "mole")
        GetPropWrapper(matobj, "entropy", "Overall", dummy, CalcType, "mole")

        GetPropWrapper(matobj, "entropy", "Vapor", dummy, CalcType, "mass")
        GetPropWrapper(matobj, "entropy", "Liquid", dummy, CalcType, "mass")
        GetPropWrapper(matobj, "entropy", "Overall", dummy, CalcType, "mass")

lbl_ret:
        GetAndCheck(matobj, "heatCapacity", "Vapor", dummy, CalcType, "mole", heatCapacityV, 0.2)
        GetAndCheck(matobj, "heatCapacity", "Liquid", dummy, CalcType, "mole", heatCapacityL, 0.2)
        GetAndCheck(matobj, "heatCapacity", "Overall", dummy, CalcType, "mole", heatCapacity, 0.2)

        ' enthalpy.Dtemperature is held to the heat-capacity references, since at constant
        ' pressure dH/dT equals the heat capacity.
        GetAndCheck(matobj, "enthalpy.Dtemperature", "Vapor", dummy, CalcType, "mole", heatCapacityV, 0.2)
        GetAndCheck(matobj, "enthalpy.Dtemperature", "Liquid", dummy, CalcType, "mole", heatCapacityL, 0.2)
        GetAndCheck(matobj, "enthalpy.Dtemperature", "Overall", dummy, CalcType, "mole", heatCapacity, 0.2)


        GetAndCheck(matobj, "heatCapacity", "Vapor", dummy, CalcType, "mass", heatCapacitymsV, 0.1)
        GetAndCheck(matobj, "heatCapacity", "Liquid", dummy, CalcType, "mass", heatCapacitymsL, 0.3)
        GetAndCheck(matobj, "heatCapacity", "Overall", dummy, CalcType, "mass", heatCapacityms, 0.2)

        GetAndCheck(matobj, "enthalpy.Dtemperature", "Vapor", dummy, CalcType, "mass", heatCapacitymsV, 0.1)
        GetAndCheck(matobj, "enthalpy.Dtemperature", "Liquid", dummy, CalcType, "mass", heatCapacitymsL, 0.3)
        GetAndCheck(matobj, "enthalpy.Dtemperature", "Overall", dummy, CalcType, "mass", heatCapacityms, 0.2)

        Exit Sub
lbl_exit:
        popUpError(100, "error testing thrm456: getTests")
    End Sub

    ''' <summary>
    ''' Each call here is expected to raise. The failed* helpers show the object's error details
    ''' when it does, and a message when it does not. Results are read into untyped variables and
    ''' not otherwise checked.
    ''' </summary>
    Public Sub failingCalls(ByRef matobj As ICapeThermoMaterialObject)
        Dim res
        Dim cp(1)
        Dim comps

        Dim prps(1) As String

        comps = matobj.ComponentIds

        'e2
        popUpError(100, "and now test calls which should fail")

        prps(0) = "fraction"
        prps(1) = "flow"

        cp(0) = CompTOLUENE
        cp(1) = CompMETHANE
        ' Removing the fraction and flow results first means the fraction reads that follow have
        ' nothing stored to return.
        matobj.RemoveResults(prps)

        res = failedGetprop(matobj, "fraction", "Overall", comps, Nothing, "mole")
        res = failedGetprop(matobj, "fraction", "Overall", comps, Nothing, "mass")

        'e3
        prps(0) = "kk"
        failedGetComponentConstant(matobj, prps, cp)

        prps(0) = "IdealGasGibbsFreeEnergyOfFormationAt25C"
        failedGetComponentConstant(matobj, prps, Nothing)

        cp(0) = "kk"
        prps(0) = "molecularWeight"
        failedGetComponentConstant(matobj, prps, cp)

        'e4
        prps(0) = "enthalpy"
        failedGetprop(matobj, "kk", "Liquid", Nothing, "Mixture", "mole")

        'e5

        comps(0) = "kk"
        failedGetprop(matobj, prps(0), "Liquid", comps, "Pure", "mole")

        'e7
        res = failedGetprop(matobj, "temperature", "Overall", Nothing, "Mixture", "mole")
        res = failedGetprop(matobj, "temperature", "Overall", Nothing, "Mixture", "mass")
        res = failedGetprop(matobj, "pressure", "Overall", Nothing, "Mixture", "mole")
        res = failedGetprop(matobj, "pressure", "Overall", Nothing, "Mixture", "mass")
        ' res is re-created as a one-element array for the scalar set attempts.
        ReDim res(0)
        ' Units are expected to reject Pure enthalpy and entropy sets and a Solid phase. Other
        ' objects are expected to reject a phaseFraction set on Overall.
        If m_testingUnit Then
            res(0) = -90000
            failedSetandCheck(matobj, "enthalpy", "Overall", Nothing, "Pure", "mole", res)

            res(0) = 300
            failedSetandCheck(matobj, "entropy", "Overall", Nothing, "Pure", "mole", res)

            res(0) = 0.2
            failedSetandCheck(matobj, "phaseFraction", "Solid", Nothing, _
               Nothing, "mole", res)
        Else
            res(0) = 6 / 10
            failedSetandCheck(matobj, "phaseFraction", "Overall", Nothing, _
               Nothing, "mole", res)
        End If

        popUpError(100, "The End")

    End Sub
    '////////////////////////////////////////////////////////////////
    Public Sub showCOerror(ByRef coObj As Object)

        ' Asks m_errorUtils to extract the CAPE-OPEN error information from the object and pops it
        ' up as text.
        popUpError(100, variantToStrAlways _
                    (m_errorUtils.getCOError("Info SUCCESSFULLY extracted from CO error reporting:", coObj, 0)))
    End Sub

    ''' <summary>
    ''' Returns the value when GetProp succeeds, after a message that it should have failed. When
    ''' GetProp raises, the error is shown and the function returns Nothing.
    ''' </summary>
    Public Function failedGetprop(ByRef mo As ICapeThermoMaterialObject, ByRef property_Renamed As String, _
            ByRef phase As String, ByRef compIds As Object, ByRef CalcType As String, ByRef Basis As String)
        Dim pq As PropQualif

        On Error GoTo lbl_exit
        failedGetprop = mo.GetProp(property_Renamed, phase, _
        compIds, CalcType, Basis)
        loadPropQualif(pq, property_Renamed, phase, CalcType, Basis, compIds, False) 'logthe propqualif
        MsgBox(propQualifToStr(pq) & "should have failed")

        Exit Function
lbl_exit:
        showCOerror(mo)
    End Function

    ''' <summary>
    ''' Same pattern as failedGetprop, applied to GetComponentConstant.
    ''' </summary>
    Public Function failedGetComponentConstant(ByRef mo As ICapeThermoMaterialObject, ByRef props As Object, ByRef comps As Object)

        On Error GoTo lbl_exit

        failedGetComponentConstant = mo.GetComponentConstant(props, comps)

        MsgBox("props :" & variantToStrAlways(props) & ",comps" & variantToStrAlways(comps) & "should have failed")
        Exit Function
lbl_exit:
        showCOerror(mo)
    End Function

    ''' <summary>
    ''' Follows the SetAndCheck sequence without the PropCheck and argsSupportedByPP gates. An error
    ''' from SetProp is the expected path and goes to lbl_error. If SetProp succeeds, the read-back
    ''' is still compared, and "should have failed" is always reported.
    ''' </summary>
    Public Function failedSetandCheck(ByRef matobj As ICapeThermoMaterialObject, _
            ByVal property_Renamed As String, _
            ByVal phase As String, ByVal compIds As Object, ByVal CalcType As String, _
            ByVal Basis As String, ByVal valsin As Object, _
            Optional ByRef pcAccuracy As Double = 0.0#)

        Dim valout As Object

        Dim pq As PropQualif
        Dim isFraction As Boolean

        Dim ICO As COProperty
        Dim valin As Object, ids As Object

        valsin = SASetProp(valsin)

        '********************
        If m_testingUnit Then
            If isDerivative(property_Renamed) Or _
                    sameId(property_Renamed, "fugacityCoefficient") Or _
                    sameId(property_Renamed, "kvalues") Then
                Exit Function
            End If

            pq = COProperties.loadPropQualifCO(property_Renamed, _
                phase, CalcType, Basis, compIds, False)

            ICO = pq.COproperty_Renamed

            If sameId("Overall", phase) Then
                If Not ICO.canBeSet Then
                    Exit Function
                End If
            Else
                If Not ICO.phaseCanBeSet Then
                    Exit Function
                End If
            End If
        Else
            loadPropQualif(pq, property_Renamed, phase, CalcType, Basis, compIds, False) 'logthe propqualif
        End If
        '*******************

        logTMP("set:" & propQualifToStr(pq))


        ' For Pure, values are resized to one per component, so a single-element input grows to
        ' the component count with default entries. Properties for which maybePure is false fall
        ' back to Mixture.
        If CalcType = "Pure" Then
            If Not maybePure(property_Renamed) Then
                CalcType = "Mixture"
            Else
                Dim N As Short
                ids = matobj.ComponentIds
                N = varLength(ids)
                ReDim Preserve valsin(N - 1)
            End If
        End If

        valin = valsin


        On Error GoTo lbl_error

        matobj.SetProp(property_Renamed, phase, compIds, CalcType, Basis, valsin)

        If Not equalVariants(valsin, valin) Then
            popUpError(100, "setProp modified the value " & _
                propQualifToStrAlways(pq) & vbCrLf & _
                "original valin: " & variantToStrAlways(valin) & vbCrLf & _
                "currect valin: " & variantToStrAlways(valsin))
        End If

        On Error GoTo lbl_error2

        valout = matobj.GetProp(property_Renamed, phase, compIds, CalcType, Basis)

        isFraction = sameId(property_Renamed, "fraction")

        failedSetandCheck = equalDoubleArrays(valsin, valout, isFraction, pcAccuracy)
        If Not failedSetandCheck Then
            popUpError(100, "set and check failed" & _
                propQualifToStrAlways(pq) & vbCrLf & _
                "valin: " & variantToStrAlways(valsin) & vbCrLf & _
                "valout: " & variantToStrAlways(valout))
        End If

        popUpError(100, "SetandCheck should have failed" & _
            propQualifToStrAlways(pq))

        Exit Function
lbl_error:
        showCOerror(matobj)
        Exit Function
lbl_error2:
        MsgBox("Set and check failed where it was not supposed to. After setting " & _
                propQualifToStrAlways(pq) & "to " & _
                variantToStrAlways(valin) & _
                " the getprop return not found")
    End Function

    ''' <summary>
    ''' Calculates pure-component volume, enthalpy and entropy on Overall and reads them on several
    ''' phases. GetAndCheck drops the reference array for properties where maybePure holds, so in
    ''' that case only the returned array's shape is checked.
    ''' </summary>
    Public Sub testPure(ByRef matobj As ICapeThermoMaterialObject)
        Dim l, prps(2) As String
        Dim pph(0) As String
        Dim myH() As Double, myV() As Double

        On Error GoTo lbl_exit

        l = UBound(matobj.ComponentIds)

        ReDim myH(l)
        myH(0) = 55.0341081070352
        myH(1) = -74865.9543674275
        myH(2) = 49642.9374748928
        myH(3) = 12405.1260153602
        myH(4) = 120537.798712549

        ReDim myV(l)
        myV(0) = 0.0124869420327358
        myV(1) = 0.0124301036017034
        myV(2) = 0.0000897517991337633
        myV(3) = 0.000106810873018285
        myV(4) = 0.000150514849144518

        prps(0) = "volume"
        prps(1) = "enthalpy"
        prps(2) = "entropy"

        pph(0) = "Overall"

        matobj.CalcProp(prps, pph, "Pure")
        GetAndCheck(matobj, "enthalpy", "Liquid", Nothing, "Pure", "mole", myH, 0.2)
        GetAndCheck(matobj, "enthalpy", "Vapor", Nothing, "Pure", "mole", myH, 3)

        GetAndCheck(matobj, "volume", "Liquid", _
            Nothing, "Pure", "mole", myV, 0.2)

        GetAndCheck(matobj, "volume", pph(0), Nothing, "Pure", "mole", myV, 70)

        GetAndCheck(matobj, "enthalpy", pph(0), Nothing, "Pure", "mole", myH, 2)
        GetAndCheck(matobj, "entropy", pph(0), Nothing, "Pure", "mole", Nothing)

        Exit Sub
lbl_exit:
        popUpError(100, "error calculating pure components", "testPure")
    End Sub

    Public Sub notinhda(ByRef matobj As ICapeThermoMaterialObject)

    End Sub

    ''' <summary>
    ''' Returns Nothing when the constants match expectedVal exactly, and returns the values read
    ''' when they differ, after reporting them. An error is reported with the details m_errorUtils
    ''' extracts from the object.
    ''' </summary>
    Private Function GetCCAndCheck(ByRef matobj As ICapeThermoMaterialObject, _
    ByVal property_Renamed As Object, _
    ByVal compIds As Object, ByVal expectedVal As Object, _
    Optional ByRef pcAccuracy As Double = 0.0#)

        On Error GoTo lbl_error
        Dim msg As String, val As Object

        expectedVal = SASetProp(expectedVal)
        val = matobj.GetComponentConstant(property_Renamed, compIds)

        If equalVariants(expectedVal, val) Then
            Exit Function
        End If

        popUpError(100, _
            "GetCC and check failed" & _
            variantToStrAlways(property_Renamed) & _
            "," & _
            variantToStrAlways(compIds) & vbCrLf & _
            "valin: " & variantToStrAlways(expectedVal) & vbCrLf & _
            "valout: " & variantToStrAlways(val))

        GetCCAndCheck = val

        Exit Function
lbl_error:
        msg = "GetCC and check failed " & _
            variantToStrAlways(property_Renamed) & _
            "," & _
            variantToStrAlways(compIds)

        popUpError(100, variantToStrAlways(m_errorUtils.getCOError(msg, matobj, 0)))

    End Function

    ''' <summary>
    ''' Reads a property unchecked, but only when argsSupportedByPP accepts the qualifiers. Errors
    ''' are passed to forwardError.
    ''' </summary>
    Private Function GetPropWrapper(ByRef matobj As ICapeThermoMaterialObject, _
        ByVal property_Renamed As String, _
        ByVal phase As String, ByVal compIds As Object, ByVal CalcType As String, _
        ByVal Basis As String)

        On Error GoTo lbl_error
        Dim pq As PropQualif

        loadPropQualif(pq, property_Renamed, phase, CalcType, Basis, compIds, False)

        If Not argsSupportedByPP(pq) Then
            Exit Function
        End If

        GetPropWrapper = matobj.GetProp(property_Renamed, phase, compIds, CalcType, Basis)

        Exit Function
lbl_error:
        forwardError("")
    End Function

    ''' <summary>
    ''' An empty calcType for a property that accepts Mixture is only warned about. The function
    ''' returns False only when m_useOverall is off and a calculable property is requested on
    ''' Overall, for example volume on Overall. In every other case it returns True.
    ''' </summary>
    Public Function argsSupportedByPP(ByRef pq As PropQualif) As Boolean

        If Len(pq.CalcType) = 0 And acceptsMixture(CStr(pq.PropNames)) Then
            popUpError(100, pq.PropNames + _
                    "does not accept NULL calcType!")
        End If
        If Not m_testOptions.m_useOverall And sameId(pq.phases, "Overall") _
        And mayBeCalculated(CStr(pq.PropNames)) Then

        Else
            argsSupportedByPP = True
        End If
        Exit Function
    End Function

    ''' <summary>
    ''' Reads a property and compares it with expectedVal under a relative tolerance. Properties
    ''' that PropCheck rejects, or that argsSupportedByPP filters out, are skipped silently. With no
    ''' reference, only the shape of the result is checked. The value read is returned either way,
    ''' so callers can reuse it as a later reference.
    ''' </summary>
    Private Function GetAndCheck(ByRef matobj As ICapeThermoMaterialObject, _
                        ByVal property_Renamed As String, _
                        ByVal phase As String, ByVal compIds As Object, ByVal CalcType As String, _
                        ByVal Basis As String, ByVal expectedVal As Object, _
                        Optional ByVal pcAccuracy As Double = 0.0#)

        Dim pq As PropQualif
        Dim saDims As Integer, saCount As Integer

        On Error GoTo lbl_error2
        Dim val As Object

        ' Fugacity tolerances are fixed here and override the caller's value. For example,
        ' fugacityCoefficient gets 0.0025 on Vapor and 0.25 on Liquid.
        Select Case CapeId(property_Renamed)
            Case CapeId("fugacity")
                pcAccuracy = 0.004 * IIf(sameId(phase, "Liquid"), 100, 1)
            Case CapeId("fugacityCoefficient")
                pcAccuracy = 0.0025 * IIf(sameId(phase, "Liquid"), 100, 1)
            Case CapeId("logFugacityCoefficient")
                pcAccuracy = 0.1
        End Select


        Dim myProps() As String, myPropsCheck As Object

        ReDim myProps(0)
        myProps(0) = property_Renamed
        ' Only calculable properties go through PropCheck. Other properties are treated as
        ' available.
        If mayBeCalculated(property_Renamed) Then
            myPropsCheck = matobj.PropCheck(myProps)
        Else
            myPropsCheck = SASetProp(True)
        End If

        If Not myPropsCheck(0) Then
            Exit Function
        End If
        ' In Pure mode the reference is dropped for properties where maybePure holds. The others
        ' are read as Mixture.
        If CalcType = "Pure" Then
            If maybePure(property_Renamed) Then
                expectedVal = Nothing
            Else
                CalcType = "Mixture"
            End If
        End If

        loadPropQualif(pq, property_Renamed, phase, CalcType, Basis, compIds, False)

        If Not argsSupportedByPP(pq) Then
            Exit Function
        End If

        logTMP("get:" & propQualifToStr(pq))

        expectedVal = SASetProp(expectedVal)

        val = matobj.GetProp(property_Renamed, phase, compIds, CalcType, Basis)

        Dim isFraction As Boolean

        isFraction = sameId(property_Renamed, "fraction")


        GetAndCheck = val

        If IsNothing(expectedVal) Then
            CheckSAFEARRAY(val, 8197, saDims, saCount, Nothing)
            Exit Function
        End If

        ' No tolerance means a relative error of 0.001.
        If pcAccuracy = 0.0# Then
            pcAccuracy = 0.001
        End If

        ' True when the name contains "fugacity" or "activity", ignoring case. The mixed Boolean
        ' and Integer operands evaluate as non-zero for either match.
        If (InStr(1, property_Renamed, "fugacity", CompareMethod.Text) > 0 <> 0) Or InStr(1, property_Renamed, "activity", CompareMethod.Text) Then

            Dim molarfractions As Object
            Dim icomp As Integer
            molarfractions = matobj.GetProp("fraction", _
                phase, compIds, Nothing, "mole")
            ' If findPosition reports a zero mole fraction, both the expected and returned entries
            ' at that position are set to 0. Values there, such as exp(MIN_FUG), then cannot fail
            ' the comparison.
            icomp = findPosition(molarfractions, 0.0#)
            If icomp >= 0 Then
                expectedVal(icomp) = 0.0#
                val(icomp) = 0.0#
            End If
        End If

        ' The tolerance is scaled by m_accuracyFactor, with 0 meaning 1. isFraction is passed
        ' along for fraction properties.
        If equalDoubleArrays(expectedVal, val, _
        isFraction, pcAccuracy * IIf(m_accuracyFactor = 0, 1, m_accuracyFactor)) Then
            Exit Function
        End If

        popUpError(100, "Get and check failed" & _
                        propQualifToStrAlways(pq) & vbCrLf & _
                        "ref val: " & variantToStrAlways(expectedVal) & vbCrLf & _
                        "get val: " & variantToStrAlways(val) & _
                        "rel err:" & RelErrorString(expectedVal, val) & _
                        ",Max allowed rel err:" & pcAccuracy * m_accuracyFactor)
        Exit Function

' A missing value is reported unless calcType is Pure on a phase other than Overall, where absence
' is tolerated.
lbl_error2:
        If Not sameId(CalcType, "Pure") Or sameId(phase, "Overall") Then
            popUpError(100, "Get and check failed" & _
                propQualifToStrAlways(pq) & " not found")
        End If
        Exit Function
    End Function

    ''' <summary>
    ''' Sets a value and reads it back, returning True when the two compare equal. Properties that
    ''' PropCheck rejects are skipped. For units, derivatives, fugacityCoefficient and kvalues are
    ''' skipped, as is anything the CO property table says cannot be set on that phase.
    ''' argsSupportedByPP then gates the rest.
    ''' </summary>
    Private Function SetAndCheck(ByRef matobj As ICapeThermoMaterialObject, _
    ByVal property_Renamed As String, _
    ByVal phase As String, ByVal compIds As Object, ByVal CalcType As String, _
    ByVal Basis As String, ByVal valsin As Object, _
    Optional ByRef pcAccuracy As Double = 0.0#)

        Dim valout As Object

        Dim pq As PropQualif
        Dim isFraction As Boolean

        Dim ICO As COProperty
        Dim valin As Object, ids As Object

        valsin = SASetProp(valsin)

        Dim myProps() As String, myPropsCheck As Object

        ReDim myProps(0)
        myProps(0) = property_Renamed
        If mayBeCalculated(property_Renamed) Then
            myPropsCheck = matobj.PropCheck(myProps)
        Else
            myPropsCheck = SASetProp(True)
        End If

        If Not myPropsCheck(0) Then
            Exit Function
        End If
        '********************
        If m_testingUnit Then
            If isDerivative(property_Renamed) Or _
                    sameId(property_Renamed, "fugacityCoefficient") Or _
                    sameId(property_Renamed, "kvalues") Then
                Exit Function
            End If

            pq = COProperties.loadPropQualifCO(property_Renamed, _
                phase, CalcType, Basis, compIds, False)

            ICO = pq.COproperty_Renamed

            ' Overall uses the property's canBeSet flag, and any other phase uses phaseCanBeSet.
            If sameId("Overall", phase) Then
                If Not ICO.canBeSet Then
                    Exit Function
                End If
            Else
                If Not ICO.phaseCanBeSet Then
                    Exit Function
                End If
            End If
        Else
            loadPropQualif(pq, property_Renamed, phase, CalcType, Basis, compIds, False) 'logthe propqualif
        End If
        '*******************
        If Not argsSupportedByPP(pq) Then
            Exit Function
        End If

        logTMP("set:" & propQualifToStr(pq))

        ' For Pure, values are resized to one per component only when a value was given.
        ' Properties for which maybePure is false are set as Mixture.
        If CalcType = "Pure" Then
            If Not maybePure(property_Renamed) Then
                CalcType = "Mixture"
            ElseIf Not IsNothing(valsin) Then
                Dim N As Short
                ids = matobj.ComponentIds
                N = varLength(ids)
                ReDim Preserve valsin(N - 1)
            End If
        End If


        valin = valsin

        On Error GoTo lbl_error

        matobj.SetProp(property_Renamed, phase, compIds, CalcType, Basis, valsin)

        If Not equalVariants(valsin, valin) Then
            popUpError(100, "setProp modified the value " & _
                propQualifToStrAlways(pq) & vbCrLf & _
                "original valin: " & variantToStrAlways(valin) & vbCrLf & _
                "currect valin: " & variantToStrAlways(valsin))
        End If

        On Error GoTo lbl_error2

        valout = matobj.GetProp(property_Renamed, phase, compIds, CalcType, Basis)

        isFraction = sameId(property_Renamed, "fraction")
        SetAndCheck = equalDoubleArrays(valsin, valout, isFraction, Nothing)
        If Not SetAndCheck Then
            MsgBox("set and check failed" & _
                propQualifToStrAlways(pq) & vbCrLf & _
                "ref val: " & variantToStrAlways(valsin) & vbCrLf & _
                ", get val: " & variantToStrAlways(valout) & _
                "rel err:" & RelErrorString(valsin, valout) & _
                ",Max allowed rel err:" & pcAccuracy)
        End If
        Exit Function

' A SetProp error and a failed read-back are told apart by separate handlers, with separate
' messages.
lbl_error:
        MsgBox("Set and check failed. " & _
                "Setting " & _
                propQualifToStrAlways(pq) & "to " & _
                variantToStrAlways(valin) & _
                " returned an error")
        Exit Function

lbl_error2:
        MsgBox("Set and check failed. " & _
                "After setting " & _
                propQualifToStrAlways(pq) & "to " & _
                variantToStrAlways(valin) & _
                " the getprop return not found")
    End Function

    '//////////////////////////////////////////////////////////////////////
    Private Sub testfug(ByRef matobj As ICapeThermoMaterialObject)
        ' Because the body also adds delta, each iteration advances 20 K, so testfug1 runs at 300,
        ' 320, 340, 360, 380 and 400 K.
        Dim T As Double
        Dim TLimit As Double, delta As Double

        T = REFERENCE_T
        TLimit = 400 'k
        delta = 10 'k

        Dim i As Double

        For i = T To TLimit Step delta
            testfug1(matobj, i)
            i = i + delta
        Next
    End Sub

    ''' <summary>
    ''' Sets one temperature and one pressure on Overall, Vapor and Liquid, an overall composition
    ''' in object order and a total flow. It then calculates and returns the vapor fugacity
    ''' coefficients without comparing them.
    ''' </summary>
    Private Function testfug1(ByRef mo As ICapeThermoMaterialObject, ByRef T As Double)
        Dim fracMolar(4) As Double
        Dim phases(0) As String
        Dim props(0) As String

        mo.SetProp("temperature", "Overall", Nothing, "Mixture", Nothing, _
                SASetProp(T))
        mo.SetProp("temperature", "Vapor", Nothing, "Mixture", Nothing, _
                SASetProp(T))
        mo.SetProp("temperature", "Liquid", Nothing, "Mixture", Nothing, _
                SASetProp(T))

        mo.SetProp("pressure", "Overall", Nothing, "Mixture", Nothing, _
                SASetProp(3447379.54338768))
        mo.SetProp("pressure", "Vapor", Nothing, "Mixture", Nothing, _
                SASetProp(3447379.54338768))
        mo.SetProp("pressure", "Liquid", Nothing, "Mixture", Nothing, _
                SASetProp(3447379.54338768))

        fracMolar(0) = 0.372631150877983
        fracMolar(1) = 0.548422501790016
        fracMolar(2) = 0.0778168573447181
        fracMolar(3) = 0.000760234512709
        fracMolar(4) = 0.000369255474573991
        mo.SetProp("fraction", "Overall", Nothing, _
                Nothing, "mole", fracMolar)
        mo.SetProp("totalFlow", "Overall", Nothing, Nothing, "mole", _
                SASetProp(1460.73702852126))

        phases(0) = "Vapor"
        props(0) = "fugacityCoefficient"
        mo.CalcProp(props, phases, "Mixture")
        testfug1 = mo.GetProp("fugacityCoefficient", "Vapor", Nothing, _
                "Mixture", Nothing)

    End Function

    ''' <summary>
    ''' Reads "ReferenceCO.txt" from the DLL's folder as triplets of component name, constant name
    ''' and reference value. Entries whose name starts with "#" are skipped. Each constant is
    ''' fetched and compared: numeric references use the tolerance from GetCCTolerance, other
    ''' references a trimmed string match. Entries must be grouped so that each constant is listed
    ''' for every component consecutively, because the status is stored per group of nComps.
    ''' </summary>
    Private Sub testComponentConstants(ByVal mo As CAPEOPEN.ICapeThermoMaterialObject)
        Dim f As Integer, ref() As String, nam() As String, i As Integer
        Dim unitref() As String, myC As Object
        Dim nComps As Int32, nCalls As Int32
        Dim res As Boolean, nDeltas As Int32

        ' Only a failure to open goes to err_exit, where there is no file to close. Later errors
        ' go to lbl_exit, which closes it.
        f = FreeFile()
        On Error GoTo err_exit
        FileOpen(f, getCurrentDLLPath() & "ReferenceCO.txt", OpenMode.Input)
        On Error GoTo lbl_exit

        While Not EOF(f)
            ReDim Preserve ref(nCalls)
            ReDim Preserve nam(nCalls)
            ReDim Preserve unitref(nCalls)

            Input(f, nam(nCalls))
            Input(f, ref(nCalls))

            Input(f, unitref(nCalls))

            ' For a "#" entry nCalls does not advance, so the next triplet overwrites the same
            ' slot.
            If Mid(nam(nCalls), 1, 1) <> "#" Then
                nam(nCalls) = HYcompNameToPPcompName(mo, nam(nCalls))
                nCalls = nCalls + 1
            End If
        End While

        FileClose(f)

        nComps = mo.GetNumComponents()

        ' The division gives a Double that is rounded on assignment. For example, 50 valid entries
        ' with 5 components give 10 groups.
        nDeltas = nCalls / nComps
        ReDim m_ConstPropResult(nDeltas - 1)
        ReDim m_ConstProps(nDeltas - 1)
        Dim fm As Boolean
        Dim maxErr As propTestStatusEnum, warned1e35 As Boolean

        For i = 0 To nCalls - 1
            If CallToGetCC(mo, SASetProp(ref(i)), SASetProp(nam(i)), myC) Then
                fm = False
                If IsNothing(myC) Then
                    maxErr = propTestStatusEnum.ptsNOTIMPLEMENTED
                Else
                    If IsNumeric(unitref(i)) Then
                        res = equalDoubleArrays(SASetProp(CDbl(unitref(i))), myC, Nothing, GetCCTolerance(ref(i), mo, nam(i)))

                        ' A value of 1E+35 is warned about once per run. Its mismatch is not
                        ' reported again, although it is still recorded as a bad value.
                        If myC(0) = 1.0E+35 Then
                            If Not warned1e35 Then
                                popUpError(100, "GetComponentConstant returned 1e35 for " & ref(i) & ", " & nam(i) & _
                                ". BE AWARE THIS MESSAGE WILL NOT BE DISPLAYED AGAIN " & _
                                "IF THIS VALUE IS FOUND FOR OTHER PROPS OR COMPS.")
                                warned1e35 = True
                            End If
                            fm = True
                        End If
                    Else
                        res = sameId(Trim(unitref(i)), Trim(myC(0)))
                    End If

                    maxErr = IIf(res, propTestStatusEnum.ptsok, propTestStatusEnum.ptsBADVALUE)
                    If Not res And Not fm Then
                        popUpError(100, "GetComponentConstant failed. " & ref(i) & vbCrLf & _
                        nam(i) & vbCrLf & _
                        "Reference: " & unitref(i) & vbCrLf & _
                        "valout: " & SAGetProp(myC(0)))
                    End If
                End If

            Else
                maxErr = propTestStatusEnum.ptsFAILED
                popUpError(100, myC)
            End If

            ' maxErr is reassigned on every entry, so the status stored for each constant is that
            ' of the first component in its group.
            If i Mod nComps = 0 Then
                m_ConstPropResult(CInt(i / nComps)) = maxErr
                m_ConstProps(CInt(i / nComps)) = ref(i)
            End If
        Next

        Exit Sub
err_exit:
        popUpError(100, "The file containing the refernce values for the Component Constants Test is not located under " & vbCrLf & _
                    getCurrentDLLPath())
        Exit Sub
lbl_exit:
        FileClose(f)
        popUpError(100, "UNEXPECTED_ERROR in testComponentConstants")
    End Sub

    ''' <summary>
    ''' Returns True with Nothing for "not implemented": chemicalFormula and structureFormula are
    ''' never queried, and three specific error numbers count as not implemented. Any other error
    ''' returns False with the extracted error text in ReturnedVal, which the caller pops up.
    ''' </summary>
    Private Function CallToGetCC(ByRef mo As ICapeThermoMaterialObject, _
    ByRef props As Object, ByRef comps As Object, ByRef ReturnedVal As Object) As Boolean

        On Error GoTo lbl_error2

        If sameId(props(0), "chemicalFormula") Then
            ReturnedVal = Nothing
        ElseIf sameId(props(0), "structureFormula") Then
            ReturnedVal = Nothing
        Else
            ReturnedVal = mo.GetComponentConstant(props, comps)
        End If


        CallToGetCC = True
        Exit Function
lbl_error2:
        If Err.Number = -2147220214 Or _
        Err.Number = 110 Or _
        Err.Number = -2147467259 Then
            ReturnedVal = Nothing
            CallToGetCC = True
            Exit Function
        End If
        CallToGetCC = False
        ReturnedVal = variantToStrAlways(m_errorUtils.getCOError("Getting CC " & variantToStrAlways(props), mo, 0))
    End Function

    ''' <summary>
    ''' The default relative tolerance is 5%, and CAS numbers must match exactly. Hydrogen's
    ''' critical properties get 100%, biphenyl's criticalPressure and CriticalCompressibilityFactor
    ''' 15%, and acentricFactor 50% for hydrogen and 15% otherwise. Liquid density and volume at 25C
    ''' get 90% for components whose normal boiling point is below 298 K, the same check
    ''' temperature.
    ''' </summary>
    Private Function GetCCTolerance(ByRef prop As String, ByRef mo As ICapeThermoMaterialObject, _
    ByRef comp As String) As Object
        Dim tol As Double

        tol = 0.05
        Select Case CapeId(prop)
            Case CapeId("CASNO"), CapeId("casRegistryNumber")
                tol = 0
            Case CapeId("criticalTemperature"), CapeId("criticalVolume"), CapeId("criticalDensity")
                If sameId(comp, CompHYDROGEN) Then
                    ShowHydrogenMsg()
                    tol = 1
                End If
            Case CapeId("criticalPressure"), CapeId("CriticalCompressibilityFactor")
                If sameId(comp, CompHYDROGEN) Then
                    ShowHydrogenMsg()
                    tol = 1
                ElseIf sameId(comp, CompBIPHENYL) Then
                    tol = 0.15
                End If
            Case CapeId("acentricFactor")
                If sameId(comp, CompHYDROGEN) Then
                    tol = 0.5
                Else
                    tol = 0.15
                End If
            Case CapeId("liquidDensityAt25C"), CapeId("liquidVolumeAt25C")
                If mo.GetComponentConstant(SASetProp("normalBoilingPoint"), SASetProp(comp))(0) < 298 Then
                    tol = 0.9
                End If
        End Select

        GetCCTolerance = tol
    End Function


    ''' <summary>
    ''' The Static flag keeps its value between calls, so the hydrogen note appears at most once per
    ''' process.
    ''' </summary>
    Private Sub ShowHydrogenMsg()
        Static x As Boolean

        If Not x Then
            popUpError(100, _
                "Critical Properties results for Hydrogen are not standard." & _
                vbCrLf & _
                "See Release Notes for more information.", _
                "Testing Hydrogen Critical Properties.")
            x = True
        End If
    End Sub
End Module

' Defines the CAPE-OPEN identifier strings, unit strings and type codes used for thermodynamic
' property exchange, along with rules that decide how each property must be requested from a
' material object. Every name comparison goes through CapeId, which upper-cases both sides, so
' identifiers match case-insensitively. The classification functions build on one another.
' getRootProperty strips derivative suffixes, and getBasis, getValidPhase and getCalctype then
' derive the basis, phase and calculation type that GetPropAuto and SetPropAuto pass to the
' material object's GetProp and SetProp. The remaining functions convert between port directions,
' VB variant types, CAPE parameter types and their display names.
Option Explicit On

Imports CapeError
Imports CapeError.HyException
Imports System.Windows.Forms
Imports HyCoUtils.GUIUtilities
Imports HyCoUtils.ParseUtils
Imports CAPEOPEN
Imports System.Runtime.InteropServices.Marshal

''' <summary>
''' Being a Module, every constant and function is shared and callable without qualification, and
''' the functions keep no state between calls.
''' </summary>
Module COIdentifiers
    'Error codes"
    Public Const CAPE_BAD_INT As Short = -1
    ' 4 sentinel values for visualBasic enumerations which are not CO (which have lower values)
    ''' <summary>
    ''' These negative values share the eCapeParamType range with the CO members. paramCAPEType
    ''' returns them and paramTypeName names them, so they must stay distinct from every CO member
    ''' value.
    ''' </summary>
    Public Const CAPE_BAD_EMPTY As Short = -2
    Public Const CAPE_BAD_NULL As Short = -3
    Public Const CAPE_BAD_OBJECT As Short = -4
    ''' <summary>
    ''' Fallback code that paramCAPEType returns for any VB variant type it does not map;
    ''' paramTypeName shows it, like CAPE_BAD_NULL, as "&lt;Unknown&gt;".
    ''' </summary>
    Public Const CAPE_BAD_UNKNOWN As Short = -100
    ''' <summary>
    ''' Display names that paramTypeName returns and paramType parses back; paramType compares them
    ''' case-sensitively, so the spelling here must match exactly.
    ''' </summary>
    Public Const CAPE_ARRAY_STR As String = "Array"
    Public Const CAPE_BOOLEAN_STR As String = "Boolean"
    Public Const CAPE_INT_STR As String = "Integer"
    Public Const CAPE_OPTION_STR As String = "Option"
    Public Const CAPE_REAL_STR As String = "Real"
    'CAPEOPEN port directions
    Public Const INLET_STR As String = "Inlet"
    ''' <summary>
    ''' portDirectionName returns these three strings and portDirectionVal matches them
    ''' case-insensitively.
    ''' </summary>
    Public Const OUTLET_STR As String = "Outlet"
    Public Const INLET_OUTLET_STR As String = "Inlet/Outlet"  'this can never be outlet for some obscure people
    Public Enum COVersions As Integer
        COV90 = 90
        COV93 = 93
        COV100 = 100
    End Enum

    'thermo CO properties
    Public Const CpMOLECULARWEIGHT As String = "molecularWeight"
    'Compounds
    Public Const CpCASNO As String = "CASNO"
    Public Const CpCASREGISTRYNUMBER As String = "casRegistryNumber"
    Public Const CpIUPACNAME As String = "iupacName"
    Public Const CpSTRUCTUREFORMULA As String = "structureFormula"
    Public Const CpCHEMICALFORMULA As String = "chemicalFormula"
    Public Const CpNORMALBOILINGPOINT As String = "normalBoilingPoint"
    Public Const CpNORMALFREEZINGPOINT As String = "normalFreezingPoint"
    Public Const CpSTANDARDFORMATIONENTHALPYGAS As String = "standardFormationEnthalpyGas"
    Public Const CpSTANDARDENTROPYGAS As String = "standardEntropyGas"
    Public Const CpCRITICALTEMPERATURE As String = "criticalTemperature"
    Public Const CpCRITICALPRESSURE As String = "criticalPressure"
    Public Const CpCRITICALVOLUME As String = "criticalVolume"
    Public Const CpCRITICALDENSITY As String = "criticalDensity"
    Public Const CpCRITICALCOMPRESSIBILITYFACTOR As String = "CriticalCompressibilityFactor"
    Public Const CpACENTRICFACTOR As String = "acentricFactor"
    Public Const CpLIQUIDDENSITYAT25C As String = "liquidDensityAt25C"
    Public Const CpLIQUIDVOLUMEAT25C As String = "liquidVolumeAt25C"
    Public Const CpDIPOLEMOMENT As String = "DipoleMoment" 'old
    Public Const CpGYRATIONRADIUS As String = "GyrationRadius"
    '   Physical properties and their units
    Public Const UcMOLARGASCONSTANT As Double = 8.314472
    ''' <summary>
    ''' COu constants hold the SI unit strings for values exchanged through CAPE-OPEN, HYu constants
    ''' hold kilo-scaled alternatives such as kPa and kgmole/m3, and Pp constants are the property
    ''' identifiers passed to GetProp and SetProp.
    ''' </summary>
    Public Const COuTEMPERATURE As String = "K"
    Public Const PpTEMPERATURE As String = "temperature"
    Public Const COuPRESSURE As String = "Pa"
    Public Const COuFUGACITY As String = "Pa"
    Public Const HYuPRESSURE As String = "kPa"
    Public Const PpPRESSURE As String = "pressure"
    Public Const PpFUGACITY As String = "fugacity"
    Public Const PpLOGFUGACITY As String = "LogFugacity"
    Public Const COuLOGFUGACITY As String = "Pa"
    Public Const PpENTHALPY As String = "enthalpy"
    Public Const PpENTROPY As String = "entropy"
    Public Const PpVOLUME As String = "volume"
    Public Const PpENERGY As String = "energy"
    Public Const PpFREEENERGY As String = "freeEnergy"
    Public Const PpGIBBSFREEENERGY As String = "GibbsFreeEnergy"
    Public Const PpHELMHOLTZFREEENERGY As String = "HelmholtzfreeEnergy"
    Public Const COuVOLUME_ML As String = "m3/gmole"
    Public Const HYuVOLUME_ML As String = "m3/kgmole"
    Public Const COuVOLUME_MS As String = "m3/kg"
    Public Const PpDENSITY As String = "density"
    Public Const COuDENSITY_ML As String = "gmole/m3"
    Public Const HYuDENSITY_ML As String = "kgmole/m3"
    Public Const COuDENSITY_MS As String = "kg/m3"
    Public Const COuENTHALPY_ML As String = "J/gmole"
    Public Const COuENTHALPY_MS As String = "J/kg"
    Public Const PpDEWPOINTPRESSURE As String = "dewPointPressure"
    Public Const PpDEWPOINTTEMPERATURE As String = "dewPointTemperature"
    Public Const COuENTROPY_ML As String = "J/gmole-K"
    Public Const COuENTROPY_MS As String = "J/kg-K"
    Public Const COuHEATCAPACITY_ML As String = "J/gmole-K"
    Public Const COuHEATCAPACITY_MS As String = "J/kg-K"
    Public Const PpHEATCAPACITY As String = "heatCapacity"
    Public Const PpHEATCAPACITYCV As String = "heatCapacityCV"
    Public Const COuENERGY_ML As String = "J/gmole"
    Public Const COuENERGY_MS As String = "J/kg"
    Public Const PpMASS As String = "mass"
    Public Const PpMOLES As String = "moles"
    Public Const PpMOLFRACTION As String = "molFraction"
    Public Const PpFLOW As String = "flow"
    Public Const PpFRACTION As String = "fraction"
    Public Const PpTOTALFLOW As String = "totalFlow"
    Public Const PpPHASEFRACTION As String = "phaseFraction"
    Public Const COuFLOW_ML As String = "gmole/s"
    Public Const COuPATCHFLOW_ML As String = "kgmole/s"
    Public Const COuFLOW_MS As String = "kg/s"
    Public Const COuSURFACETENSION As String = "N/m"
    Public Const HYuSURFACETENSION As String = "dyne/cm"
    Public Const PpSURFACETENSION As String = "surfaceTension"
    Public Const PpCOMPRESSIBILITYCOEFFICIENT As String = "compressibility"
    Public Const PpCOMPRESSIBILITYFACTOR As String = "compressibilityFactor"
    Public Const COuVISCOSITY As String = "Pa-s"
    Public Const PpVISCOSITY As String = "viscosity"
    Public Const COuTHERMALCONDUCTIVITY As String = "W/m-K"
    Public Const PpTHERMALCONDUCTIVITY As String = "thermalConductivity"
    Public Const COuVAPORPRESSURE As String = "Pa"
    Public Const PpVAPORPRESSURE As String = "vaporPressure"
    ''' <summary>
    ''' The dimensionless quantities (fugacity and activity coefficients, activity, K-values) carry
    ''' no unit string, so their unit constants are Nothing.
    ''' </summary>
    Public Const COuFUGACITYCOEFFICIENT As String = Nothing
    Public Const COuLOGFUGACITYCOEFFICIENT As String = Nothing
    Public Const COuACTIVITYCOEFFICIENT As String = Nothing
    Public Const COuACTIVITY As String = Nothing
    Public Const PpFUGACITYCOEFFICIENT As String = "fugacityCoefficient"
    Public Const PpACTIVITYCOEFFICIENT As String = "activityCoefficient"
    Public Const PpACTIVITY As String = "activity"
    Public Const PpLOGFUGACITYCOEFFICIENT As String = "logFugacityCoefficient"
    Public Const COuDERIVATIVE_INFIX As String = ".D"
    Public Const COuENTHALPYDTEMPERATURE_ML As String = "J/gmole-K"
    Public Const COuENTHALPYDTEMPERATURE_MS As String = "J/kg-K"
    ''' <summary>
    ''' Derivative identifiers have the form root + ".D" + variable, which is the form
    ''' createDerivative builds and getRootProperty splits at the first ".D".
    ''' </summary>
    Public Const PpENTHALPYDTEMPERATURE As String = "enthalpy.Dtemperature"
    Public Const PpHEATCAPACITYDTEMPERATURE As String = "heatCapacity.Dtemperature"
    Public Const PpFUGACITYCOEFFICIENTDTEMPERATURE As String = "fugacityCoefficient.Dtemperature"
    Public Const PpVOLUMEDTEMPERATURE As String = "volume.Dtemperature"
    Public Const PpENTROPYDTEMPERATURE As String = "entropy.Dtemperature"
    Public Const PpDENSITYDTEMPERATURE As String = "density.Dtemperature"
    Public Const PpGIBBSFREEENERGYDTEMPERATURE As String = "GibbsFreeEnergy.Dtemperature"
    Public Const PpENTHALPYDPRESSURE As String = "enthalpy.Dpressure"
    Public Const PpFUGACITYCOEFFICIENTDPRESSURE As String = "fugacityCoefficient.Dpressure"
    Public Const PpVOLUMEDPRESSURE As String = "volume.Dpressure"
    Public Const PpENTROPYDPRESSURE As String = "entropy.Dpressure"
    Public Const PpDENSITYDPRESSURE As String = "density.Dpressure"
    Public Const PpHEATCAPACITYDPRESSURE As String = "heatCapacity.Dpressure"
    Public Const PpEXCESSENTHALPY As String = "excessEnthalpy"
    Public Const PpEXCESSENTROPY As String = "excessEntropy"
    Public Const PpEXCESSGIBBSFREEENERGY As String = "excessEnergy"
    Public Const PpEXCESSHELMHOLTZFREEENERGY As String = "excessFreeEnergy"
    Public Const PpEXCESSENERGY As String = "excessEnergy"
    Public Const PpEXCESSVOLUME As String = "excessVolume"
    Public Const PpSELFDIFFUSIONCOEFFICIENT As String = "selfDiffusionCoefficient"
    Public Const COuKVALUES As String = Nothing
    Public Const COuLOGKVALUES As String = Nothing
    Public Const PpKVALUES As String = "kvalues"
    Public Const PpLOGKVALUES As String = "logKvalues"
    'Phases
    Public Const ctPURE As String = "Pure"
    Public Const ctMIXTURE As String = "Mixture"
    Public Const bsMOLE As String = "mole"
    Public Const bsMASS As String = "mass"
    ''' <summary>
    ''' Phase names: isCapePhase accepts exactly these eight, isTwoPhase treats VaporLiquid and
    ''' LiquidLiquid as two-phase, and propAcceptsPhase handles Overall on its own.
    ''' </summary>
    Public Const phVAPOR As String = "Vapor"
    Public Const phLIQUID As String = "Liquid"
    Public Const phSOLID As String = "Solid"
    Public Const phVAPORLIQUID As String = "VaporLiquid"
    Public Const phLIQUIDLIQUID As String = "LiquidLiquid"
    Public Const phOVERALL As String = "Overall"
    Public Const phLIQUID1 As String = "Liquid1"
    Public Const phLIQUID2 As String = "Liquid2"
    'Calculation types
    Public Const FlTP As String = "TP"
    Public Const FlTVF As String = "TVF"
    Public Const FlPVF As String = "PVF"
    Public Const FlPH As String = "PH"
    Public Const FlTH As String = "TH"

    '   Utility Property names
    Public Const PfWATSONK As String = "WatsonK"
    Public Const PfTRUEVAPORPRESSURE As String = "TrueVaporPressure"
    Public Const PfREIDVAPORPRESSURE As String = "ReidVaporPressure"
    Public Const PfFLASHPOINT As String = "FlashPoint"
    Public Const PfPOURPOINT As String = "PourPoint"
    Public Const PfCLOUDPOINT As String = "CloudPoint"
    Public Const PfFREEZEPOINT As String = "FreezePoint"
    Public Const PfANILINEPOINT As String = "AnilinePoint"
    Public Const PfVISCOSITYAT100F As String = "ViscosityAt100F"
    Public Const PfVISCOSITYAT210F As String = "ViscosityAt210F"
    Public Const PfREFRACTIVEINDEX As String = "RefractiveIndex"
    Public Const PfNORMALPARAFINSINDEX As String = "NormalParafinsIndex"
    Public Const PfCETANEINDEX As String = "CetaneIndex"
    Public Const PfRON As String = "RON"
    Public Const PfMON As String = "MON"
    Public Const PfPARAFFINS As String = "Paraffins"
    Public Const PfOLEFINS As String = "Olefins"
    Public Const PfISOPARAFINS As String = "IsoParafins"
    Public Const PfNAPTHENES As String = "Napthenes"
    Public Const PfAROMATICS As String = "Aromatics"
    Public Const PfMERCAPTANSULPHUR As String = "MercaptanSulphur"
    Public Const PfSULPHUR As String = "Sulphur"
    Public Const PfNICKEL As String = "Nickel"
    Public Const PfNITROGEN As String = "Nitrogen"
    Public Const PfVANADIUM As String = "Vanadium"
    Public Const PfCONRADSONCARBON As String = "ConradsonCarbon"
    Public Const PfASPHALTENES As String = "Asphaltenes"
    Public Const PfCUTPOINTCURVE As String = "CutPointCurve"
    Public Const PfD86CURVE As String = "D86Curve"
    Public Const PfD86CORRECTEDCURVE As String = "D86CorrectedCurve"
    Public Const PfTBPCURVE As String = "TBPCurve"
    Public Const PfD1160VACCURVE As String = "D1160VacCurve"
    Public Const PfD1160ATMCURVE As String = "D1160AtmCurve"
    Public Const PfCRITICALTEMPERATURECURVE As String = "CriticalTemperatureCurve"
    Public Const PfCRITICALPRESSURECURVE As String = "CriticalPressureCurve"
    Public Const PfACENTRICFACTORCURVE As String = "AcentricFactorCurve"
    Public Const PfMOLEWEIGHTCURVE As String = "MoleWeightCurve"
    Public Const PfSPGRCURVE As String = "SPGRCurve"
    Public Const PfMASSDENSITYCURVE As String = "MassDensityCurve"
    Public Const PfPARAFFINSCURVE As String = "ParaffinsCurve"
    Public Const PfOLEFINSCURVE As String = "OlefinsCurve"
    Public Const PfISOPARAFINSCURVE As String = "IsoParafinsCurve"
    Public Const PfNAPTHENESCURVE As String = "NapthenesCurve"
    Public Const PfAROMATICSCURVE As String = "AromaticsCurve"
    Public Const PfSULPHURCURVE As String = "SulphurCurve"
    Public Const PfCRITICALTEMPERATURE As String = "CriticalTemperature"
    Public Const PfCRITICALPRESSURE As String = "CriticalPressure"
    Public Const PfCRITICALVOLUME As String = "CriticalVolume"
    Public Const PfACENTRICITY As String = "Acentricity"
    Public Const PfMOLECULARWEIGHT As String = "MolecularWeight"
    Public Const PfLIQUIDDENSITY As String = "LiquidDensity"
    Public Const PfNORMALBOILINGPOINT As String = "NormalBoilingPoint"
    Public Const PfSPGR As String = "SPGR"
    '   Packaging
    Public Const HyTPButil As String = "bptableutility"


    '-------------------- Handling conventions & Identifiers
    ''' <summary>
    ''' api identifiers handled as case Insensitive.
    ''' </summary>
    ''' <param name="str_Renamed"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function CapeId(ByRef str_Renamed As Object) As String
        ' UCase upper-cases the value, so callers compare identifiers by comparing CapeId results;
        ' Nothing is passed through rather than converted.
        If str_Renamed Is Nothing Then
            CapeId = Nothing
        Else : CapeId = UCase(str_Renamed)
        End If
    End Function
    Public Function sameId(ByVal str1 As Object, ByVal str2 As Object) As Boolean
        ' Both sides are upper-cased before the comparison, so "Enthalpy" and "ENTHALPY" are the
        ' same identifier.
        sameId = CapeId(CStr(str1)) = CapeId(str2)
    End Function
    Public Function isCapePhase(ByRef phase As String) As Boolean
        ' The result starts as True, and the first Case lists the accepted phases with an empty
        ' body, so only Case Else clears it; the other classifiers below use the same pattern.
        isCapePhase = True
        Select Case CapeId(phase)
            Case CapeId(phVAPOR), CapeId(phLIQUID), CapeId(phSOLID), CapeId(phVAPORLIQUID), CapeId(phLIQUIDLIQUID), CapeId(phOVERALL), CapeId(phLIQUID1), CapeId(phLIQUID2)
            Case Else
                isCapePhase = False
        End Select
    End Function
    Public Function isCapeCalcType(ByRef ctype_Renamed As String) As Boolean
        isCapeCalcType = True
        Select Case CapeId(ctype_Renamed)
            ' Mixture and an absent calculation type both pass, since VB string comparison treats
            ' Nothing like an empty string; Pure is the only other accepted value.
            Case CapeId(ctMIXTURE), Nothing
            Case CapeId(ctPURE)
            Case Else : isCapeCalcType = False
        End Select
    End Function
    Public Function isCapeBasis(ByRef basis As String) As Boolean
        isCapeBasis = True
        Select Case CapeId(basis)
            ' An empty or absent basis is valid, just as an absent calculation type is, alongside
            ' mole and mass.
            Case Nothing
            Case CapeId(bsMOLE)
            Case CapeId(bsMASS)
            Case Else
                isCapeBasis = False
        End Select
    End Function
    Public Function maybePure(ByRef propName As String) As Boolean
        ' Temperature and pressure fall into the empty first case and keep False; every other name
        ' counts as possibly pure unless it is one of the flow or fraction names.
        maybePure = False
        Select Case CapeId(propName)
            Case CapeId(PpTEMPERATURE), CapeId(PpPRESSURE)
            Case Else : maybePure = Not measuresFractionsOrFlows(propName)
        End Select
    End Function

    ''' <summary>
    ''' True only for names that are neither flows or fractions nor temperature or pressure; And
    ''' evaluates all three tests, and each test only compares strings.
    ''' </summary>
    Public Function mayBeCalculated(ByRef nonConstProp As String) As Boolean
        'true iff it or its counterpart variable (varied) must be modifiable
        'variable property: may have to be calculated.
        mayBeCalculated = (Not measuresFractionsOrFlows(nonConstProp)) And
                          (Not sameId(nonConstProp, PpTEMPERATURE)) And
                          (Not sameId(nonConstProp, PpPRESSURE))
    End Function
    Public Function measuresFractionsOrFlows(ByRef propName As String) As Boolean
        ' Exactly four names count here: flow, totalFlow, phaseFraction and fraction. The whole
        ' name is compared, so a derivative form such as "flow.Dtemperature" does not match.
        measuresFractionsOrFlows = True
        Select Case CapeId(propName)
            Case CapeId(PpFLOW), CapeId(PpTOTALFLOW), CapeId(PpPHASEFRACTION), CapeId(PpFRACTION)
            Case Else : measuresFractionsOrFlows = False
        End Select
    End Function
    Public Function hasMassInNumerator(ByRef propName As String) As Boolean
        ' Density counts as having mass in the numerator, and so do the four flow and fraction
        ' names; everything else is False.
        hasMassInNumerator = True
        Select Case CapeId(propName)
            Case CapeId(PpDENSITY)
            Case Else : hasMassInNumerator = measuresFractionsOrFlows(propName)
        End Select
    End Function

    ''' <summary>
    ''' Returns the negation of measuresFractionsOrFlows; getCalctype uses it to choose between
    ''' Mixture and no calculation type.
    ''' </summary>
    Public Function acceptsMixture(ByRef nonConstProp As String) As Boolean
        'mixture props:=property varies with the composition; flows (can measure or represent pure phases)
        If measuresFractionsOrFlows(nonConstProp) Then acceptsMixture = False Else acceptsMixture = True
    End Function
    Public Function hasMassInDenominator(ByRef propName As String) As Boolean
        ' Volume, enthalpy, entropy and heatCapacity match by full name. Other names match only
        ' when their root is enthalpy, so "enthalpy.Dtemperature" gives True while
        ' "entropy.Dtemperature" gives False.
        hasMassInDenominator = True
        Select Case CapeId(propName)
            Case CapeId(PpVOLUME), CapeId(PpENTHALPY), CapeId(PpENTROPY), CapeId(PpHEATCAPACITY)
            Case Else : hasMassInDenominator = hasAsRootProperty(propName, PpENTHALPY)
        End Select
    End Function


    '--------------------- derivatives

    Private Const CO_DER = ".D"

    Public Function isDerivative(ByRef prop As String) As Boolean
        isDerivative = False
        ' The ".D" scan of the upper-cased name is only a pre-check; a name counts as a derivative
        ' only if one of the four known suffixes is found, so "x.Dfoo" returns False.
        Dim loc As Integer = InStr(1, CapeId(prop), CO_DER)
        If loc >= 1 Then
            If isTderivative(prop) Then isDerivative = True : Exit Function
            If isPderivative(prop) Then isDerivative = True : Exit Function
            If isMolesDerivative(prop) Then isDerivative = True : Exit Function
            If isFractionDerivative(prop) Then isDerivative = True
        End If

    End Function
    Public Function createDerivative(ByRef baseProp As String, ByRef derivProp As String) As String
        ' Joins the parts without any check: ("enthalpy", "temperature") gives
        ' "enthalpy.Dtemperature", the same string as PpENTHALPYDTEMPERATURE. Passing a derivative
        ' as baseProp chains a second suffix.
        createDerivative = baseProp + CO_DER + derivProp
    End Function
    Public Function isMolesDerivative(ByRef prop As String) As Boolean
        ' The suffix tests search anywhere in the name, so "fugacity.Dtemperature.Dmoles" is both
        ' a temperature derivative and a moles derivative.
        isMolesDerivative = InStr(1, CapeId(prop), CapeId(".Dmoles")) >= 1
    End Function
    Public Function isFractionDerivative(ByRef prop As String) As Boolean
        isFractionDerivative = InStr(1, CapeId(prop), CapeId(".DmolFraction")) >= 1
    End Function
    Public Function isTderivative(ByRef prop As String) As Boolean
        isTderivative = InStr(1, CapeId(prop), CapeId(".Dtemperature")) >= 1
    End Function
    Public Function isPderivative(ByRef prop As String) As Boolean
        isPderivative = InStr(1, CapeId(prop), CapeId(".Dpressure")) >= 1
    End Function

    Public Function getRootProperty(ByRef prop As Object) As String
        '   e.g., "prop.Dtemperature.Dmolfraction" -> "prop"
        Dim loc As Integer     'case Sensitive comparison
        ' InStr returns 0 when ".D" is absent, and 0 equals Nothing for an Integer, so the whole
        ' name is returned. Otherwise the text before the first ".D" is kept in its original case;
        ' for "enthalpy.Dtemperature", loc is 9 and the root is "enthalpy".
        loc = InStr(1, CapeId(prop), CO_DER)
        If loc = Nothing Then : getRootProperty = prop
        Else : getRootProperty = Left(prop, loc - 1)
        End If
    End Function

    ''' <summary>
    ''' Compares roots, so both "enthalpy" and "enthalpy.Dpressure" have enthalpy as their root
    ''' property.
    ''' </summary>
    Public Function hasAsRootProperty(ByRef propToTest As Object, ByRef basicProp As String) As Boolean
        'if propToTest = basicProp then it rightfully accompanies it.
        hasAsRootProperty = sameId(getRootProperty(propToTest), basicProp)
    End Function

    Public Function acceptsOnlyOverall(ByRef nonConstProp As String) As Boolean
        ' Only temperature, pressure and totalFlow are overall-only, which is how getValidPhase
        ' picks Overall for them.
        acceptsOnlyOverall = True
        Select Case CapeId(nonConstProp)
            Case CapeId(PpTEMPERATURE), CapeId(PpPRESSURE), CapeId(PpTOTALFLOW)
            Case Else
                acceptsOnlyOverall = False
        End Select
    End Function
    ''' <summary>
    ''' Overall is accepted for the overall-only names and for every name with a mole basis, such as
    ''' enthalpy, but not for, say, fugacity.
    ''' </summary>
    Public Function acceptsOverall(ByRef nonConstProp As String) As Boolean
        '   If an overall property can be redefined, then composition AND temp. & pressure.
        If acceptsOnlyOverall(nonConstProp) Then acceptsOverall = True Else acceptsOverall = acceptsMoleBasis(nonConstProp)
    End Function
    Public Function acceptsMoleBasis(ByRef nonConstProp As String) As Boolean
        ' The root is classified, so derivatives inherit the basis of their base property; for
        ' example, "entropy.Dtemperature" accepts a mole basis.
        Dim prop As String = getRootProperty(nonConstProp)
        acceptsMoleBasis = True
        Select Case CapeId(prop)
            Case CapeId(PpDENSITY), CapeId(PpENTHALPY), CapeId(PpENTROPY), CapeId(PpEXCESSENTHALPY), CapeId(PpEXCESSENTROPY), CapeId(PpEXCESSGIBBSFREEENERGY), CapeId(PpEXCESSHELMHOLTZFREEENERGY), CapeId(PpEXCESSENERGY)
            Case CapeId(PpEXCESSVOLUME), CapeId(PpFLOW), CapeId(PpFRACTION), CapeId(PpGIBBSFREEENERGY), CapeId(PpHEATCAPACITY)
            Case CapeId(PpHEATCAPACITYCV), CapeId(PpHELMHOLTZFREEENERGY), CapeId(PpPHASEFRACTION), CapeId(PpTOTALFLOW), CapeId(PpVOLUME)
            Case Else : acceptsMoleBasis = False
        End Select
    End Function
    Public Function getBasis(ByRef nonConstProp As String) As String
        ' Gives "mole" when a basis applies and no basis otherwise. Mass is never chosen here, so
        ' the automatic get and set calls use a mole basis whenever a basis exists.
        getBasis = CStr(IIf(acceptsMoleBasis(nonConstProp), bsMOLE, Nothing))
    End Function
    Public Function getValidPhase(ByRef nonConstProp As String) As String
        ' Checks run in order. Two-phase properties get VaporLiquid; temperature, pressure and
        ' totalFlow get Overall; the two compressibility names, compared by full name, get Vapor;
        ' all others default to Liquid. For example, "surfaceTension" gets VaporLiquid and
        ' "enthalpy" gets Liquid.
        If acceptsTwoPhase(nonConstProp) Then
            getValidPhase = phVAPORLIQUID
        ElseIf acceptsOnlyOverall(nonConstProp) Then
            getValidPhase = phOVERALL
        ElseIf sameId(nonConstProp, PpCOMPRESSIBILITYCOEFFICIENT) Or
                           sameId(nonConstProp, PpCOMPRESSIBILITYFACTOR) Then
            getValidPhase = phVAPOR
        Else
            getValidPhase = phLIQUID
        End If
    End Function
    Public Function getCalctype(ByRef nonConstProp As String) As String
        ' Gives Mixture for every name except the four flow and fraction names, which get no
        ' calculation type.
        getCalctype = CStr(IIf(acceptsMixture(nonConstProp), ctMIXTURE, Nothing))
    End Function
    Public Function alwaysHasArrayValue(ByRef nonConstProp As String) As Boolean
        ' Fugacity, fugacity and activity coefficients, activity, K-value, self-diffusion,
        ' fraction and flow names are always array-valued. The root is tested, so their
        ' derivatives are too.
        Dim prop As String = getRootProperty(nonConstProp)
        alwaysHasArrayValue = True
        Select Case CapeId(prop)
            Case CapeId(PpFUGACITY), CapeId(PpFUGACITYCOEFFICIENT), CapeId(PpLOGFUGACITYCOEFFICIENT), CapeId(PpKVALUES), CapeId(PpLOGKVALUES), CapeId(PpACTIVITY), CapeId(PpACTIVITYCOEFFICIENT), CapeId(PpSELFDIFFUSIONCOEFFICIENT), CapeId(PpFRACTION)
            Case CapeId(PpFLOW)
            Case Else : alwaysHasArrayValue = False
        End Select
    End Function
    Public Function propAcceptsPhase(ByRef nonConstProp As String, ByRef phaseName As String) As Boolean
        propAcceptsPhase = False
        ' An empty property or phase name is never accepted; this includes Nothing, since
        ' Len(Nothing) is 0.
        If Len(nonConstProp) = 0 Or Len(phaseName) = 0 Then Exit Function
        ' Overall is decided by acceptsOverall. Any other phase must match the kind of property:
        ' two-phase names only for two-phase properties, and single phases only for the rest. So
        ' kvalues with VaporLiquid is True, kvalues with Vapor is False, and enthalpy with
        ' LiquidLiquid is False.
        If sameId(phaseName, phOVERALL) Then : propAcceptsPhase = acceptsOverall(nonConstProp)
        Else
            Dim propTwoPhase As Boolean = acceptsTwoPhase(nonConstProp)
            If (isTwoPhase(phaseName)) Then
                propAcceptsPhase = propTwoPhase
            Else
                propAcceptsPhase = Not propTwoPhase
            End If
        End If
    End Function
    Public Function isTwoPhase(ByRef phaseName As String) As Boolean
        ' Only VaporLiquid and LiquidLiquid count; Liquid1 and Liquid2 are treated as single
        ' phases here.
        isTwoPhase = True
        Select Case CapeId(phaseName)
            Case CapeId(phVAPORLIQUID), CapeId(phLIQUIDLIQUID)
            Case Else : isTwoPhase = False
        End Select
    End Function
    Public Function acceptsTwoPhase(ByRef nonConstProp As String) As Boolean
        ' logKvalues, kvalues and surfaceTension are the two-phase properties; their derivatives
        ' count too, because the root is tested.
        Dim prop As String = getRootProperty(nonConstProp)
        acceptsTwoPhase = True
        Select Case CapeId(prop)
            Case CapeId(PpLOGKVALUES), CapeId(PpKVALUES), CapeId(PpSURFACETENSION)
            Case Else : acceptsTwoPhase = False
        End Select
    End Function

    '-------------- Type qualifier
    Public Sub createPropQualif(ByRef q As PropQualif)
        ' The ByRef parameter lets the caller's variable receive the new PropQualif, replacing any
        ' object it held.
        q = New PropQualif
    End Sub
    Public Sub loadPropQualif(ByRef q As PropQualif, ByVal property_Renamed As Object, ByVal phase As Object,
            ByVal CalcType As Object, ByVal basis As Object,
            Optional ByVal compIds As Object = Nothing, Optional ByVal isSetting As Boolean = False)
        ' Always starts from a fresh PropQualif, so no field survives from an earlier load; the
        ' fields are stored as given, without validation.
        createPropQualif(q)
        q.PropNames = property_Renamed
        q.phases = phase
        q.calcType = CalcType
        q.basis = basis
        If IsNothing(compIds) Then q.compIds = Nothing Else q.compIds = compIds
        If IsNothing(isSetting) Then q.isSetting = False Else q.isSetting = isSetting
    End Sub
    Public Function propQualifToStr(ByRef pq As PropQualif) As String
    End Function
    Public Function propQualifToStrAlways(ByRef pq As PropQualif) As String
        On Error GoTo propNameToStrErr
        ' prStr holds the text of the property names; the Select below writes the basis only when
        ' that whole text equals one of the listed names.
        Dim prStr As String = Utils.variantToStrAlways(pq.PropNames, Nothing, False)
        ' The output has the shape "{names,phases,compIds,basis,calcType}". The basis text is
        ' written only for the properties that have a basis.
        propQualifToStrAlways = "{" & Utils.variantToStrAlways(pq.PropNames, Nothing, False) & ","
        propQualifToStrAlways &= Utils.variantToStrAlways(pq.phases, Nothing, False) & ","
        propQualifToStrAlways &= Utils.variantToStrAlways(pq.compIds, Nothing, False) & ","
        Select Case CapeId(prStr)
            Case CapeId(PpDENSITY), CapeId(PpENTHALPY), CapeId(PpENTROPY), CapeId(PpEXCESSENTHALPY), CapeId(PpEXCESSENTROPY), CapeId(PpEXCESSGIBBSFREEENERGY),
            CapeId(PpEXCESSHELMHOLTZFREEENERGY), CapeId(PpEXCESSENERGY),
            CapeId(PpEXCESSVOLUME), CapeId(PpFLOW), CapeId(PpFRACTION), CapeId(PpGIBBSFREEENERGY), CapeId(PpHEATCAPACITY), CapeId(PpHEATCAPACITYCV),
            CapeId(PpHELMHOLTZFREEENERGY), CapeId(PpPHASEFRACTION), CapeId(PpTOTALFLOW)
                propQualifToStrAlways &= Utils.variantToStrAlways(pq.basis, Nothing, False) & ","
            ' Volume sits in its own case but writes the basis the same way as the names above.
            Case CapeId(PpVOLUME) : propQualifToStrAlways &= Utils.variantToStrAlways(pq.basis, Nothing, False) & ","
            ' Every other property leaves the basis slot empty but still writes its comma, so the
            ' output keeps five fields.
            Case Else : propQualifToStrAlways &= ","
        End Select
        propQualifToStrAlways &= Utils.variantToStrAlways(pq.calcType, Nothing, False) & "}"
        Exit Function
propNameToStrErr:
        ' On any error a message box is shown, and the function returns whatever text it had built
        ' before the failing step.
        MsgBox("crash in propQualifToStr")
    End Function

    '----------------- Access real values
    Public Function GetPropAuto(ByRef matobj As ICapeThermoMaterialObject,
           ByVal property_Renamed As String,
           Optional ByRef phase As Object = Nothing
          ) As Object
        'real property access for VB types
        If IsNothing(phase) Then phase = getValidPhase(property_Renamed)
        ' phase is ByRef, so both the default from getValidPhase and any switch made below are
        ' written back to a variable the caller passed. The loop runs at most twice. It retries
        ' only for surfaceTension when the VaporLiquid request returned Nothing, and the second
        ' pass asks for Liquid, which fails the retry test and exits.
        Do
            '   captures vapor liquid errors (no vapor liquid interf. for instance)
            '   does not capture the "differentiation between *variable and fixed auto
            Dim calcType As String = getCalctype(property_Renamed)
            Dim basis As String = getBasis(property_Renamed)
            ' safeGetProp turns any error into Nothing, which is what the retry test below checks
            ' for.
            GetPropAuto = safeGetProp(matobj, property_Renamed, CStr(phase), Nothing, calcType, basis)
            ' phase is compared to phVAPORLIQUID by exact spelling rather than through sameId, so
            ' only that exact text leads to the Liquid retry.
            If (IsNothing(GetPropAuto)) And sameId(property_Renamed, PpSURFACETENSION) And (phase = phVAPORLIQUID) Then
                phase = phLIQUID
                'and repeat once, in case pure physical property supports liquid/liquid/VLE properties and PME doesn't
            Else
                Exit Do
            End If
        Loop While True

    End Function

    Public Function safeGetProp(ByRef matobj As ICapeThermoMaterialObject, ByRef property_Renamed As String,
                       ByRef phase As String, ByRef compIds As Object, ByRef CalcType As String, ByRef basis As String) As Object
        '   to avoid tricky errors when attempting to get vl prop when only the v exists.
        '   well now apparently does not capture the differentiation between *variable and fixed auto
        On Error GoTo errsafeGetProp 'for some reason, vl properties are not found
        ' Any error from the material object's GetProp skips the assignment, so the function
        ' returns Nothing instead of raising, and callers see a failure the same way as an empty
        ' result.
        safeGetProp = matobj.GetProp(property_Renamed, phase, compIds, CalcType, basis)
        Exit Function
errsafeGetProp:
    End Function
    Public Sub SetPropAuto(ByRef matobj As ICapeThermoMaterialObject, ByVal property_Renamed As String, ByVal val_Renamed As Object,
                    Optional ByRef phase As Object = Nothing)
        'real property access for VB types; shortens more precise CO SetProp calls
        '   chemsep throws error if a value is empty
        On Error GoTo errSetPropAuto
        Dim Phase_str As String
        ' An empty value triggers popUpError with code 100 before SetProp is reached; the message
        ' names the property and phase.
        If IsNothing(val_Renamed) Then _
           popUpError(100, "Cannot set empty value to " & property_Renamed & "," & variantToStrAlways(phase, Nothing, False), Nothing)
        ' When the caller gives no phase, the phase falls back to getValidPhase; for example,
        ' totalFlow gets Overall. IIf evaluates both branches, so getValidPhase runs even when a
        ' phase is supplied.
        Phase_str = CStr(IIf(IsNothing(phase), getValidPhase(property_Renamed), phase))
        ' The calculation type and basis come from the same rules GetPropAuto uses, so a value
        ' written here is read back with matching qualifiers; compound ids are left as Nothing.
        matobj.SetProp(property_Renamed, Phase_str, Nothing, getCalctype(property_Renamed), getBasis(property_Renamed), SASetProp(val_Renamed))
        Exit Sub
errSetPropAuto:
        ' Any error in the steps above, including one raised by SetProp, ends up here and is
        ' handed to forwardError.
        forwardError("")
    End Sub
    Public Sub copyMOState(ByRef targetMO As ICapeThermoMaterialObject, ByRef sourceMO As ICapeThermoMaterialObject)
        ' Each property is read from the source and written to the target on the Overall phase:
        ' composition first, then temperature, pressure and total flow. The TP flash follows, once
        ' temperature and pressure are in place.
        SetPropAuto(targetMO, PpFRACTION, GetPropAuto(sourceMO, PpFRACTION, phOVERALL), phOVERALL)
        SetPropAuto(targetMO, PpTEMPERATURE, GetPropAuto(sourceMO, PpTEMPERATURE, phOVERALL), phOVERALL)
        SetPropAuto(targetMO, PpPRESSURE, GetPropAuto(sourceMO, PpPRESSURE, phOVERALL), phOVERALL)
        SetPropAuto(targetMO, PpTOTALFLOW, GetPropAuto(sourceMO, PpTOTALFLOW, phOVERALL), phOVERALL)
        '   call because otherwise the releaseMO call on the original sourceMO could properly release the system phases.
        targetMO.CalcEquilibrium(FlTP, Nothing)
    End Sub
    '--------------------- getCOIdName
    ''' <summary>
    ''' very likely far buggy, especially with windows classic vb
    ''' </summary>
    ''' <param name="par"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function getCOIdName(ByRef par As Object) As String
        '       this is very buggy, in particular with windows classic. Concerns possibly thrown COmobjects.
        '   could be avoided with seasoned duck typing
        '   Makes it possible to add a class created by chemsep,for instance, without modifying the COIdentifiers
        On Error GoTo noComponentIdentifier
        ' A name is returned only for objects that can be cast to ICapeIdentification; a failed
        ' cast or property call jumps to the placeholder text below.
        getCOIdName = CType(par, CAPEOPEN.ICapeIdentification).ComponentName
        Exit Function
noComponentIdentifier:
        Return "<Identif. not available>"
    End Function
    '--------------------- Conversion
    Public Function portDirectionName(ByRef dir_Renamed As CapePortDirection) As String
        ' Maps the three CAPE port directions to INLET_STR, OUTLET_STR and INLET_OUTLET_STR; any
        ' other value goes to popUpError and no name is assigned.
        Select Case dir_Renamed
            Case CapePortDirection.CAPE_INLET
                portDirectionName = INLET_STR
            Case CapePortDirection.CAPE_OUTLET
                portDirectionName = OUTLET_STR
            Case CapePortDirection.CAPE_INLET_OUTLET
                portDirectionName = INLET_OUTLET_STR
            Case Else
                popUpError(100, "Bad port direction: " & CStr(dir_Renamed), Nothing)
        End Select
    End Function
    Public Function portDirectionVal(ByRef dir_Renamed As String) As CapePortDirection
        ' Case-insensitive inverse of portDirectionName, so "inlet" and "INLET" both give
        ' CAPE_INLET; unmatched text goes to popUpError.
        Select Case CapeId(dir_Renamed)
            Case CapeId(INLET_STR)
                portDirectionVal = CapePortDirection.CAPE_INLET
            Case CapeId(OUTLET_STR)
                portDirectionVal = CapePortDirection.CAPE_OUTLET
            Case CapeId(INLET_OUTLET_STR)
                portDirectionVal = CapePortDirection.CAPE_INLET_OUTLET
            Case Else
                popUpError(100, "Bad port direction: " & dir_Renamed, Nothing)
        End Select
    End Function

    Public Function CAPEVBtypesMatch(ByRef vbtype As VariantType, ByRef capeType As eCapeParamType) As Boolean
        ' Compares after mapping the VB type: a Double matches CAPE_REAL, while a Short maps to
        ' CAPE_BAD_INT and so matches none of the five CO members.
        CAPEVBtypesMatch = paramCAPEType(vbtype) = capeType
    End Function
    Public Function paramCAPEType(ByRef partype As VariantType) As eCapeParamType
        ' VariantType.Array is a flag added to the element type, so an array of doubles (8192 + 5
        ' = 8197) is above Array and maps to CAPE_ARRAY before the Select is reached.
        If partype > VariantType.Array Then Return eCapeParamType.CAPE_ARRAY
        Select Case partype
            Case VariantType.Double : Return eCapeParamType.CAPE_REAL
            Case VariantType.Integer : Return eCapeParamType.CAPE_INT
            Case VariantType.Boolean : Return eCapeParamType.CAPE_BOOLEAN
            Case VariantType.String : Return eCapeParamType.CAPE_OPTION
            ' VB Short is 16-bit, while CAPE_INT corresponds to the 32-bit Integer, so Short maps
            ' to CAPE_BAD_INT, which paramTypeName shows as "(Non-long) integer".
            Case VariantType.Short : Return CAPE_BAD_INT
            ' Object maps to CAPE_BAD_EMPTY and Null to CAPE_BAD_NULL; any type not listed falls
            ' through to CAPE_BAD_UNKNOWN.
            Case VariantType.Object : Return CAPE_BAD_EMPTY
            Case VariantType.Null : Return CAPE_BAD_NULL
        End Select
        Return CAPE_BAD_UNKNOWN
    End Function
    Public Function paramVBType(ByRef partype As eCapeParamType) As VariantType
        ' Inverse of paramCAPEType for the five CO members; every sentinel or unknown value maps
        ' to VariantType.Object.
        Select Case partype
            Case eCapeParamType.CAPE_ARRAY : Return VariantType.Array
            Case eCapeParamType.CAPE_REAL : Return VariantType.Double
            Case eCapeParamType.CAPE_INT : Return VariantType.Integer
            Case eCapeParamType.CAPE_BOOLEAN : Return VariantType.Boolean
            Case eCapeParamType.CAPE_OPTION : Return VariantType.String
            Case Else : Return VariantType.Object 'probably unnecessary
        End Select
    End Function
    Public Function paramTypeName(ByRef partype As eCapeParamType) As String
        ' CAPE_BAD_NULL and CAPE_BAD_UNKNOWN have no case of their own, so both display as
        ' "<Unknown>".
        Select Case partype
            Case eCapeParamType.CAPE_ARRAY : Return CAPE_ARRAY_STR
            Case eCapeParamType.CAPE_REAL : Return CAPE_REAL_STR
            Case eCapeParamType.CAPE_INT : Return CAPE_INT_STR
            Case eCapeParamType.CAPE_BOOLEAN : Return CAPE_BOOLEAN_STR
            Case eCapeParamType.CAPE_OPTION : Return CAPE_OPTION_STR
            Case CAPE_BAD_INT : Return "(Non-long) integer"
            Case CAPE_BAD_EMPTY : Return "Empty"
            Case CAPE_BAD_OBJECT : Return "Interface"
            Case Else : Return "<Unknown>"
        End Select
    End Function
    Public Function paramType(ByRef partypeName As String) As eCapeParamType
        ' Matches the display names exactly and case-sensitively, unlike the identifier functions
        ' above; text with no match returns the default zero value of eCapeParamType.
        Select Case partypeName
            Case CAPE_ARRAY_STR : Return eCapeParamType.CAPE_ARRAY
            Case CAPE_REAL_STR : Return eCapeParamType.CAPE_REAL
            Case CAPE_INT_STR : Return eCapeParamType.CAPE_INT
            Case CAPE_BOOLEAN_STR : Return eCapeParamType.CAPE_BOOLEAN
            Case CAPE_OPTION_STR : Return eCapeParamType.CAPE_OPTION
        End Select
    End Function


End Module

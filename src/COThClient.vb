' Computes thermodynamic properties for a material through COMThermo, returning fugacities from
' HYSYS instead when that route applies. SetCOMThermoModel stores the vapour, liquid and flash
' model names and the material, and clears the property manager. That makes Initialize build the
' containers, compounds, models and interaction parameters again on the next property request.
' getCOMThermoProp drives the calculation: it loads temperature, pressure and composition into a
' phase, evaluates the COMThermo property mapped from the requested name, and converts the result.
' Failures are reported through the material's setCOError rather than raised to the caller.
Imports System.Runtime.InteropServices
Imports HYSYS
Imports THIPMANAGERLib

<ProgId("ActiveXtender.COThClient")> _
Public Class COThClient
    Private m_COTHcompCol As ThContainersLib.COTHCompoundCollection
    Private m_COTHCCS As ThContainersLib.ICompoundCollectionSetup
    Private m_COTHIP As ThPropertyManagerLib.COTHInteractionParameters
    Private m_COTHIPHypDb As ThPropertyManagerLib.IInteractionParametersInitFromHypDB
    Private m_COTHIPM As COTHIPManager
    Private m_COTHSIP As ThPropertyManagerLib.ISetupInteractionParameters
    Private m_COTHpropMan As ThPropertyManagerLib.COTHPropertyManager
    Private m_COTHenuReg As ThPropertyManagerLib.COTHPropertyEnumerationRegistry
    Private m_COTHflashMan As ThFlashManagerLib.COTHFlashManager
    Private m_COTHphaseCol As ThContainersLib.COTHPhaseCollection
    ''' <summary>
    ''' Grown one slot per component ID by Initialize, which rebuilds it on each initialization.
    ''' </summary>
    Private m_COTHcomps() As ThContainersLib.COTHCompound
    Private m_liquidModel As String
    Private m_vaporModel As String
    Private m_flashModel As String
    Public Structure COCOTHmapping
        Public COpropName As String
        Public cothpropname As String
    End Structure
    ''' <summary>
    ''' Each entry links a property name used by callers to a COMThermo property name. Several
    ''' caller names share one COMThermo name, so lookup order matters.
    ''' </summary>
    Private m_COCOTHmappings As Collection
    Private m_matclass As MaterialClass
    Public Enum ResetPropertiesSettings
        ''' <summary>
        ''' Passed to ResetProperties so a phase keeps no earlier values before new conditions are
        ''' loaded.
        ''' </summary>
        eKeepNothing = &H0
    End Enum
    ''' <summary>
    ''' Builds the name mapping table. m_COTHIPM is cleared here, so it is Nothing after
    ''' construction until Initialize creates a new manager.
    ''' </summary>
    Private Sub Class_Initialize_Renamed()
        m_COTHIPM = Nothing
        m_COCOTHmappings = New Collection
        Call Me.addCOTHmapping("fugacity", "LnFugacity")
        Call Me.addCOTHmapping("fugacityCoefficient", "LnFugacityCoeff")
        Call Me.addCOTHmapping("logFugacityCoefficient", "LnFugacityCoeff")
        Call Me.addCOTHmapping("kvalues", "LnFugacityCoeff")
        Call Me.addCOTHmapping("logKvalues", "LnFugacityCoeff")
        Call Me.addCOTHmapping("activity", "LnActivityCoeff")
        Call Me.addCOTHmapping("activityCoefficient", "LnActivityCoeff")

    End Sub
    Public Sub New()
        MyBase.New()
        m_COTHIP = New ThPropertyManagerLib.COTHInteractionParameters
        m_COTHIPM = New THIPMANAGERLib.COTHIPManager
        Class_Initialize_Renamed()
    End Sub
    ''' <summary>
    ''' The UBound loop expects m_COTHcomps to have been dimensioned by Initialize.
    ''' </summary>
    Private Sub Class_Terminate_Renamed()
        Dim i As Integer

        m_COTHcompCol = Nothing
        m_COTHCCS = Nothing
        m_COTHIP = Nothing
        m_COTHIPHypDb = Nothing
        m_COTHIPM = Nothing
        m_COTHSIP = Nothing
        m_COTHpropMan = Nothing
        m_COTHenuReg = Nothing
        m_COTHflashMan = Nothing
        m_COTHphaseCol = Nothing
        For i = 0 To UBound(m_COTHcomps)
            m_COTHcomps(i) = Nothing
        Next i
    End Sub
    Friend Sub Terminate()
        m_matclass = Nothing
    End Sub
    ''' <summary>
    ''' Gives the target this client's model names, so the target rebuilds its COMThermo objects on
    ''' its next property request. Because mat is passed ByRef, a Nothing material is replaced by a
    ''' new one.
    ''' </summary>
    Friend Sub copyToTarget(ByRef target As COThClient, ByRef mat As MaterialClass)
        Call target.SetCOMThermoModel(mat, Me.m_vaporModel, Me.m_liquidModel, Me.m_flashModel)
    End Sub

    Public ReadOnly Property COMThermoPhaseCol() As ThContainersLib.COTHPhaseCollection
        Get
            COMThermoPhaseCol = Me.m_COTHphaseCol
        End Get
    End Property
    Public ReadOnly Property COMThermoPropManager() As ThPropertyManagerLib.COTHPropertyManager
        Get
            COMThermoPropManager = Me.m_COTHpropMan
        End Get
    End Property
    Public ReadOnly Property COMThermoEnumerationRegistry() As ThPropertyManagerLib.COTHPropertyEnumerationRegistry
        Get
            COMThermoEnumerationRegistry = Me.m_COTHenuReg
        End Get
    End Property
    ''' <summary>
    ''' Needs m_COTHCCS, which is assigned only at the end of a successful Initialize. It strips the
    ''' COTHpath "models\" prefix, then uppercases the text before the first underscore. For
    ''' example, a remaining name "abc_def.x" gives ModelName "ABC".
    ''' </summary>
    Public Sub Init_InteractionParameters(ByRef model As String)
        Dim Name As String
        Dim i As Integer

        m_COTHIPHypDb = m_COTHIP
        m_COTHSIP = m_COTHIPHypDb

        Name = Right(model, Len(model) - Len(COTHpath() & "models\"))
        i = InStr(1, Name, "_")
        Name = UCase(Left(Name, i - 1))
        m_COTHSIP.ModelName = Name
        m_COTHCCS.InteractionParameters = m_COTHIP
    End Sub
    ''' <summary>
    ''' A model counts only when its name is non-empty and differs from the module's none-model
    ''' marker.
    ''' </summary>
    Public Function modelIsValid(ByRef modelName As String) As Boolean
        modelIsValid = (modelName <> COMTh2Hy.g_COTHnoneModel) And Len(modelName) > 0
    End Function
    ''' <summary>
    ''' A built property manager marks initialization; every failure path in Initialize resets it to
    ''' Nothing.
    ''' </summary>
    Public Function initialized() As Boolean
        initialized = Not (m_COTHpropMan Is Nothing)
    End Function
    ''' <summary>
    ''' Clearing the property manager makes initialized() False, so the next Initialize call
    ''' rebuilds everything with the new models.
    ''' </summary>
    Public Sub SetCOMThermoModel(ByRef matclass As MaterialClass, ByRef vaporModel As String, ByRef liquidModel As String, ByRef flashModel As String)
        Me.m_vaporModel = vaporModel
        Me.m_liquidModel = liquidModel
        Me.m_flashModel = flashModel
        If matclass Is Nothing Then matclass = New MaterialClass
        Me.m_matclass = matclass
        Me.m_COTHpropMan = Nothing
    End Sub
    ''' <summary>
    ''' Returns an empty string on success or when there is nothing to do, and an error message
    ''' otherwise.
    ''' </summary>
    Public Function Initialize() As String
        Dim i As Integer
        On Error GoTo EH04
        Initialize = ""
        ' Not binds tighter than And, so this exits when already initialized or when neither the
        ' vapour nor the liquid model is valid.
        If initialized() OrElse Not modelIsValid(m_vaporModel) And Not modelIsValid(m_liquidModel) Then
            Exit Function
        End If
        ' A failure while creating the COMThermo objects is reported as a licence problem. Any
        ' later failure gives the general message.
        On Error GoTo EH02
        m_COTHpropMan = New ThPropertyManagerLib.COTHPropertyManager
        m_COTHflashMan = New ThFlashManagerLib.COTHFlashManager
        m_COTHcompCol = New ThContainersLib.COTHCompoundCollection
        m_COTHphaseCol = New ThContainersLib.COTHPhaseCollection
        m_COTHenuReg = New ThPropertyManagerLib.COTHPropertyEnumerationRegistry
        On Error GoTo EH04

        CType(m_COTHphaseCol, ThContainersLib.IRegisterableObject).RegisterProperties(m_COTHenuReg)
        CType(m_COTHphaseCol, ThContainersLib.IPhaseCollection).Finalize(m_COTHcompCol, 4, 2)
        Dim vp As ThContainersLib.COTHPhase
        ' The vapour phase is retyped before the next lookup, so the second LocatePhase call is
        ' made after this phase has stopped being a feed phase.
        vp = m_COTHphaseCol.LocatePhase(ThContainersLib.tagPhaseTypeEnum.xptFeed, 0)
        vp.PhaseType = ThContainersLib.tagPhaseTypeEnum.xptVapour
        CType(vp, ThContainersLib.IRegisterableObject).RegisterProperties(m_COTHenuReg)

        Dim lp As ThContainersLib.COTHPhase
        lp = m_COTHphaseCol.LocatePhase(ThContainersLib.tagPhaseTypeEnum.xptFeed, 0)


        lp.PhaseType = ThContainersLib.tagPhaseTypeEnum.xptLiquid
        CType(lp, ThContainersLib.IRegisterableObject).RegisterProperties(m_COTHenuReg)
        Dim idNumbersComp As Object
        Dim ncOTHComps As ThPropertyManagerLib.IThermoPropertyManager1
        Dim COthComps As ThContainersLib.ICompoundInitFromHypDB

        idNumbersComp = m_matclass.componentIDNumbers

        ' Resetting first stops a rebuild from adding the compounds a second time to the same
        ' collection.
        m_COTHcompCol.Reset()
        For i = 0 To UBound(idNumbersComp)
            ReDim Preserve m_COTHcomps(i)
            m_COTHcomps(i) = New ThContainersLib.COTHCompound
            COthComps = m_COTHcomps(i)
            ' Each compound is loaded from the databases folder by its material component ID,
            ' keeping the material's component order.
            COthComps.Init(COMTh2Hy.COTHpath + "\databases\", idNumbersComp(i))
            m_COTHcompCol.AddCompound(COthComps)
        Next i

        ncOTHComps = m_COTHpropMan
        Call ncOTHComps.SetCompoundCollection(m_COTHcompCol)
        m_COTHpropMan.SetPropertyEnumerationRegistry(m_COTHenuReg)
        m_COTHflashMan.Initialize(m_COTHpropMan)
        ' The liquid model uses phase code 1 and the vapour model uses the vapour-phase tag. Each
        ' is loaded only if valid.
        If Me.modelIsValid(Me.m_liquidModel) Then Call ncOTHComps.SetPropModelCreatePropObjects(Me.m_liquidModel, 1)
        If Me.modelIsValid(Me.m_vaporModel) Then Call ncOTHComps.SetPropModelCreatePropObjects(Me.m_vaporModel, ThPropertyManagerLib.tagPhasePropEnum.xpVaporPhase)

        ' Unlike the liquid and vapour models, the flash model is a bare name and the models
        ' folder is prefixed here. Like them, it is loaded only when one is chosen.
        If Me.modelIsValid(Me.m_flashModel) Then Call ncOTHComps.SetPropModelCreatePropObjects(COMTh2Hy.COTHpath & "models\" & Me.m_flashModel, ThPropertyManagerLib.tagPhasePropEnum.xpVaporPhase)

        ' A fresh interaction-parameter manager is bound to the new property manager. It creates
        ' parameters from the databases folder and then loads them onto the compound collection,
        ' in that order.
        m_COTHIPM = New COTHIPManager

        m_COTHIPM.SetPropertyManager(m_COTHpropMan)

        m_COTHIPM.CreateIPs(m_COTHcompCol, COMTh2Hy.COTHpath & "databases\")
        m_COTHIPM.LoadIPObjects(m_COTHcompCol)

        ' Stored last, so Init_InteractionParameters can reach the compound collection only after
        ' a fully successful initialization.
        m_COTHCCS = m_COTHcompCol
        Exit Function
EH02:
        m_COTHpropMan = Nothing
        Initialize = "To get the activities properties, you need a COMThermo standalone license. "
        Exit Function
EH04:
        m_COTHpropMan = Nothing
        Initialize = "error initiliazing access to COMThermo properties"
    End Function
    ''' <summary>
    ''' Indices are gathered first and removed from highest to lowest, so earlier removals do not
    ''' shift entries still to be removed.
    ''' </summary>
    Private Sub purgeNotImplementsProps()
        Dim v As Object
        Dim vm As COThClient.COCOTHmapping
        Dim i As Integer

        Dim vtoBeRemoved As Object

        For Each v In m_COCOTHmappings
            v = vm
            If Not m_COTHenuReg.GetPropertyIDByName(v.cothpropname) Then
                addToVariant(vtoBeRemoved, i)
            End If
            i = i + 1
        Next

        For i = safeUBound(vtoBeRemoved, Nothing) To 0 Step -1
            Call m_COCOTHmappings.Remove(vtoBeRemoved(i))
        Next i
    End Sub
    ''' <summary>
    ''' Any error, such as a missing registry, jumps to EH00 and leaves the default result False.
    ''' </summary>
    Public Function COTHpropertyExists(ByRef cothpropname As String) As Boolean
        On Error GoTo EH00
        COTHpropertyExists = m_COTHenuReg.GetPropertyIDByName(cothpropname) > -1

        Exit Function
EH00:
    End Function
    Private Function getPhaseFromCO(ByRef COphaseName As String) As ThContainersLib.COTHPhase
        Dim l_phase As PhaseType_enum

        ' Only the exact name "Vapor" selects the vapour phase; any other name gives the liquid
        ' phase.
        l_phase = IIf(COphaseName = "Vapor", ThPropertyManagerLib.tagPhaseTypeEnum.xptVapour, ThPropertyManagerLib.tagPhaseTypeEnum.xptLiquid)
        getPhaseFromCO = getPhase(l_phase)

    End Function


    ''' <summary>
    ''' Uses this client's own phase collection when none is supplied.
    ''' </summary>
    Private Function getPhase(ByRef phaseTag As ThPropertyManagerLib.tagPhaseTypeEnum, Optional ByRef phaseC As ThContainersLib.COTHPhaseCollection = Nothing) As ThContainersLib.COTHPhase
        If phaseC Is Nothing Then phaseC = Me.m_COTHphaseCol
        getPhase = phaseC.LocatePhase(phaseTag, 0)
    End Function

    ''' <summary>
    ''' Prepares a phase for evaluation by clearing its cached properties and then setting type,
    ''' temperature, pressure and mole composition. On error it reports through the material and
    ''' returns Nothing.
    ''' </summary>
    Private Function transferTPfraction(ByRef pq As PropQualif, ByRef TdegK As Double, ByRef PkPa As Double, ByRef comp As Object) As ThContainersLib.COTHPhase
        Dim pq1 As PropQualif
        Dim phaseType As ThPropertyManagerLib.tagPhaseTypeEnum
        Dim p1 As ThContainersLib.COTHPhase
        Dim parg(2) As String
        Dim compArray As ThPropertyManagerLib.IRealArrayDisp
        Dim compCOTHArr As ThUtilityLib.COTHRealArray

        pq1 = New PropQualif
        On Error GoTo EH01
        phaseType = COMTh2Hy.CO2COTHphase(pq.phases)
        p1 = Me.getPhase(phaseType)
        CType(p1, ThContainersLib.IRegisterableObject).RegisterProperties(Me.m_COTHenuReg)
        p1.ResetProperties(ResetPropertiesSettings.eKeepNothing)
        p1.PhaseType = phaseType
        p1.Temperature = TdegK
        p1.Pressure = PkPa
        compCOTHArr = New ThUtilityLib.COTHRealArray
        compArray = compCOTHArr
        Call variantToCOTHArray(compArray, comp)
        compCOTHArr = compArray
        p1.MolarComposition = compCOTHArr
        transferTPfraction = p1

        Exit Function
EH01:
        Call Me.m_matclass.setCOError("GetPROp", "Unexpected error")
        Exit Function
    End Function


    ''' <summary>
    ''' Returns vbNullString when this is not HYSYS 3.1, when no fugacity-type property is
    ''' requested, or when the fluid package already uses COMThermo. The caller then falls back to
    ''' COMThermo.
    ''' </summary>
    Friend Function getFugFromHY31(ByRef pq As PropQualif, ByRef TdegK As Double, ByRef PkPa As Double, ByRef moleFraction As Object, ByRef hyphase As HYcallbacks) As Object
        Dim l_prop As COProperty
        Dim vfug As Object
        Dim isLog As Boolean
        Dim flagfug As Boolean
        Dim vn As Integer

        '
        ' resolve the conditions which are not to be changed by default
        '
        ' containsString matches fugacity, fugacityCoefficient and logFugacityCoefficient
        ' alike.
        If Not isHYSYS31 Or Not containsString(pq.PropNames, "fugacity") Or fluidPackUsesCOMThermo(hyphase.fluidPhase.FluidPackage) Then
            getFugFromHY31 = vbNullString
            Exit Function
        End If
        '
        '       need to adapt hysys fugacity if Fugacity coeff was asked.
        '
        ' flagfug will be set to the sets whether fug coeff is asked
        l_prop = pq.COproperty_Renamed
        ' HYSYS supplies fugacities only, so coefficients are derived from them below.
        vfug = CType(hyphase.fluidPhase, FluidPhase).FugacitiesValue
        If containsString(pq.PropNames, "fugacityCoefficient") Then
            flagfug = True
            ' The fugacity conversion is used here because the HYSYS values are fugacities even
            ' when a coefficient was requested.
            l_prop = FindCOProperty("fugacity")
        End If
        Call l_prop.HY2COarray(vfug, pq, hyphase)
        If flagfug Then
            isLog = sameId(pq.PropNames, "logFugacityCoefficient")
            For vn = LBound(vfug) To UBound(vfug)
                ' Near-zero mole fractions would divide by almost zero, so they get exp(MIN_FUG)
                ' instead.
                If moleFraction(vn) < 1.0E-30 Then
                    vfug(vn) = Math.Exp(COMTh2Hy.MIN_FUG)
                Else
                    ' Coefficient = fugacity / (P × 1000 × x), which turns kPa into Pa. For
                    ' example, 50000 Pa at 100 kPa and x = 0.5 gives 50000 / (100000 × 0.5) = 1.
                    vfug(vn) = vfug(vn) / (PkPa * 1000! * moleFraction(vn))
                End If
                If isLog Then
                    vfug(vn) = Math.Log(vfug(vn))
                End If
            Next
        End If
        getFugFromHY31 = vfug
    End Function

    ''' <summary>
    ''' Uses the HYSYS fugacity route if it applies; otherwise it initializes COMThermo lazily and
    ''' evaluates the mapped property on a prepared phase.
    ''' </summary>
    Friend Function getCOMThermoProp(ByRef pq As PropQualif, ByRef TdegK As Double, ByRef PkPa As Double, ByRef moleFraction As Object, ByRef hyphase As HYcallbacks) As Object
        Dim LC_Prop As COProperty
        Dim zret As Object
        Dim LC_phase As ThContainersLib.COTHPhase
        Dim str As String
        Dim LC_Err As CAPEOPEN.eCapeErrorInterfaceHR_tag
        Dim COTHpropName As String
        Dim COTHpropid As Integer
        Dim PkProp As ThPropertyManagerLib.IThermoProperty
        Dim COTHpropArray As ThPropertyManagerLib.IRealArrayDisp
        Dim j As Integer
        Dim isActivity As Boolean
        LC_Prop = pq.COproperty_Renamed

        getCOMThermoProp = Me.getFugFromHY31(pq, TdegK, PkPa, moleFraction, hyphase)
        If IsNothing(getCOMThermoProp) Then
            ' initialize COMThermo
            str = Me.Initialize

            ' An empty message means Initialize succeeded or had nothing to build. A failure
            ' message falls through to EH01, where a message containing "license" sets the licence
            ' error code.
            If Len(str) <= 0 Then

                LC_phase = Me.transferTPfraction(pq, TdegK, PkPa, moleFraction)

                On Error GoTo EH01
                PkProp = Me.m_COTHpropMan
                COTHpropName = CO2COTHpropName(pq.PropNames)
                ' An unmapped property name skips evaluation and falls through to EH01, which
                ' reports an unexpected error.
                If Len(COTHpropName) Then
                    COTHpropid = Me.m_COTHenuReg.GetPropertyIDByName(COTHpropName)
                    ' A registry ID of 0 is treated as a property the selected model does not
                    ' support.
                    If COTHpropid = 0 Then GoTo EH02
                    PkProp.EvaluatePhaseProperty(COTHpropid, LC_phase)
                    COTHpropArray = CType(LC_phase, ThContainersLib.IEnumeratedPropertyContainer).GetPropertyValue(COTHpropid)
                    COTHArrayToVariant(zret, COTHpropArray)
                    isActivity = sameId(pq.PropNames, "activity")
                    Call LC_Prop.HY2COarray(zret, pq, hyphase)
                    ' sameId matches only "activity", not "activityCoefficient". Activity is the
                    ' coefficient times the mole fraction, so 1.2 with x = 0.5 gives 0.6.
                    If isActivity Then
                        For j = LBound(zret) To UBound(zret)
                            zret(j) = zret(j) * moleFraction(j)
                        Next j
                    End If
                    getCOMThermoProp = zret
                    Exit Function
                End If
            End If
EH01:
            If containsString(str, "license") Then LC_Err = CAPEOPEN.eCapeErrorInterfaceHR_tag.ECapeLicenceErrorHR
            Me.m_matclass.setCOError("GetProp", str & "Unexpected error calculating " & propQualifToStrAlways(pq) & Me.activityErrorMsg(pq, False), LC_Err)
            Exit Function
EH02:
            On Error GoTo 0
            str = "The COMThermo model selected for phase '" & pq.phases & "' does not support the property " & pq.PropNames
            str = str & Me.activityErrorMsg(pq, True)
            m_matclass.setCOError("GetProp", str)
        End If

    End Function

    ''' <summary>
    ''' Searches for "activity" ignoring case. When registering, it blames a model that is not
    ''' activity based. Otherwise it blames a non-Liquid phase, and it returns an empty string if
    ''' the phase is Liquid.
    ''' </summary>
    Private Function activityErrorMsg(ByRef pq As PropQualif, ByRef whenRegistering As Boolean) As String
        activityErrorMsg = String.Empty
        If InStr(1, pq.PropNames, "activitY", CompareMethod.Text) > 0 Then
            If whenRegistering Then
                activityErrorMsg = " because the thermo model is not activity based."
            ElseIf Not sameId(pq.phases, "Liquid") Then
                activityErrorMsg = " because the property is only defined for Liquid phase."
            End If
        End If
    End Function
    ''' <summary>
    ''' Builds a zero-based Object array of arr.Size elements; a size of 0 gives an empty array.
    ''' </summary>
    Friend Sub COTHArrayToVariant(ByRef targetVar As Object, ByRef arr As ThPropertyManagerLib.IRealArrayDisp)
        Dim i As Integer

        targetVar = New Object(arr.Size - 1) {}
        For i = 0 To arr.Size - 1
            targetVar(i) = arr(i)
        Next i
    End Sub

    ''' <summary>
    ''' Reads overall temperature and pressure and the vapour mole fractions from the material. It
    ''' then requests the vapour fugacity coefficient through getCOMThermoProp, without storing the
    ''' result.
    ''' </summary>
    Public Sub testCOTHbridge()
        Dim pq As PropQualif
        Dim temp As Double
        Dim press As Double
        Dim moleFrac As Object
        pq = New PropQualif
        pq = COProperties.loadPropQualifCO("temperature", "Overall", Nothing, Nothing, Nothing, False)
        temp = SAGetProp(Me.m_matclass.GetPropCore(pq))
        pq = COProperties.loadPropQualifCO("pressure", "Overall", Nothing, Nothing, Nothing, False)
        press = SAGetProp(Me.m_matclass.GetPropCore(pq))
        pq = COProperties.loadPropQualifCO("fraction", "Vapor", Nothing, "mole", Nothing, False)
        moleFrac = Me.m_matclass.GetPropCore(pq)
        pq.phases = "vapor"
        pq.PropNames = "fugacitycoefficient"
        Call Me.getCOMThermoProp(pq, temp, press, moleFrac, m_matclass.setHYcallbacks(pq.phases))
    End Sub

    ''' <summary>
    ''' The structure is added to the Collection by value, so later changes to v1 do not affect the
    ''' stored entry.
    ''' </summary>
    Private Sub addCOTHmapping(ByRef COpropName As String, ByRef cothpropname As String)
        Dim v1 As COThClient.COCOTHmapping
        v1.COpropName = COpropName
        v1.cothpropname = cothpropname
        m_COCOTHmappings.Add(v1)
    End Sub

    ''' <summary>
    ''' Returns the first matching entry, or an empty string, which getCOMThermoProp treats as
    ''' unsupported.
    ''' </summary>
    Friend Function CO2COTHpropName(ByRef COpropName As String) As String
        Dim pm As COCOTHmapping
        CO2COTHpropName = String.Empty
        For Each pm In m_COCOTHmappings
            If sameId(pm.COpropName, COpropName) Then
                CO2COTHpropName = pm.cothpropname
                Exit For
            End If
        Next
    End Function
    ''' <summary>
    ''' Several caller names share one COMThermo name, so the earliest entry wins. For example,
    ''' LnFugacityCoeff gives fugacityCoefficient and LnActivityCoeff gives activity.
    ''' </summary>
    Friend Function COTH2COpropName(ByRef cothpropname As String) As String
        Dim pm As COCOTHmapping
        COTH2COpropName = String.Empty
        For Each pm In m_COCOTHmappings
            If sameId(pm.cothpropname, cothpropname) Then
                COTH2COpropName = pm.COpropName
                Exit For
            End If
        Next
    End Function

End Class

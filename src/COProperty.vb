' Describes one property that the CO side can ask for, maps it onto a variable of the HY
' simulation, and converts values in both directions. Setup happens in steps. init sets the name,
' group flags and units, and resets the factors to identity; initHYCO, initHYCOPow, initHYCOexp,
' initPermissions and SetPetroProp then optionally override units, factors and flags, so init must
' run first or it would overwrite them. Reads go getValue, then getHyVariable (or
' getValueSpecialProps for derived energies), then HY2CO; HY2CO applies the exponential and power
' steps, setMultAdd's linear factors and postHY2CO's phase factor. Writes go setValue,
' getHyVariable, then CO2HY, which undoes that chain, and finally SetValue or SetValues.
Option Strict Off
Option Explicit On


Friend Class COProperty
    ''' <summary>
    ''' Bit flags that can be combined with Or in m_argGroup and tested by belongsTo; there is no
    ''' flag with value 8.
    ''' </summary>
    Enum COargGroup
        coag_none = 0
        coag_scalarvector = 1
        coag_Vector = 2
        coag_scalar = 4
        coag_noCalcTypeVector = 16
        coag_petroProp = 32
        coag_constProp = 64
        coag_COMThermo = 128
    End Enum

    Private m_name As String
    ''' <summary>
    ''' Holds an Or of COargGroup flags, for example 6 for Vector plus scalar.
    ''' </summary>
    Private m_argGroup As Short
    Private m_COMoleUnit As String
    Private m_COMassUnit As String
    Private m_HYMoleUnit As String
    Private m_HYMassUnit As String
    ''' <summary>
    ''' The HY2CO factors for each basis give CO = (HY ^ pow) * mult + add; init sets mult and pow
    ''' to 1, and the add terms keep their default of 0 unless initHYCO sets them.
    ''' </summary>
    Private m_HY2COMoleMult As Double
    Private m_HY2COMassMult As Double
    Private m_HY2COMolePow As Double
    Private m_HY2COMassPow As Double
    ''' <summary>
    ''' 1 means take exp of the HY value first and -1 means take its log; any other value, including
    ''' the default 0, skips that step.
    ''' </summary>
    Private m_HY2COexp As Double
    Private m_HY2COMoleAdd As Double
    Private m_HY2COMassAdd As Double
    Private m_canBeSet As Boolean
    Private m_PhaseCanBeSet As Boolean
    ''' <summary>
    ''' Name passed to UtilsHy3 for vector petroleum properties and compared with HyTPButil to
    ''' decide whether a boiling-point utility is configured.
    ''' </summary>
    Private m_HYPetroPropName As String
    Private m_isPetroProp As Boolean
    Private m_utHy3 As UtilsHy3

    Public ReadOnly Property name As String
        Get
            name = m_name
        End Get
    End Property
    Public ReadOnly Property argGroup As String
        Get
            argGroup = m_argGroup
        End Get
    End Property
    Public ReadOnly Property canBeSet As Boolean
        Get
            canBeSet = m_canBeSet
        End Get
    End Property
    Public ReadOnly Property phaseCanBeSet As Boolean
        Get
            phaseCanBeSet = m_PhaseCanBeSet
        End Get
    End Property

    Public Sub New()
        m_utHy3 = New UtilsHy3
    End Sub

    ''' <summary>
    ''' Without units, both the CO and HY units become vbNullString; the HY units start equal to the
    ''' CO units and only initHYCO can change them.
    ''' </summary>
    Public Sub init(ByRef aname As String, ByRef aargGroup As Short, Optional ByRef aCOMoleUnit As Object = Nothing, Optional ByRef aCOMassUnit As Object = Nothing)

        m_name = aname
        m_argGroup = aargGroup
        If (IsNothing(aCOMoleUnit)) Then
            m_COMoleUnit = vbNullString
        Else
            m_COMoleUnit = aCOMoleUnit
        End If
        m_HYMoleUnit = m_COMoleUnit

        If (IsNothing(aCOMassUnit)) Then
            m_COMassUnit = vbNullString
        Else
            m_COMassUnit = aCOMassUnit
        End If

        m_HYMassUnit = m_COMassUnit
        m_HY2COMoleMult = 1
        m_HY2COMassMult = 1
        m_HY2COMolePow = 1
        m_HY2COMassPow = 1
        m_canBeSet = False
        m_PhaseCanBeSet = False
    End Sub

    ''' <summary>
    ''' Each optional argument left as Nothing keeps the value init gave it, so a caller can
    ''' override the mole factors alone.
    ''' </summary>
    Public Sub initHYCO(ByRef aHYMoleUnit As String, ByRef aHY2COMoleMult As Object, _
                               Optional ByRef aHY2COMoleAdd As Object = Nothing, _
                               Optional ByRef aHYMassUnit As Object = Nothing, _
                               Optional ByRef aHY2COMassMult As Object = Nothing, _
                               Optional ByRef aHY2COMassAdd As Object = Nothing)

        m_HYMoleUnit = aHYMoleUnit
        If (Not IsNothing(aHY2COMoleMult)) Then m_HY2COMoleMult = aHY2COMoleMult
        If (Not IsNothing(aHY2COMoleAdd)) Then m_HY2COMoleAdd = aHY2COMoleAdd
        If (Not IsNothing(aHYMassUnit)) Then m_HYMassUnit = aHYMassUnit
        If (Not IsNothing(aHY2COMassMult)) Then m_HY2COMassMult = aHY2COMassMult
        If (Not IsNothing(aHY2COMassAdd)) Then m_HY2COMassAdd = aHY2COMassAdd
    End Sub

    Public Sub initHYCOPow(ByRef aHY2COMolePow As Object, ByRef aHY2COMassPow As Object)
        If (Not IsNothing(aHY2COMolePow)) Then m_HY2COMolePow = aHY2COMolePow
        If (Not IsNothing(aHY2COMassPow)) Then m_HY2COMassPow = aHY2COMassPow
    End Sub

    Public Sub initHYCOexp(ByRef aHY2COexp As Double)
        m_HY2COexp = aHY2COexp
    End Sub

    Public Sub initPermissions(ByRef acanBeSet As Boolean, ByRef aPhaseCanBeSet As Boolean)
        m_canBeSet = acanBeSet
        m_PhaseCanBeSet = aPhaseCanBeSet
    End Sub

    ''' <summary>
    ''' Marking a petroleum property also makes it settable, overriding any earlier initPermissions
    ''' call.
    ''' </summary>
    Public Sub SetPetroProp(ByRef PetroPropName As String)
        m_HYPetroPropName = PetroPropName
        m_isPetroProp = True
        m_canBeSet = True
    End Sub

    ''' <summary>
    ''' The HY shape starts from the CO shape but differs in two cases. A scalarvector property is
    ''' always a scalar in HY even when CO wants a per-compound array for the Pure calc type, and a
    ''' petroleum property is always an array in HY.
    ''' </summary>
    Public Function HYvalueIsArray(ByRef q As PropQualif) As Boolean
        HYvalueIsArray = Me.COvalueIsArray(q)
        If (Me.belongsTo(COargGroup.coag_scalarvector)) Then HYvalueIsArray = False
        If m_isPetroProp Then HYvalueIsArray = True
    End Function

    Public Function COvalueIsArray(ByRef q As PropQualif) As Boolean

        ' Arrays are used for Vector properties, and for scalarvector properties only when the
        ' calc type is Pure.
        COvalueIsArray = Me.belongsTo(COargGroup.coag_Vector) Or (Me.belongsTo(COargGroup.coag_scalarvector) And COIdentifiers.sameId(q.calcType, "Pure"))
    End Function

    ''' <summary>
    ''' Array properties need compIds to be a string array (8192 array flag plus 8) and values to be
    ''' a Double array (8192 plus 5) with the same lower and upper bounds as compIds. Scalar
    ''' properties need values to be a Double array checked against a size of 1.
    ''' </summary>
    Public Function checkValues(ByRef q As PropQualif, ByRef values As Object) As Boolean
        Dim i As Integer, i2 As Integer
        checkValues = True
        'check values 
        If Me.COvalueIsArray(q) Then
            If IsNothing(q.compIds) Then
                checkValues = False
            Else
                If (Not Utils.CheckSAFEARRAY(q.compIds, 8200, i, i2, Nothing)) Then
                    checkValues = False
                End If
                If (VarType(values) = 8197) Then
                    checkValues = checkValues And (LBound(values, 1) = i And UBound(values, 1) = i2)
                Else
                    checkValues = False
                End If
            End If
        Else
            If (Not Utils.CheckSAFEARRAY(values, 8197, i, i2, 1)) Then
                checkValues = False
            End If
        End If
    End Function

    ''' <summary>
    ''' Any basis other than mass gets the mole unit, including an unset basis.
    ''' </summary>
    Public Function getUnit(ByRef q As PropQualif) As String
        If COIdentifiers.sameId(q.basis, "mass") Then
            getUnit = m_HYMassUnit
        Else
            getUnit = m_HYMoleUnit
        End If
    End Function

    '================================================================================================================================
    '================================================================================================================================
    '   BLOCK of code getting an hy value and converting it to co values
    ' - HY2CO(value, q, hyUtils.HYcallbacks) converts an HY value to a CO value.
    ' - getValueSpecialProps(ByRef hyphase As hyUtils.HYcallbacks, ByRef q As PropQualif) as Double
    '   calculates stuff like Gibbs energy
    ' - getValue(ByRef hyphase As hyUtils.HYcallbacks, ByRef q As PropQualif) As Object

    '------------------------------------------------------------------------------------------------
    'utility function
    Friend Sub HY2COarray(ByRef hyValue As Object, ByRef q As PropQualif, ByRef hyphase As hyUtils.HYcallbacks)
        ' The basis and phase factors are computed once and then applied to each element in place,
        ' so hyValue leaves holding CO values.
        Dim Add As Double, mult As Double, pow As Double
        setMultAdd(mult, Add, pow, q, hyphase)
        Dim i As Integer
        For i = LBound(hyValue) To UBound(hyValue)
            hyValue(i) = HY2COcore(hyValue(i), mult, Add, pow, q, hyphase)
        Next
    End Sub


    '------------------------------------------------------------------------------------------------
    'utility function
    '    =======================================================================================================================
    'Begin block of code inside GetValue
    '=======================================================================================================================
    Friend Function HY2CO(ByVal hyValue As Double, ByRef q As PropQualif, ByRef hyphase As hyUtils.HYcallbacks) As Double
        ' Single-value form of HY2COarray: the factors are looked up on every call.
        Dim mult As Double, Add As Double, pow As Double
        setMultAdd(mult, Add, pow, q, hyphase)
        HY2CO = HY2COcore(hyValue, mult, Add, pow, q, hyphase)
    End Function
    Friend Function HY2COcore(ByVal hyValue As Double, ByRef mult As Double, ByRef Add As Double, ByRef pow As Double, ByRef q As PropQualif, ByRef hyphase As hyUtils.HYcallbacks) As Double

        '----------------------------------------------------------------------------------------
        'apply exponential
        Select Case m_HY2COexp
            Case 1
                hyValue = System.Math.Exp(hyValue)
            Case -1
                hyValue = System.Math.Log(hyValue)
        End Select
        '----------------------------------------------------------------------------------------
        'apply other transformations
        If (pow <> 1) Then hyValue = System.Math.Pow(hyValue, pow)

        HY2COcore = (hyValue * mult + Add)
        'special properties related to phase
        HY2COcore = HY2COcore * postHY2CO(hyphase, q)

    End Function
    '=======================================================================================================================
    'ends block of code inside GetValue
    '=======================================================================================================================



    '------------------------------------------------------------------------------------------------
    'utility function
    Friend Function CO2HY(ByVal coValue As Double, ByRef q As PropQualif, ByRef hyphase As hyUtils.HYcallbacks) As Double

        ' Undoes HY2COcore step by step in reverse order: subtract add, divide by mult, take the
        ' 1/pow root, undo the exponential, then divide by the phase factor. For example, 13 with
        ' mult 2 and add 3 returns 5.
        Dim Add As Double, mult As Double, pow As Double
        setMultAdd(mult, Add, pow, q, hyphase)
        CO2HY = coValue - Add
        ' A zero mult makes the linear step impossible to invert, so the HY value becomes 0;
        ' setMultAdd gives mult 0 when setting the Solid or Overall phase fraction.
        If (mult <> 0) Then
            CO2HY = CO2HY / mult
        Else
            'just a guess. level is at the bottom
            CO2HY = 0
        End If

        '----------------------------------------------------------------------------------------
        'apply other transformations
        If (pow <> 1) Then CO2HY = System.Math.Pow(CO2HY, 1 / pow)

        'apply exponential
        Select Case m_HY2COexp
            Case -1
                CO2HY = System.Math.Exp(CO2HY)
            Case 1
                CO2HY = System.Math.Log(CO2HY)
        End Select
        CO2HY = CO2HY / postHY2CO(hyphase, q)
    End Function

    ''' <summary>
    ''' Only a basis of mole picks the mole factors; any other basis, including mass or an empty
    ''' one, uses the mass factors. The phase-fraction rules that follow replace mult and add, but
    ''' they keep the basis pow.
    ''' </summary>
    Private Sub setMultAdd(ByRef mult As Double, ByRef Add As Double, ByRef pow As Double, ByRef q As PropQualif, ByRef hyphase As hyUtils.HYcallbacks)
        '----------------------------------------------------------------------------------------
        'apply unit transformations 
        If COIdentifiers.sameId(q.basis, "mole") Then
            mult = m_HY2COMoleMult
            Add = m_HY2COMoleAdd
            pow = m_HY2COMolePow
        Else
            mult = m_HY2COMassMult
            Add = m_HY2COMassAdd
            pow = m_HY2COMassPow
        End If

        'apply phase-specific multiplier
        If COIdentifiers.sameId(q.PropNames, "phaseFraction") Then
            If q.isSetting Then
                ' Liquid2 goes through the vapour fraction, so it is set as its complement. Liquid
                ' has its own liquid fraction.
                If COIdentifiers.sameId(q.phases, "Liquid2") Then
                    mult = -1
                    Add = 1
                    Exit Sub
                End If

                If COIdentifiers.sameId(q.phases, "Solid") Then
                    mult = 0
                    Add = 0
                    Exit Sub
                End If

                If COIdentifiers.sameId(q.phases, "Overall") Then
                    mult = 0
                    Add = 1
                    Exit Sub
                End If
            Else
                ' When reading and the flash status is 0, the identity factors are used and
                ' postHY2CO does the scaling. Otherwise Liquid2, read from the vapour fraction,
                ' reads as 1 - HY value, so 0.25 becomes 0.75.
                If hyphase.fluid.FlashStatus() = 0 Then
                    mult = 1
                    Add = 0
                    Exit Sub
                End If
                If COIdentifiers.sameId(q.phases, "Liquid2") Then
                    mult = -1
                    Add = 1
                End If
            End If

        End If
    End Sub

    ''' <summary>
    ''' isKnown may be a single Boolean or an array with one flag per element; every flag must be
    ''' true. An empty array counts as known.
    ''' </summary>
    Private Function hyVarIsKnown(ByRef hyvariable As Object) As Boolean
        Dim listaBool As Object
        listaBool = hyvariable.isKnown
        hyVarIsKnown = True
        If (VarType(listaBool) = VariantType.Boolean) Then
            hyVarIsKnown = listaBool
        Else
            Dim i As Integer
            For i = LBound(listaBool) To UBound(listaBool)
                If Not listaBool(i) Then
                    hyVarIsKnown = False
                    Exit Function
                End If
            Next
        End If

    End Function

    ''' <summary>
    ''' True only when a fluid phase is present and is a phase object, not a whole fluid.
    ''' </summary>
    Friend Function propIsOnPhase(ByRef hyphase As hyUtils.HYcallbacks) As Boolean
        If Not hyphase.fluidPhase Is Nothing Then
            If (TypeOf hyphase.fluidPhase Is HYSYS.FluidPhase) Then
                propIsOnPhase = True
            End If
        End If
    End Function
    ''' <summary>
    ''' Returns the extra factor that HY2COcore multiplies by and CO2HY divides by; it is 1 unless
    ''' one of the two cases below applies.
    ''' </summary>
    Friend Function postHY2CO(ByRef hyphase As hyUtils.HYcallbacks, ByRef q As PropQualif) As Double
        postHY2CO = 1
        If COIdentifiers.sameId(q.PropNames, "compressibility") Then
            'kPa to bar
            postHY2CO = 0.001 / hyphase.fluidPhase.Pressure.getValue("kPa")
        ElseIf COIdentifiers.sameId(q.PropNames, "phaseFraction") Then
            ' Only while reading a phase fraction from a flashed phase with a known, non-zero
            ' fluid molar flow: the value is divided by that total flow. For example, 30 read
            ' against a fluid flow of 120 gives 0.25. A flow below 1e-30 in magnitude leaves the
            ' factor at 1, which avoids dividing by zero.
            If propIsOnPhase(hyphase) Then
                If (Not q.isSetting) Then
                    If (hyphase.fluid.FlashStatus() = 0) AndAlso _
                        (hyphase.fluid.MolarFlow.IsKnown) Then
                        If Math.Abs(hyphase.fluid.MolarFlow.Value) > 0.000000000000000000000000000001 Then
                            postHY2CO = 1 / (hyphase.fluid.MolarFlow.Value)
                        End If
                    End If
                End If
            End If
        End If
    End Function

    ''' <summary>
    ''' Names are compared case-insensitively; these three are computed from enthalpy, entropy and
    ''' compressibility rather than read from a single variable.
    ''' </summary>
    Public Function propIsSpecial(ByVal propName As String) As Boolean
        Select Case UCase(propName)
            Case UCase("GibbsFreeEnergy")
                propIsSpecial = True
            Case UCase("energy")
                propIsSpecial = True
            Case UCase("HelmholtzfreeEnergy")
                propIsSpecial = True
            Case Else
                propIsSpecial = False
        End Select
    End Function

    ''' <summary>
    ''' Returns Nothing when the HY variable is not known, a converted Double for scalars, or an
    ''' array converted element by element for array and petroleum properties.
    ''' </summary>
    Friend Function getValue(ByRef hyphase As hyUtils.HYcallbacks, ByRef q As PropQualif) As Object

        'temporary patch to avoid instability
        If hyphase.fluidPhase Is Nothing And COIdentifiers.sameId(name, "totalFlow") Then
            Return 0.0
        End If
        ' Special properties skip the unit and factor conversion and are returned as computed.
        If propIsSpecial(m_name) Then
            Return getValueSpecialProps(hyphase, q)
        End If

        Dim hyVariable As Object
        hyVariable = getHyVariable(hyphase, q)

        If Not hyVarIsKnown(hyVariable) Then
            Return Nothing
        End If

        Dim unit As String
        unit = getUnit(q)

        Dim values As Object
        If Me.HYvalueIsArray(q) Or m_isPetroProp Then
            values = CType(hyVariable, HYSYS.RealFlexVariable).GetValues(unit)
            Dim i As Integer
            For i = LBound(values) To UBound(values)
                values(i) = Me.HY2CO(values(i), q, hyphase)
            Next
        Else
            Dim variable As HYSYS.RealVariable
            variable = hyVariable
            ' Only the scalar GetValue call is trapped; an error in the array branch is not routed
            ' to crash.
            On Error GoTo crash
            values = variable.GetValue(unit)
            On Error GoTo 0
            values = Me.HY2CO(values, q, hyphase)
        End If
        Return values
' Properties that work without a phase read as 0 on error; all others forward the error.
crash:
        'errors are warnings to be forwarded only if it is not a simple setting problem
        If Me.worksWithoutPhase() Then Return 0
        Utils.forwardError("")

    End Function


    ''' <summary>
    ''' coag_none matches every property. Otherwise any shared bit is enough: with m_argGroup 6,
    ''' Vector (2) matches but scalarvector (1) does not.
    ''' </summary>
    Public Function belongsTo(ByRef propGroup As COargGroup) As Boolean
        belongsTo = (propGroup = COargGroup.coag_none) Or ((propGroup And m_argGroup) <> 0)
    End Function
    ''' <summary>
    ''' The elements of an array value are overwritten with the HY values before SetValues, using
    ''' the unit that getUnit picks for the same basis.
    ''' </summary>
    Friend Sub setValue(ByRef hyphase As hyUtils.HYcallbacks, ByRef q As PropQualif, ByVal value As Object)
        Dim hyVariable As Object
        hyVariable = Me.getHyVariable(hyphase, q)
        Dim unit As String
        unit = Me.getUnit(q)

        If Me.HYvalueIsArray(q) Or m_isPetroProp Then
            Dim i As Integer
            Dim variable As HYSYS.RealFlexVariable
            variable = hyVariable
            For i = LBound(value) To UBound(value)
                value(i) = CO2HY(value(i), q, hyphase)
            Next
            variable.SetValues(value, unit)
        Else
            Dim variable As HYSYS.RealVariable
            variable = hyVariable
            value = CO2HY(value, q, hyphase)
            variable.SetValue(value, unit)
        End If

    End Sub
    Friend Function checkPhase(ByRef qual As PropQualif, ByRef hyphase As hyUtils.HYcallbacks, ByRef fluid As Object) As Boolean
        checkPhase = True
        If COIdentifiers.sameId(Me.name, "phaseFraction") Then
        End If
        ' With no fluid phase, only the properties that worksWithoutPhase accepts pass.
        If hyphase.fluidPhase Is Nothing Then
            checkPhase = Me.worksWithoutPhase
        End If
    End Function


    '=====================================================================================
    '=====================================================================================
    'three functions in order to avoid multiple phases to crash. See UtilsHY3.getProp
    ' 1.worksWithoutPhase() returns true if the property does not require a phase (such as bulk propertis, stream related props)
    Public Function worksWithoutPhase() As Boolean
        ' Only totalFlow and phaseFraction are accepted, because both can be answered from the
        ' fluid instead of a phase.
        worksWithoutPhase = COIdentifiers.sameId(name, "totalFlow") Or COIdentifiers.sameId(name, "phaseFraction")

    End Function

    Friend Function getFluid(ByRef hyphase As hyUtils.HYcallbacks) As HYSYS.Fluid

        ' If fluidPhase cannot be assigned as a Fluid, the handler takes the Parent of it as a
        ' FluidPhase instead.
        On Error GoTo crash

        getFluid = hyphase.fluidPhase

        Exit Function
crash:
        getFluid = CType(hyphase.fluidPhase, HYSYS.FluidPhase).Parent
    End Function

    '-----------------------------------------------------------------------------------------------------------------------
    'newly introduced levels!
    Friend Function getSimulationCase(ByRef hyphase As hyUtils.HYcallbacks) As HYSYS.SimulationCase
        ' Walks from the fluid up to its application and takes the active document as the
        ' simulation case that owns the utility objects.
        Return CType(CType(Me.getFluid(hyphase).Application, HYSYS.Application).ActiveDocument, HYSYS.SimulationCase)
    End Function

    Public Function isTBPprop(ByRef COpropName As String) As Boolean
        isTBPprop = True
        Dim capeName As String
        ' Both sides pass through CapeId, so the match follows CapeId's normalisation rather than
        ' exact spelling; a name outside the six curves returns False.
        capeName = COIdentifiers.CapeId(COpropName)
        Select Case capeName
            Case COIdentifiers.CapeId("TBPCurve") : Return True
            Case COIdentifiers.CapeId("CutPointCurve") : Return True
            Case COIdentifiers.CapeId("D86CorrectedCurve") : Return True
            Case COIdentifiers.CapeId("D86Curve") : Return True
            Case COIdentifiers.CapeId("D1160AtmCurve") : Return True
            Case COIdentifiers.CapeId("D1160VacCurve") : Return True
        End Select
        isTBPprop = False
    End Function

    Friend Function getUtilityVariable(ByRef hyphase As hyUtils.HYcallbacks) As HYSYS.RealFlexVariable
        On Error GoTo unexpected
        Dim simCase As HYSYS.SimulationCase
        simCase = getSimulationCase(hyphase)

        Dim utilityName As String
        ' Each stream and petroleum property gets one utility, so later calls for the same pair
        ' find and reuse it.
        utilityName = "CO_" & hyphase.doNotUseStream.name & "_" & m_HYPetroPropName

        Dim util As Object
        Dim doRelease As Boolean
        doRelease = False
        If Utils.contains(simCase.UtilityObjects.Names, utilityName) Then
            util = simCase.UtilityObjects.Item(utilityName)
        Else
            util = simCase.UtilityObjects.Add(utilityName, COIdentifiers.HyTPButil)
            doRelease = True
        End If

        Dim bpUtil As HYSYS.BPTableUtility
        ' The utility is configured only when the petroleum property name equals HyTPButil;
        ' otherwise, or when the property name matches no curve, the function returns Nothing.
        If m_HYPetroPropName = COIdentifiers.HyTPButil Then
            bpUtil = CType(util, HYSYS.BPTableUtility)
            bpUtil.AttachedStream = hyphase.doNotUseStream
            ' The curve basis is forced to mass fraction on every call, so a change made elsewhere
            ' is undone here.
            If (bpUtil.BPCurveBasis <> HYSYS.BPCurveBasis_enum.bpcb_MassFraction) Then
                bpUtil.BPCurveBasis = HYSYS.BPCurveBasis_enum.bpcb_MassFraction
            End If


            Select Case COIdentifiers.CapeId(name)
                Case COIdentifiers.CapeId("TBPCurve") : getUtilityVariable = bpUtil.TBPCurve
                Case COIdentifiers.CapeId("CutPointCurve") : getUtilityVariable = bpUtil.CutPointCurve
                Case COIdentifiers.CapeId("D86CorrectedCurve") : getUtilityVariable = bpUtil.D86CorrectedCurve
                Case COIdentifiers.CapeId("D86Curve") : getUtilityVariable = bpUtil.D86Curve
                Case COIdentifiers.CapeId("D1160AtmCurve") : getUtilityVariable = bpUtil.D1160AtmCurve
                Case COIdentifiers.CapeId("D1160VacCurve") : getUtilityVariable = bpUtil.D1160VacCurve
            End Select
        End If

        'releasing turn should be done when checking if the quantity is not defined any more by user (i.e. the clean up)
        If Not doRelease Then Exit Function

        hyphase.container.WaitForTurn()

        Exit Function
' Any error shows a popup and is raised again to the caller.
unexpected:
        ' Err is read into locals first because the popup could reset it before Err.Raise runs.
        Dim number As Integer = Err.Number, description As String = Err.Description
        Utils.popUpError(0, "crash getUtilityVariable", Nothing)
        Err.Raise(number, "getUtilityVariable", description)
    End Function

    'begin-code to DEPRECATE
    Friend Function getHyVariable(ByRef hyphase As hyUtils.HYcallbacks, ByRef q As PropQualif)
        '2 inputs:the hyphase object and the contract object q (qualif for the contract). This function is called each time that intercepts
        '(asks for) a co-property. Two cases: 1) getValue 2) setValues. If it is a setValues, then 2 cases: the "fake set" that means that the
        'get-value value follows the set; or a "normal set-value". So there must be some A-contract to show the variable must be set on a stream.
        Dim fluidPhase As Object, isMole As Boolean
        ' Petroleum properties use the utility curve when CO expects an array, and otherwise a
        ' UtilsHy3 property vector for one compound position, or -1 when no compIds are given.
        getHyVariable = Nothing
        fluidPhase = hyphase.fluidPhase
        If (m_isPetroProp) Then
            If Me.COvalueIsArray(q) Then
                getHyVariable = getUtilityVariable(hyphase)
            Else
                Dim i As Short
                If IsNothing(q.compIds) Then
                    i = -1
                Else
                    i = q.getCompidPosition()
                End If
                getHyVariable = m_utHy3.getPropertyVector(getFluid(hyphase), m_HYPetroPropName, Me.COvalueIsArray(q), i)
            End If
        Else
            ' Any basis other than mole selects the mass variant of paired variables.
            isMole = COIdentifiers.sameId(q.basis, "mole")

            Select Case COIdentifiers.CapeId(m_name)
                Case COIdentifiers.CapeId("temperature") : getHyVariable = fluidPhase.Temperature
                Case COIdentifiers.CapeId("pressure") : getHyVariable = fluidPhase.Pressure
                Case COIdentifiers.CapeId("enthalpy") : If isMole Then : getHyVariable = fluidPhase.MolarEnthalpy
                    Else : getHyVariable = fluidPhase.MassEnthalpy
                    End If
                Case COIdentifiers.CapeId("entropy") : If isMole Then : getHyVariable = fluidPhase.MolarEntropy
                    Else : getHyVariable = fluidPhase.MassEntropy
                    End If
                Case COIdentifiers.CapeId("phaseFraction")

                    ' Setting the Solid fraction is rejected here with error 201.
                    If (q.isSetting And COIdentifiers.sameId(q.phases, "Solid")) Then
                        Err.Raise(201, , "Error, Solid Phase Fraction cannot be set.")
                    End If
                    getHyVariable = Nothing
                    ' When reading from a flashed phase with a known flow, the phase molar flow is
                    ' returned; postHY2CO then divides it by the fluid flow to give the fraction.
                    If propIsOnPhase(hyphase) Then
                        If (hyphase.fluid.FlashStatus() = HYSYS.FlashStatus_enum.fsFlashOK) And _
                            (fluidPhase.MolarFlow.isKnown) And (Not q.isSetting) Then
                            'was added at the end of 2012 to avoid error in case there is not a phase
                            getHyVariable = fluidPhase.MolarFlow
                        End If

                    End If
                    ' In every other case, Liquid reads or writes the liquid fraction, and every
                    ' other phase uses the vapour fraction; setMultAdd turns that into 1 - x for
                    ' Liquid2.
                    If getHyVariable Is Nothing Then
                        If (COIdentifiers.sameId(q.phases, "Liquid")) Then
                            getHyVariable = hyphase.fluid.LiquidFraction
                        Else
                            getHyVariable = hyphase.fluid.VapourFraction
                        End If
                    End If
                Case COIdentifiers.CapeId("totalFlow") : If isMole Then : getHyVariable = fluidPhase.MolarFlow
                    Else : getHyVariable = fluidPhase.massFlow
                    End If
                Case COIdentifiers.CapeId("vaporPressure")
                Case COIdentifiers.CapeId("surfaceTension") : getHyVariable = fluidPhase.SurfaceTension
                Case COIdentifiers.CapeId("compressibility") : getHyVariable = fluidPhase.Compressibility
                Case COIdentifiers.CapeId("compressibilityFactor") : getHyVariable = fluidPhase.Compressibility
                Case COIdentifiers.CapeId("heatCapacity") : If isMole Then : getHyVariable = fluidPhase.MolarHeatCapacity
                    Else : getHyVariable = fluidPhase.MassHeatCapacity
                    End If
                Case COIdentifiers.CapeId("viscosity") : getHyVariable = fluidPhase.Viscosity
                Case COIdentifiers.CapeId("thermalConductivity") : getHyVariable = fluidPhase.ThermalConductivity
                Case COIdentifiers.CapeId("volume") : If isMole Then : getHyVariable = fluidPhase.MolarVolume
                    Else : getHyVariable = fluidPhase.massDensity
                    End If
                Case COIdentifiers.CapeId("density") : If isMole Then : getHyVariable = fluidPhase.MolarDensity
                    Else : getHyVariable = fluidPhase.massDensity
                    End If
                Case COIdentifiers.CapeId("fraction") : If isMole Then
                        getHyVariable = fluidPhase.MolarFractions
                    Else : getHyVariable = fluidPhase.massFractions
                    End If
                Case COIdentifiers.CapeId("flow") : If isMole Then : getHyVariable = fluidPhase.MolarFlows
                    Else : getHyVariable = fluidPhase.MassFlows
                    End If
                Case Else
                    ' Unsupported names raise error 201, which getValue and setValue do not trap
                    ' in this lookup.
                    Err.Raise(201, , "ERROR_PROPERTYNOTSUPPORTEDPlease contact support@vendor.example. ")
            End Select
        End If
    End Function
    'end-code to DEPRECATE

    Friend Function getValueSpecialProps(ByRef hyphase As hyUtils.HYcallbacks, ByRef q As PropQualif) As Double
        Dim fluidPhase As Object, isMole As Boolean
        Dim temp As Double
        Dim result As Double

        fluidPhase = hyphase.fluidPhase
        isMole = COIdentifiers.sameId(q.basis, "mole")

        ' A name that matches none of the three cases returns 0.
        Select Case COIdentifiers.CapeId(Me.m_name)
            ' Gibbs energy is H - T S. Example on mole basis: H 1000 J/gmole, T 300 K, S 2
            ' J/gmole-K gives 1000 - 600 = 400.
            Case COIdentifiers.CapeId("GibbsFreeEnergy")
                temp = fluidPhase.Temperature.getValue("K")
                If isMole Then
                    result = fluidPhase.MolarEnthalpy.getValue("J/gmole") - temp * fluidPhase.MolarEntropy.getValue("J/gmole-K")
                Else
                    'HYSYS molar variables are expressed in kgmole; the mass variables give J/kg.
                    result = fluidPhase.MassEnthalpy.getValue("J/kg") - temp * fluidPhase.MassEntropy.getValue("J/kg-K")
                End If
            Case COIdentifiers.CapeId("energy")
                ' Internal energy is taken as H - P V = H - Z R T. For mass basis, J/gmole divided
                ' by molecular weight and times 1000 gives J/kg: 1000 J/gmole at MW 18 gives
                ' about 55556.
                result = fluidPhase.MolarEnthalpy.getValue("J/gmole") - COIdentifiers.UcMOLARGASCONSTANT * fluidPhase.Temperature.getValue("K") * fluidPhase.Compressibility
                If (Not isMole) Then result = (result / fluidPhase.MolecularWeightValue) * 1000
            Case COIdentifiers.CapeId("HelmholtzfreeEnergy")
                ' Helmholtz energy is taken as U - T S = H - T (S + R Z), with the same mass
                ' conversion as internal energy.
                result = fluidPhase.MolarEnthalpy.getValue("J/gmole") - fluidPhase.Temperature.getValue("K") * (fluidPhase.MolarEntropy.getValue("J/gmole-K") + _
                                         COIdentifiers.UcMOLARGASCONSTANT * fluidPhase.Compressibility)
                If (Not isMole) Then result = (result / fluidPhase.MolecularWeightValue) * 1000
        End Select
        getValueSpecialProps = result
    End Function

    '------------------------------------------------------------------------------------------------
    'utility function
    Friend Function HY2COfull(ByRef qual As PropQualif, ByRef values As Object, ByRef moleFraction As Object, ByRef hyphase As hyUtils.HYcallbacks) As Object
        ' Converts each element in place and returns the same array; moleFraction must be
        ' indexable over the same bounds as values.
        Dim i As Short
        Dim isActivity As Boolean
        isActivity = COIdentifiers.sameId(qual.PropNames, "activity")
        For i = LBound(values) To UBound(values)
            values(i) = HY2CO(values(i), qual, hyphase)
            ' Activity values are multiplied by the mole fraction at the same index after
            ' conversion; for example, 2 with a fraction of 0.5 gives 1.
            If (isActivity) Then values(i) = values(i) * moleFraction(i)
        Next i
        HY2COfull = values
    End Function
End Class

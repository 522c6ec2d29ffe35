Friend Module COProperties
    Private isModuleInitialized As Boolean 'initialized = False by default

    Private m_propertiesList As Collection 'of COProperty objects

    ''' <summary>
    ''' Every public entry calls this, so the list is built once, on first use.
    ''' </summary>
    Private Sub Module_Initialize()

        If isModuleInitialized Then Exit Sub

        Call CreatePropertiesList()
        isModuleInitialized = True

    End Sub
    ''' <summary>
    ''' Creation order is the order returned by ImplementedCOProperties.
    ''' </summary>
    Private Sub CreatePropertiesList()
        Dim prop As COProperty

        m_propertiesList = New Collection

        'COThermo          name, COgroup,  COmoleunit,   CoMassUnit, HyCOfactor, hyCOoffset
        prop = CreateCOProperty("enthalpy", COProperty.COargGroup.coag_scalarvector, "J/gmole", "J/kg")
        prop.initPermissions(True, False)

        prop = CreateCOProperty("entropy", COProperty.COargGroup.coag_scalarvector, "J/gmole-K", "J/kg-K")
        prop.initPermissions(True, False)

        prop = CreateCOProperty("fraction", COProperty.COargGroup.coag_Vector)
        prop.initPermissions(True, False)
        prop = CreateCOProperty("flow", COProperty.COargGroup.coag_Vector, "gmole/s", "kg/s")
        If GetHyVersion() >= 3870 Then '3.8 has permissions
            prop.initPermissions(True, False) 'set permissions
        Else
            prop.initPermissions(False, False)
        End If

        'define hysys related matters
        prop.initHYCO("kgmole/s", 1000.0#, 0) 'flow

        'phase wise properties (sometimes mixture properties)

        prop = CreateCOProperty("phaseFraction", COProperty.COargGroup.coag_scalar)
        prop.initPermissions(True, True)

        'once the phase fraction known, one can ask for the package to compute the total mixture flow (now permissible)
        prop = CreateCOProperty("totalFlow", COProperty.COargGroup.coag_scalar, "gmole/s", "kg/s")
        prop.initPermissions(True, False) 'set permissions
        prop.initHYCO("kgmole/s", 1000.0#, 0) 'total flow

        prop = CreateCOProperty("temperature", COProperty.COargGroup.coag_scalar, "K")
        prop.initPermissions(True, False)
        prop = CreateCOProperty("pressure", COProperty.COargGroup.coag_scalar, "Pa") 'CAPE-OPEN is always in Pascals
        prop.initPermissions(True, False)
        ' 101.325 kPa is 101325 Pa.
        prop.initHYCO("kPa", 1000.0#)
        prop = CreateCOProperty("surfaceTension", COProperty.COargGroup.coag_scalar, "N/m")
        ' One dyne/cm is 0.001 N/m, so 72 dyne/cm is 0.072 N/m.
        prop.initHYCO("dyne/cm", 0.001)

        'Note: compressibilityFactor is no longer an allowed property
        prop = CreateCOProperty("compressibility", COProperty.COargGroup.coag_scalar)
        prop = CreateCOProperty("compressibilityFactor", COProperty.COargGroup.coag_scalar)
        'Note: viscosity and thermal conductivity "Molar" basis is not allowed
        '                "             " and the fluid phase is not a mixture
        prop = CreateCOProperty("heatCapacity", COProperty.COargGroup.coag_scalarvector, "J/gmole-K", "J/kg-K")
        prop = CreateCOProperty("viscosity", COProperty.COargGroup.coag_scalarvector, "Pa-s")
        prop = CreateCOProperty("thermalConductivity", COProperty.COargGroup.coag_scalarvector, "W/m-K")
        prop = CreateCOProperty("volume", COProperty.COargGroup.coag_scalarvector, "m3/gmole", "kg/m3")
        prop.initHYCOPow(1.0#, -1.0#)
        prop = CreateCOProperty("density", COProperty.COargGroup.coag_scalarvector, "gmole/m3", "kg/m3")
        prop.initHYCO("kgmole/m3", 1000.0#)

        'stability test properties
        Dim groupIndex As Short
        groupIndex = 68 'phasestability

        'properties used in phase portraits
        'first the completely generic, unrestricted properties
        'dewPointPressure is not demanded any more by ECapeXy
        prop = CreateCOProperty("dewPointTemperature", groupIndex, "K")
        prop = CreateCOProperty("dewPointPressure", groupIndex, "Pa")


        'The petro-generic critical properties
        groupIndex = 100
        prop = CreateCOProperty("CriticalTemperature", groupIndex, "K")
        prop.SetPetroProp("Critical Temperature")
        prop = CreateCOProperty("CriticalPressure", groupIndex, "Pa")
        prop.SetPetroProp("Critical Pressure")
        prop.initHYCO("kPa", 1000.0#)
        prop = CreateCOProperty("CriticalVolume", groupIndex, "m3/gmole")
        prop.SetPetroProp("Critical Volume")
        ' One m3/kgmole is 0.001 m3/gmole.
        prop.initHYCO("m3/kgmole", 0.001)
        prop = CreateCOProperty("Acentricity", groupIndex)
        prop.SetPetroProp("Acentricity")
        prop = CreateCOProperty("MolecularWeight", COProperty.COargGroup.coag_scalarvector) 'was 4 can't see why
        prop.SetPetroProp("Molecular Weight")
        prop = CreateCOProperty("LiquidDensity", groupIndex, "gmole/m3", "kg/m3")
        prop.SetPetroProp("Standard Liquid Density")
        prop.initHYCO("kgmole/m3", 1000.0#)
        prop = CreateCOProperty("NormalBoilingPoint", groupIndex, "K")
        prop.SetPetroProp("Boiling Temperature")
        prop = CreateCOProperty("SPGR", groupIndex, "gmole/m3", "kg/m3")
        prop.SetPetroProp("SPGR")
        prop.initHYCO("kgmole/m3", 1000.0#)

        'Curves
        'Actually NBP curves may belong to very different groups
        'We will invent one just for SimDistilation curves that would meet everyone requirements
        'both temperatures and fractions
        groupIndex = 98
        prop = CreateCOProperty("CutPointCurve", groupIndex)
        prop.SetPetroProp(HyTPButil)
        prop = CreateCOProperty("D86Curve", groupIndex, "K")
        prop.SetPetroProp(HyTPButil)
        prop = CreateCOProperty("D86CorrectedCurve", groupIndex, "K")
        prop.SetPetroProp(HyTPButil)
        prop = CreateCOProperty("TBPCurve", groupIndex, "K")
        prop.SetPetroProp(HyTPButil)
        prop = CreateCOProperty("D1160VacCurve", groupIndex, "K")
        prop.SetPetroProp(HyTPButil)
        prop = CreateCOProperty("D1160AtmCurve", groupIndex, "K")
        prop.SetPetroProp(HyTPButil)

        'HY 3.0 (MAY 2002)'Will be CO12 in comthermo names (intensive)
        If isHYSYS3() Then
            prop = CreateCOProperty("fugacityCoefficient", 130)
            prop.initHYCOexp(1)
            prop = CreateCOProperty("LogFugacity", 130, "Pa")
            ' The offset is ln(1000), about 6.908, because ln(P in Pa) equals ln(P in kPa) plus
            ' ln(1000).
            prop.initHYCO("", 1, Math.Log(1000))
            prop = CreateCOProperty("fugacity", 130, "Pa")
            prop.initHYCOexp(1)
            prop.initHYCO("", 1000)
            'don't see any point in developing fugacityCoefficient!!
            prop = CreateCOProperty("logFugacityCoefficient", 130)
            'activityCoefficient is not allowed to be computed by a property package (activity along with it)
            prop = CreateCOProperty("activityCoefficient", 130)
            prop.initHYCOexp(1)
            prop = CreateCOProperty("activity", 130)
            prop.initHYCOexp(1)
            prop = CreateCOProperty("kvalues", 130)
            prop.initHYCOexp(1)
            prop = CreateCOProperty("logKvalues", 130)
        End If
    End Sub

    ''' <summary>
    ''' COproperty_Renamed is left as Nothing when the property name is not registered.
    ''' </summary>
    Public Function loadPropQualifCO(property_Renamed As Object, phase As Object, CalcType As Object, basis As Object, Optional compIds As Object = Nothing, Optional ByRef isSetting As Boolean = False) As PropQualif

        Module_Initialize()

        'Already coded for Aspen
        Dim th As PropQualif
        loadPropQualif(th, property_Renamed, phase, CalcType, basis, compIds, isSetting)
        th.COproperty_Renamed = FindCOProperty(CStr(property_Renamed))
        loadPropQualifCO = th
    End Function

    ''' <summary>
    ''' Every call adds the property to the list, even when no permissions or units are set
    ''' afterwards.
    ''' </summary>
    Private Function CreateCOProperty(ByRef aname As String, ByRef aargGroup As Short, Optional ByRef aCOMoleUnit As Object = Nothing, Optional ByRef aCOMassUnit As Object = Nothing) As COProperty

        'aargGroup is for passing through COProperty.COargs (Short Integer), to avoid overflow
        Dim prop As COProperty = New COProperty
        prop.init(aname, aargGroup, aCOMoleUnit, aCOMassUnit)
        m_propertiesList.Add(prop)
        CreateCOProperty = prop

    End Function

    ''' <summary>
    ''' The first name match wins, and an unknown name returns Nothing.
    ''' </summary>
    Public Function FindCOProperty(propName As String) As COProperty

        Module_Initialize()
        Dim prop As COProperty
        For Each prop In m_propertiesList
            If sameId(prop.name, propName) Then
                FindCOProperty = prop
                Exit Function
            End If
        Next
        FindCOProperty = Nothing
    End Function

    Public ReadOnly Property ImplementedCOProperties(filterGroup As COProperty.COargGroup, Optional reverse As Boolean = False) As Object
        Get

            Module_Initialize()
            Dim prop As COProperty
            ' The array is sized for every property, then trimmed to the number of matches.
            Dim implProperties(m_propertiesList.Count - 1) As String

            Dim i As Integer = 0
            For Each prop In m_propertiesList
                ' With reverse set, this returns the properties outside filterGroup instead.
                If prop.belongsTo(filterGroup) <> reverse Then
                    implProperties(i) = prop.name
                    i = i + 1
                End If
            Next

            ' When nothing matches, this leaves a zero-length array.
            ReDim Preserve implProperties(i - 1)
            ImplementedCOProperties = implProperties
        End Get
    End Property

End Module

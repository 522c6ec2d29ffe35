''' <summary>
''' HYSYS 3 helpers: component property vectors for the petroleum properties and properties
''' computed by a COMThermo fluid package.
''' </summary>
Friend Class UtilsHy3

    ''' <summary>
    ''' The named component property of every fluid component, in fluid order, as one vector, or,
    ''' with no component named and no array asked for, the mixture's value alone;
    ''' Nothing for a name that has no component variable.
    ''' </summary>
    Public Function getPropertyVector(ByVal fluid As HYSYS.Fluid, ByVal petroPropName As String, ByVal isArray As Boolean, ByVal compIndex As Short) As Object
        Dim unit As String
        Dim pick As Func(Of HYSYS.Component, HYSYS.RealVariable)
        Select Case petroPropName
            Case "Critical Temperature" : unit = "C" : pick = Function(c) c.CriticalTemperature
            Case "Critical Pressure" : unit = "kPa" : pick = Function(c) c.CriticalPressure
            Case "Critical Volume" : unit = "m3/kgmole" : pick = Function(c) c.CriticalVolume
            Case "Acentricity" : unit = "" : pick = Function(c) c.Acentricity
            Case "Molecular Weight" : unit = "" : pick = Function(c) c.MolecularWeight
            Case "Standard Liquid Density" : unit = "kg/m3" : pick = Function(c) c.StdLiquidDensity
            Case "Boiling Temperature" : unit = "C" : pick = Function(c) c.NormalBoilingPoint
            Case Else : Return Nothing
        End Select
        Dim vars(fluid.Components.Count - 1) As HYSYS.RealVariable
        For i As Integer = 0 To vars.Length - 1
            vars(i) = pick(fluid.Components.Item(i))
        Next
        Dim vector As New HYSYS.RealFlexVariable(unit, vars)
        If isArray OrElse compIndex >= 0 Then Return vector
        ' No component named: the mixture's value, the mole-fraction average of the components' values.
        Return New HYSYS.RealFlexVariable(unit, Function()
                                                    If Not fluid.MolarFractions.IsKnown(0) Then Return Nothing
                                                    Dim x As Double() = fluid.MolarFractions.GetValues(), values As Double() = vector.GetValues()
                                                    Return New Double() {x.Zip(values, Function(f, v) f * v).Sum()}
                                                End Function)
    End Function

    ''' <summary>
    ''' One value per component from the package's COMThermo property manager at T (K), P (kPa)
    ''' and the phase composition; Nothing when the package cannot compute the property.
    ''' </summary>
    Public Function COMThermoPropertyCalculation(ByVal propertyPackage As Object, ByVal TdegK As Double, ByVal PkPa As Double, ByVal moleFractions As Object, ByVal phase As HYSYS.PhaseTypeModel_enum, ByVal comThPropName As String) As Object
        Dim manager As ThPropertyManagerLib.IThermoProperty = TryCast(propertyPackage, ThPropertyManagerLib.IThermoProperty)
        If manager Is Nothing Then Return Nothing
        On Error GoTo notComputed
        Dim registry As ThPropertyManagerLib.COTHPropertyEnumerationRegistry = propertyPackage.PropertyEnumerationRegistry
        Dim id As Integer = registry.GetPropertyIDByName(comThPropName)
        If id = 0 Then Return Nothing
        Dim p As New ThContainersLib.COTHPhase
        p.PhaseType = COMTh2Hy.HY2COTHphase(phase)
        p.Temperature = TdegK
        p.Pressure = PkPa
        Dim x As ThPropertyManagerLib.IRealArrayDisp = New ThUtilityLib.COTHRealArray
        variantToCOTHArray(x, moleFractions)
        p.MolarComposition = x
        manager.EvaluatePhaseProperty(id, p)
        Dim values As Object = Nothing
        Dim result As ThPropertyManagerLib.IRealArrayDisp = p.GetPropertyValue(id)
        ReDim values(result.Size - 1)
        For i As Integer = 0 To result.Size - 1
            values(i) = result(i)
        Next
        Return values
notComputed:
        Return Nothing
    End Function

End Class

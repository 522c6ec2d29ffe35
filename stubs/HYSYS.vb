' Stand-in for the HYSYS host (its automation type library): a plain simulation case with
' flowsheets, streams, one fluid package, components, fluids, phases and variables, and the
' extension container that hands the case to ActiveXtension. Flashes use Wilson K-values and
' Rachford-Rice; enthalpy and entropy are ideal gas with one constant Cp per component, the liquid
' less a heat of vaporization taken from the same Wilson correlation. Values are held in the host's
' internal units (C, kPa, kgmole/s, kJ/kgmole, kJ/kgmole-C, m3/kgmole, kg/m3).
Namespace HYSYS
    Public Enum FlashStatus_enum
        fsOK = 0
        fsFlashOK = 0
        fsPressNotFound = 1
        fsTempNotFound = 2
        fsVFNotFound = 3
        fsFlashFailed = 4
    End Enum
    Public Enum PhaseType_enum
        ptVapourPhase = 1
        ptLiquidPhase = 2
        ptLiquid2Phase = 3
        ptSolidPhase = 4
    End Enum
    Public Enum PhaseTypeModel_enum
        ptmVapour = 0
        ptmLiquid = 1
    End Enum
    Public Enum BPCurveBasis_enum
        bpcb_MoleFraction = 0
        bpcb_MassFraction = 1
    End Enum
    Public Enum EmptyValue_enum
        HEmpty = -32767
    End Enum

    ''' <summary>The extension entry points that the host calls on an extension unit operation.</summary>
    Public Interface IExtnUnitOperation
        Sub Initialize(ByVal Container As ExtnUnitOperationContainer, ByVal IsRecalling As Boolean)
        Sub Execute(ByVal Forgetting As Boolean)
        Sub View()
        Sub Terminate()
        Sub VariableChanged(ByVal Variable As InternalVariableWrapper)
    End Interface

    Public Class Application
        ''' <summary>Version code: major * 1000 + minor * 100 + release * 10 (3.8 is 3800).</summary>
        Public Property Version As Integer = 3870
        Public Property ActiveDocument As Object
    End Class

    Public Class SimulationCase
        Private ReadOnly m_app As Application
        Private ReadOnly m_flowsheet As Flowsheet
        Private ReadOnly m_utilities As New UtilityObjects
        Public Sub New(ByVal app As Application, ByVal fp As FluidPackage)
            m_app = app
            fp.Parent = Me
            m_flowsheet = New Flowsheet(Me, fp)
            app.ActiveDocument = Me
        End Sub
        Public ReadOnly Property Application As Application
            Get
                Return m_app
            End Get
        End Property
        Public ReadOnly Property Flowsheet As Flowsheet
            Get
                Return m_flowsheet
            End Get
        End Property
        Public ReadOnly Property UtilityObjects As UtilityObjects
            Get
                Return m_utilities
            End Get
        End Property
        ''' <summary>The fluid package may be changed only inside the basis environment.</summary>
        Friend Property InBasisEnvironment As Boolean
        Public Sub EnterPseudoBasisEnvironment()
            InBasisEnvironment = True
        End Sub
        Public Sub ExitPseudoEnvironment()
            InBasisEnvironment = False
        End Sub
    End Class

    Public Class Flowsheet
        Private ReadOnly m_case As SimulationCase
        Private m_fp As FluidPackage
        Private ReadOnly m_streams As ProcessStreams
        Public ReadOnly Flowsheets As New List(Of Flowsheet)
        Public Sub New(ByVal simCase As SimulationCase, ByVal fp As FluidPackage)
            m_case = simCase
            m_fp = fp
            m_streams = New ProcessStreams(Me)
        End Sub
        Public ReadOnly Property SimulationCase As SimulationCase
            Get
                Return m_case
            End Get
        End Property
        Public Property FluidPackage As FluidPackage
            Get
                Return m_fp
            End Get
            Set(ByVal value As FluidPackage)
                If Not m_case.InBasisEnvironment Then Throw New InvalidOperationException("The fluid package can be changed only in the basis environment")
                m_fp = value
            End Set
        End Property
        Public ReadOnly Property Streams As ProcessStreams
            Get
                Return m_streams
            End Get
        End Property
    End Class

    Public Class ProcessStreams
        Private ReadOnly m_owner As Flowsheet
        Private ReadOnly m_list As New List(Of ProcessStream)
        Friend Sub New(ByVal owner As Flowsheet)
            m_owner = owner
        End Sub
        Public ReadOnly Property Count As Integer
            Get
                Return m_list.Count
            End Get
        End Property
        ''' <summary>A 0-based position or a stream name; an unknown name gives Nothing.</summary>
        Default Public ReadOnly Property Item(ByVal index As Object) As ProcessStream
            Get
                If TypeOf index Is String Then Return m_list.Find(Function(s) String.Equals(s.name, CStr(index), StringComparison.OrdinalIgnoreCase))
                Return m_list(CInt(index))
            End Get
        End Property
        Public ReadOnly Property Names As String()
            Get
                Return m_list.ConvertAll(Function(s) s.name).ToArray()
            End Get
        End Property
        Public Function Add(ByVal name As String) As ProcessStream
            If Item(name) IsNot Nothing Then Throw New ArgumentException("A stream named " & name & " exists already")
            Dim s As New ProcessStream(name, New Fluid(m_owner.FluidPackage, name))
            m_list.Add(s)
            Return s
        End Function
        Public Sub Remove(ByVal index As Object)
            m_list.Remove(Item(index))
        End Sub
    End Class

    Public Class ProcessStream
        Public Property name As String
        ''' <summary>The stream's own fluid; the host or an extension may replace it.</summary>
        Public Property Fluid As Fluid
        Public Sub New(ByVal name As String, ByVal fluid As Fluid)
            Me.name = name
            Me.Fluid = fluid
        End Sub
        Public Function DuplicateFluid() As Fluid
            Return Fluid.Duplicate()
        End Function
    End Class

    Public Class FluidPackage
        Public ReadOnly Property name As String
        Public Property Parent As Object
        Public ReadOnly Property Components As Components
        ''' <summary>True when the package's properties come from COMThermo.</summary>
        Public Property UsesCOMThermo As Boolean
        ''' <summary>The package's property calculator, read by the COMThermo path.</summary>
        Public Property PropertyPackage As Object
        Public Sub New(ByVal name As String, ByVal ParamArray componentNames() As String)
            Me.name = name
            Components = New Components(componentNames)
        End Sub
    End Class

    Public Class Components
        Implements IEnumerable
        Private ReadOnly m_list As New List(Of Component)
        Friend Sub New(ByVal names() As String)
            For Each n In names
                m_list.Add(Component.FromLibrary(n))
            Next
        End Sub
        Public ReadOnly Property Count As Integer
            Get
                Return m_list.Count
            End Get
        End Property
        Public Function Item(ByVal index As Object) As Component
            If TypeOf index Is String Then Return m_list.Find(Function(c) String.Equals(c.name, CStr(index), StringComparison.OrdinalIgnoreCase))
            Return m_list(CInt(index))
        End Function
        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return m_list.GetEnumerator()
        End Function
    End Class

    ''' <summary>Library component; constants from public data tables.</summary>
    Public Class Component
        Public ReadOnly Property name As String
        Public ReadOnly Property IDNumber As Integer
        Public ReadOnly Property Formula As String
        Public ReadOnly Property DipoleMomentValue As Double
        Public ReadOnly Property RadiusOfGyrationValue As Double
        Friend ReadOnly TcK, PckPa, Vc, Omega, MW, NbpK, RhoLiq, Hf, Cp As Double
        Public ReadOnly CriticalTemperature, CriticalPressure, CriticalVolume, Acentricity, MolecularWeight,
            StdLiquidDensity, HeatOfFormation, NormalBoilingPoint As RealVariable

        ' name, id, formula, MW, Tc K, Pc kPa, Vc m3/kgmole, omega, NBP K, std liquid density kg/m3,
        ' heat of formation kJ/kgmole, ideal gas Cp kJ/kgmole-K, dipole debye, radius of gyration A
        Private Shared ReadOnly Library As Object()() = {
            New Object() {"Hydrogen", 1, "H2", 2.016, 33.19, 1313.0, 0.0643, -0.216, 20.28, 70.8, 0.0, 28.8, 0.0, 0.371},
            New Object() {"Methane", 2, "CH4", 16.043, 190.56, 4599.0, 0.0986, 0.011, 111.66, 300.0, -74870.0, 35.7, 0.0, 1.118},
            New Object() {"Benzene", 3, "C6H6", 78.114, 562.05, 4895.0, 0.256, 0.21, 353.24, 882.2, 82930.0, 82.4, 0.0, 3.004},
            New Object() {"Toluene", 4, "C7H8", 92.141, 591.75, 4108.0, 0.316, 0.264, 383.78, 870.0, 50170.0, 103.7, 0.36, 3.443},
            New Object() {"Biphenyl", 5, "C12H10", 154.211, 773.0, 3380.0, 0.502, 0.404, 528.15, 1041.0, 182090.0, 165.0, 0.0, 4.42}}

        Friend Shared Function FromLibrary(ByVal name As String) As Component
            For Each row As Object() In Library
                If String.Equals(CStr(row(0)), name, StringComparison.OrdinalIgnoreCase) Then Return New Component(row)
            Next
            Throw New ArgumentException("Component " & name & " is not in the library")
        End Function
        Private Sub New(ByVal row As Object())
            name = row(0) : IDNumber = row(1) : Formula = row(2)
            MW = row(3) : TcK = row(4) : PckPa = row(5) : Vc = row(6) : Omega = row(7) : NbpK = row(8) : RhoLiq = row(9) : Hf = row(10) : Cp = row(11)
            DipoleMomentValue = row(12) : RadiusOfGyrationValue = row(13)
            ' Library component constants are read-only.
            CriticalTemperature = New RealVariable("C", Function() TcK - 273.15)
            CriticalPressure = New RealVariable("kPa", Function() PckPa)
            CriticalVolume = New RealVariable("m3/kgmole", Function() Vc)
            Acentricity = New RealVariable("", Function() Omega)
            MolecularWeight = New RealVariable("", Function() MW)
            StdLiquidDensity = New RealVariable("kg/m3", Function() RhoLiq)
            HeatOfFormation = New RealVariable("kJ/kgmole", Function() Hf)
            NormalBoilingPoint = New RealVariable("C", Function() NbpK - 273.15)
        End Sub
        Public ReadOnly Property MolecularWeightValue As Double
            Get
                Return MW
            End Get
        End Property
        Public ReadOnly Property NormalBoilingPointValue As Double
            Get
                Return NbpK - 273.15
            End Get
        End Property
        ''' <summary>Wilson: ln(Psat/Pc) = 5.373 (1 + omega) (1 - Tc/T).</summary>
        Friend Function Psat(ByVal T As Double) As Double
            Return PckPa * Math.Exp(5.373 * (1 + Omega) * (1 - TcK / T))
        End Function
        ''' <summary>Heat of vaporization from the slope of the Wilson correlation, kJ/kgmole.</summary>
        Friend Function Hvap() As Double
            Return Units.R * 5.373 * (1 + Omega) * TcK
        End Function
    End Class

    ''' <summary>Unit strings: each is a factor and offset onto one base unit of its dimension.</summary>
    Friend Module Units
        Public Const R As Double = 8.314472
        Private ReadOnly Table As New Dictionary(Of String, Double()) From {
            {"C", {1, 273.15}}, {"K", {1, 0}}, {"kPa", {1000, 0}}, {"Pa", {1, 0}},
            {"kJ/kgmole", {1, 0}}, {"J/gmole", {1, 0}}, {"kJ/kg", {1000, 0}}, {"J/kg", {1, 0}},
            {"kJ/kgmole-C", {1, 0}}, {"J/gmole-K", {1, 0}}, {"kJ/kg-C", {1000, 0}}, {"J/kg-K", {1, 0}},
            {"kgmole/s", {1000, 0}}, {"kg/s", {1, 0}},
            {"m3/kgmole", {0.001, 0}}, {"m3/gmole", {1, 0}}, {"kgmole/m3", {1000, 0}}, {"kg/m3", {1, 0}},
            {"dyne/cm", {0.001, 0}}, {"cP", {0.001, 0}}, {"Pa-s", {1, 0}}, {"W/m-K", {1, 0}}}
        Public Function Convert(ByVal value As Double, ByVal fromUnit As String, ByVal toUnit As String) As Double
            If String.IsNullOrEmpty(toUnit) OrElse String.IsNullOrEmpty(fromUnit) OrElse toUnit = fromUnit Then Return value
            If Not Table.ContainsKey(fromUnit) OrElse Not Table.ContainsKey(toUnit) Then Throw New ArgumentException("Unknown unit " & toUnit)
            Dim a = Table(fromUnit), b = Table(toUnit)
            Return (value * a(0) + a(1) - b(1)) / b(0)
        End Function
    End Module

    ''' <summary>A scalar variable in internal units; NaN is unknown and reads as the empty value.</summary>
    Public Class RealVariable
        Private ReadOnly m_unit As String
        Private ReadOnly m_get As Func(Of Double)
        Private ReadOnly m_set As Action(Of Double)
        Public Sub New(ByVal internalUnit As String, ByVal getter As Func(Of Double), Optional ByVal setter As Action(Of Double) = Nothing)
            m_unit = internalUnit : m_get = getter : m_set = setter
        End Sub
        Public Shared Operator -(ByVal v As RealVariable, ByVal d As Double) As Double
            Return v.Value - d
        End Operator
        Public Shared Operator *(ByVal d As Double, ByVal v As RealVariable) As Double
            Return d * v.Value
        End Operator
        Public ReadOnly Property IsKnown As Boolean
            Get
                Return Not Double.IsNaN(m_get())
            End Get
        End Property
        Public ReadOnly Property Value As Double
            Get
                Return If(IsKnown, m_get(), EmptyValue_enum.HEmpty)
            End Get
        End Property
        Public Function GetValue(Optional ByVal units As String = "") As Double
            If Not IsKnown Then Return EmptyValue_enum.HEmpty
            Return HYSYS.Units.Convert(m_get(), m_unit, units)
        End Function
        Public Sub SetValue(ByVal value As Double, Optional ByVal units As String = "")
            If m_set Is Nothing Then Throw New InvalidOperationException("This variable cannot be specified")
            m_set(HYSYS.Units.Convert(value, units, m_unit))
        End Sub
        Public Sub [Erase]()
            If m_set IsNot Nothing Then m_set(Double.NaN)
        End Sub
    End Class

    ''' <summary>A vector variable in internal units; Nothing is unknown.</summary>
    Public Class RealFlexVariable
        Private ReadOnly m_unit As String
        Private ReadOnly m_get As Func(Of Double())
        Private ReadOnly m_set As Action(Of Double())
        Public Sub New(ByVal internalUnit As String, ByVal getter As Func(Of Double()), Optional ByVal setter As Action(Of Double()) = Nothing)
            m_unit = internalUnit : m_get = getter : m_set = setter
        End Sub
        ''' <summary>A vector made of scalar variables, read and written element by element.</summary>
        Public Sub New(ByVal internalUnit As String, ByVal items As RealVariable())
            Me.New(internalUnit, Function() Array.ConvertAll(items, Function(v) If(v.IsKnown, v.GetValue(), Double.NaN)),
                   Sub(vals)
                       For i = 0 To items.Length - 1
                           If vals Is Nothing Then items(i).Erase() Else items(i).SetValue(vals(i))
                       Next
                   End Sub)
        End Sub
        Public ReadOnly Property IsKnown As Boolean()
            Get
                Dim v = m_get()
                If v Is Nothing Then Return New Boolean() {False}
                Return Array.ConvertAll(v, Function(d) Not Double.IsNaN(d))
            End Get
        End Property
        Public ReadOnly Property Values As Object
            Get
                Return GetValues()
            End Get
        End Property
        Public Function GetValues(Optional ByVal units As String = "") As Object
            Dim v = m_get()
            If v Is Nothing Then Return New Double() {EmptyValue_enum.HEmpty}
            Return Array.ConvertAll(v, Function(d) If(Double.IsNaN(d), CDbl(EmptyValue_enum.HEmpty), HYSYS.Units.Convert(d, m_unit, units)))
        End Function
        Public Sub SetValues(ByVal values As Object, Optional ByVal units As String = "")
            If m_set Is Nothing Then Throw New InvalidOperationException("This variable cannot be specified")
            Dim n = UBound(values) - LBound(values) + 1
            Dim v(n - 1) As Double
            For i = 0 To n - 1
                Dim x = values(LBound(values) + i)
                v(i) = If(x Is Nothing OrElse CDbl(x) = EmptyValue_enum.HEmpty, Double.NaN, HYSYS.Units.Convert(CDbl(x), units, m_unit))
            Next
            m_set(v)
        End Sub
        Public Sub [Erase]()
            If m_set IsNot Nothing Then m_set(Nothing)
        End Sub
    End Class

    ''' <summary>Variables that Fluid and FluidPhase share; a phase reads them from its fluid's flash.</summary>
    Public MustInherit Class FluidLikeBase
        Protected m_fp As FluidPackage
        Friend MustOverride Function T() As Double           ' K
        Friend MustOverride Function P() As Double           ' kPa
        Friend MustOverride Function Flow() As Double        ' kgmole/s
        Friend MustOverride Function X() As Double()         ' mole fractions
        Friend MustOverride Function H() As Double           ' kJ/kgmole
        Friend MustOverride Function S() As Double           ' kJ/kgmole-K
        Friend MustOverride Function MolarVol() As Double    ' m3/kgmole
        Protected Overridable Sub SetT(ByVal v As Double)
            Throw New InvalidOperationException("A phase variable cannot be specified")
        End Sub
        Protected Overridable Sub SetP(ByVal v As Double)
            SetT(v)
        End Sub
        Protected Overridable Sub SetFlow(ByVal v As Double)
            SetT(v)
        End Sub
        Protected Overridable Sub SetX(ByVal v As Double())
            SetT(0)
        End Sub
        Protected Overridable Sub SetH(ByVal v As Double)
            SetT(v)
        End Sub
        Protected Overridable Sub SetS(ByVal v As Double)
            SetT(v)
        End Sub
        Friend Function Comps() As List(Of Component)
            Return m_fp.Components.Cast(Of Component).ToList()
        End Function
        Private Function MWs() As Double()
            Return Comps().Select(Function(c) c.MW).ToArray()
        End Function
        Public ReadOnly Property FluidPackage As FluidPackage
            Get
                Return m_fp
            End Get
        End Property
        Public ReadOnly Property MolecularWeightValue As Double
            Get
                Dim xx = X()
                If xx Is Nothing Then Return Double.NaN
                Return MWs().Zip(xx, Function(m, f) m * f).Sum()
            End Get
        End Property
        Private Function Mw() As Double
            Return MolecularWeightValue
        End Function
        Private Function PerMass(ByVal f As Func(Of Double)) As Func(Of Double)
            Return Function() f() / Mw()
        End Function
        Private Function Flows(ByVal mass As Boolean) As Double()
            Dim xx = X()
            If xx Is Nothing Then Return Nothing
            Dim w = MWs()
            Return xx.Select(Function(f, i) Flow() * f * If(mass, w(i), 1)).ToArray()
        End Function
        Public ReadOnly Property Temperature As New RealVariable("C", Function() T() - 273.15, Sub(v) SetT(v + 273.15))
        Public ReadOnly Property Pressure As New RealVariable("kPa", Function() P(), Sub(v) SetP(v))
        Public ReadOnly Property MolarEnthalpy As New RealVariable("kJ/kgmole", Function() H(), Sub(v) SetH(v))
        Public ReadOnly Property MassEnthalpy As New RealVariable("kJ/kg", PerMass(Function() H()), Sub(v) SetH(v * Mw()))
        Public ReadOnly Property MolarEntropy As New RealVariable("kJ/kgmole-C", Function() S(), Sub(v) SetS(v))
        Public ReadOnly Property MassEntropy As New RealVariable("kJ/kg-C", PerMass(Function() S()), Sub(v) SetS(v * Mw()))
        Public ReadOnly Property MolarFlow As New RealVariable("kgmole/s", Function() Flow(), Sub(v) SetFlow(v))
        Public ReadOnly Property MassFlow As New RealVariable("kg/s", Function() Flow() * Mw(), Sub(v) SetFlow(v / Mw()))
        Public ReadOnly Property MolarHeatCapacity As New RealVariable("kJ/kgmole-C", Function() If(X() Is Nothing, Double.NaN, Comps().Select(Function(c, i) c.Cp * X()(i)).Sum()))
        Public ReadOnly Property MassHeatCapacity As New RealVariable("kJ/kg-C", PerMass(Function() MolarHeatCapacity.GetValue()))
        Public ReadOnly Property MolarVolume As New RealVariable("m3/kgmole", Function() MolarVol())
        Public ReadOnly Property MolarDensity As New RealVariable("kgmole/m3", Function() 1 / MolarVol())
        Public ReadOnly Property MassDensity As New RealVariable("kg/m3", Function() Mw() / MolarVol())
        Public ReadOnly Property Compressibility As New RealVariable("", Function() P() * MolarVol() / (Units.R * T()))
        Public ReadOnly Property MolecularWeight As New RealVariable("", Function() Mw())
        ' Transport properties are not modelled by this stand-in: they stay unknown.
        Public ReadOnly Property Viscosity As New RealVariable("cP", Function() Double.NaN)
        Public ReadOnly Property ThermalConductivity As New RealVariable("W/m-K", Function() Double.NaN)
        Public ReadOnly Property SurfaceTension As New RealVariable("dyne/cm", Function() Double.NaN)
        Public ReadOnly Property MolarFractions As New RealFlexVariable("", Function() X(), Sub(v) SetX(v))
        Public ReadOnly Property MassFractions As New RealFlexVariable("", Function() If(X() Is Nothing, Nothing, X().Select(Function(f, i) f * MWs()(i) / Mw()).ToArray()),
            Sub(v)
                Dim n = v.Select(Function(w, i) w / MWs()(i)).ToArray()
                SetX(n.Select(Function(f) f / n.Sum()).ToArray())
            End Sub)
        Public ReadOnly Property MolarFlows As New RealFlexVariable("kgmole/s", Function() Flows(False),
            Sub(v)
                SetFlow(v.Sum()) : SetX(v.Select(Function(f) f / v.Sum()).ToArray())
            End Sub)
        Public ReadOnly Property MassFlows As New RealFlexVariable("kg/s", Function() Flows(True), Sub(v) MolarFlows.SetValues(v.Select(Function(m, i) m / MWs()(i)).ToArray()))
    End Class

    Public Class Fluid
        Inherits FluidLikeBase
        Private m_T, m_P, m_F, m_H, m_S, m_V As Double
        Private m_x() As Double
        Private m_spec As New HashSet(Of String)
        Private m_status As FlashStatus_enum = FlashStatus_enum.fsFlashFailed
        Private m_upToDate As Boolean
        Private m_phases As New List(Of FluidPhase)
        Public ReadOnly Property name As String
        Public Sub New(ByVal fp As FluidPackage, ByVal name As String)
            m_fp = fp
            Me.name = name
            [Erase]()
        End Sub
        Public ReadOnly Property Components As Components
            Get
                Return m_fp.Components
            End Get
        End Property
        Public ReadOnly Property Application As Object
            Get
                Return CType(m_fp.Parent, SimulationCase).Application
            End Get
        End Property
        Public ReadOnly Property FluidPhases As FluidPhases
            Get
                Return New FluidPhases(m_phases)
            End Get
        End Property
        Public ReadOnly Property IsUpToDate As Boolean
            Get
                Return m_upToDate
            End Get
        End Property
        Public ReadOnly Property TemperatureValue As Double
            Get
                Return m_T - 273.15
            End Get
        End Property
        Public ReadOnly Property PressureValue As Double
            Get
                Return m_P
            End Get
        End Property
        Public ReadOnly Property VapourFraction As New RealVariable("", Function() m_V, Sub(v) Specify("V", m_V, v))
        Public ReadOnly Property LiquidFraction As New RealVariable("", Function() 1 - m_V, Sub(v) Specify("V", m_V, 1 - v))
        Public Function FlashStatus() As FlashStatus_enum
            Return m_status
        End Function

        Friend Overrides Function T() As Double
            Return m_T
        End Function
        Friend Overrides Function P() As Double
            Return m_P
        End Function
        Friend Overrides Function Flow() As Double
            Return m_F
        End Function
        Friend Overrides Function X() As Double()
            Return m_x
        End Function
        Friend Overrides Function H() As Double
            Return m_H
        End Function
        Friend Overrides Function S() As Double
            Return If(m_upToDate, m_phases.Sum(Function(ph) ph.Beta * ph.S()), m_S)
        End Function
        Friend Overrides Function MolarVol() As Double
            Return If(m_upToDate, m_phases.Sum(Function(ph) ph.Beta * ph.MolarVol()), Double.NaN)
        End Function
        Protected Overrides Sub SetT(ByVal v As Double)
            Specify("T", m_T, v)
        End Sub
        Protected Overrides Sub SetP(ByVal v As Double)
            Specify("P", m_P, v)
        End Sub
        Protected Overrides Sub SetH(ByVal v As Double)
            Specify("H", m_H, v)
        End Sub
        Protected Overrides Sub SetS(ByVal v As Double)
            Specify("S", m_S, v)
        End Sub
        Protected Overrides Sub SetFlow(ByVal v As Double)
            m_F = v
        End Sub
        Protected Overrides Sub SetX(ByVal v As Double())
            If v IsNot Nothing Then v = v.Select(Function(f) If(Double.IsNaN(f), 0, f)).ToArray()
            m_x = v
            Invalidate()
        End Sub
        ''' <summary>Specifying a state variable clears everything the last flash calculated.</summary>
        Private Sub Specify(ByVal key As String, ByRef field As Double, ByVal v As Double)
            Invalidate()
            field = v
            If Double.IsNaN(v) Then m_spec.Remove(key) Else m_spec.Add(key)
        End Sub
        Private Sub Invalidate()
            If Not m_spec.Contains("T") Then m_T = Double.NaN
            If Not m_spec.Contains("P") Then m_P = Double.NaN
            If Not m_spec.Contains("H") Then m_H = Double.NaN
            If Not m_spec.Contains("S") Then m_S = Double.NaN
            If Not m_spec.Contains("V") Then m_V = Double.NaN
            m_phases.Clear()
            m_upToDate = False
            m_status = FlashStatus_enum.fsFlashFailed
        End Sub
        Public Sub [Erase]()
            m_spec.Clear()
            m_x = Nothing
            m_F = Double.NaN
            Invalidate()
        End Sub
        Public Function Duplicate() As Fluid
            Dim d As New Fluid(m_fp, name)
            d.m_T = m_T : d.m_P = m_P : d.m_F = m_F : d.m_H = m_H : d.m_S = m_S : d.m_V = m_V
            d.m_spec = New HashSet(Of String)(m_spec)
            d.m_x = If(m_x Is Nothing, Nothing, CType(m_x.Clone(), Double()))
            d.m_status = m_status : d.m_upToDate = m_upToDate
            d.m_phases = m_phases.Select(Function(ph) New FluidPhase(d, ph.PhaseType, ph.Beta, ph.X())).ToList()
            Return d
        End Function

        Private Function Z() As Double()
            Dim s = m_x.Sum()
            Return m_x.Select(Function(f) f / s).ToArray()
        End Function
        Private Function K(ByVal tK As Double, ByVal pkPa As Double) As Double()
            Return Comps().Select(Function(c) c.Psat(tK) / pkPa).ToArray()
        End Function
        ''' <summary>Rachford-Rice: the vapour fraction, 0 or 1 outside the two-phase region.</summary>
        Private Shared Function VapourSplit(ByVal zz As Double(), ByVal kk As Double()) As Double
            Dim f = Function(v As Double) zz.Select(Function(zi, i) zi * (kk(i) - 1) / (1 + v * (kk(i) - 1))).Sum()
            If f(0) <= 0 Then Return 0
            If f(1) >= 0 Then Return 1
            Return Bisect(f, 0, 1)
        End Function
        Private Shared Function Bisect(ByVal f As Func(Of Double, Double), ByVal a As Double, ByVal b As Double) As Double
            Dim fa = f(a)
            For i = 1 To 200
                Dim m = (a + b) / 2, fm = f(m)
                If Math.Sign(fm) = Math.Sign(fa) Then a = m : fa = fm Else b = m
            Next
            Return (a + b) / 2
        End Function
        ''' <summary>Flashes at T and P and fills the phases; H comes out unless it was specified.</summary>
        Private Function Solve(ByVal tK As Double, ByVal pkPa As Double) As Double
            Dim zz = Z(), kk = K(tK, pkPa)
            Dim v = VapourSplit(zz, kk)
            Dim xl = zz.Select(Function(zi, i) zi / (1 + v * (kk(i) - 1))).ToArray()
            Dim y = xl.Select(Function(xi, i) xi * kk(i)).ToArray()
            m_phases.Clear()
            If v > 0 Then m_phases.Add(New FluidPhase(Me, PhaseType_enum.ptVapourPhase, v, Normalized(y)))
            ' A flash makes at most a vapour and one liquid phase and never makes a ptLiquid2Phase
            ' or ptSolidPhase, whereas the host can split out a second liquid phase.
            If v < 1 Then m_phases.Add(New FluidPhase(Me, PhaseType_enum.ptLiquidPhase, 1 - v, Normalized(xl)))
            m_T = tK : m_P = pkPa : m_V = v
            Return m_phases.Sum(Function(ph) ph.Beta * ph.HAt(tK))
        End Function
        Private Shared Function Normalized(ByVal a As Double()) As Double()
            Dim s = a.Sum()
            Return a.Select(Function(f) f / s).ToArray()
        End Function
        Private Function Finish(ByVal h As Double) As FlashStatus_enum
            m_H = h
            m_upToDate = True
            m_status = FlashStatus_enum.fsOK
            Return m_status
        End Function
        Private Function Known(ByVal ParamArray keys() As String) As Boolean
            Return m_x IsNot Nothing AndAlso m_x.Sum() > 0 AndAlso keys.All(Function(k) m_spec.Contains(k))
        End Function
        Public Function TPFlash() As FlashStatus_enum
            If Not Known("T", "P") Then Return FlashStatus_enum.fsFlashFailed
            Return Finish(Solve(m_T, m_P))
        End Function
        Public Function PHFlash() As FlashStatus_enum
            If Not Known("P", "H") Then Return FlashStatus_enum.fsFlashFailed
            Dim hSpec = m_H, pSpec = m_P
            Dim f = Function(tK As Double) Solve(tK, pSpec) - hSpec
            If f(20) > 0 OrElse f(3000) < 0 Then Return FailWith(FlashStatus_enum.fsTempNotFound)
            Dim tSol = Bisect(f, 20, 3000)
            Solve(tSol, pSpec)
            Return Finish(hSpec)
        End Function
        Public Function TVFlash() As FlashStatus_enum
            If Not Known("T", "V") Then Return FlashStatus_enum.fsFlashFailed
            Dim vSpec = m_V, tK = m_T, zz = Z()
            Dim f = Function(lnP As Double) SplitResidual(zz, K(tK, Math.Exp(lnP)), vSpec)
            If f(Math.Log(0.001)) < 0 OrElse f(Math.Log(1000000.0)) > 0 Then Return FailWith(FlashStatus_enum.fsPressNotFound)
            Return Finish(Solve(tK, Math.Exp(Bisect(f, Math.Log(0.001), Math.Log(1000000.0)))))
        End Function
        Public Function PVFlash() As FlashStatus_enum
            If Not Known("P", "V") Then Return FlashStatus_enum.fsFlashFailed
            Dim vSpec = m_V, pkPa = m_P, zz = Z()
            Dim f = Function(tK As Double) SplitResidual(zz, K(tK, pkPa), vSpec)
            If f(20) > 0 OrElse f(3000) < 0 Then Return FailWith(FlashStatus_enum.fsTempNotFound)
            Return Finish(Solve(Bisect(f, 20, 3000), pkPa))
        End Function
        Private Shared Function SplitResidual(ByVal zz As Double(), ByVal kk As Double(), ByVal v As Double) As Double
            Return zz.Select(Function(zi, i) zi * (kk(i) - 1) / (1 + v * (kk(i) - 1))).Sum()
        End Function
        Private Function FailWith(ByVal status As FlashStatus_enum) As FlashStatus_enum
            Invalidate()
            m_status = status
            Return status
        End Function
        ''' <summary>Flashes on whichever pair of state variables is specified.</summary>
        Public Function EquilibriumFlash() As FlashStatus_enum
            ' A pressure and entropy pair is never flashed here. S can be specified and kept in
            ' the spec set, but that case falls through to fsFlashFailed, whereas the host also
            ' flashes on pressure and entropy.
            If m_spec.Contains("T") AndAlso m_spec.Contains("P") Then Return TPFlash()
            If m_spec.Contains("P") AndAlso m_spec.Contains("H") Then Return PHFlash()
            If m_spec.Contains("T") AndAlso m_spec.Contains("V") Then Return TVFlash()
            If m_spec.Contains("P") AndAlso m_spec.Contains("V") Then Return PVFlash()
            Return FlashStatus_enum.fsFlashFailed
        End Function
    End Class

    Public Class FluidPhase
        Inherits FluidLikeBase
        Private ReadOnly m_fluid As Fluid
        Private ReadOnly m_x As Double()
        Public ReadOnly Property PhaseType As PhaseType_enum
        Friend ReadOnly Beta As Double
        Friend Sub New(ByVal fluid As Fluid, ByVal type As PhaseType_enum, ByVal beta As Double, ByVal x As Double())
            m_fp = fluid.FluidPackage
            m_fluid = fluid : PhaseType = type : Me.Beta = beta : m_x = x
        End Sub
        Public ReadOnly Property Parent As Fluid
            Get
                Return m_fluid
            End Get
        End Property
        Private ReadOnly Property IsVapour As Boolean
            Get
                Return PhaseType = PhaseType_enum.ptVapourPhase
            End Get
        End Property
        Friend Overrides Function T() As Double
            Return m_fluid.T()
        End Function
        Friend Overrides Function P() As Double
            Return m_fluid.P()
        End Function
        Friend Overrides Function Flow() As Double
            Return m_fluid.Flow() * Beta
        End Function
        Friend Overrides Function X() As Double()
            Return m_x
        End Function
        Friend Function HAt(ByVal tK As Double) As Double
            Return Comps().Select(Function(c, i) m_x(i) * (c.Cp * (tK - 298.15) - If(IsVapour, 0, c.Hvap()))).Sum()
        End Function
        Friend Overrides Function H() As Double
            Return HAt(T())
        End Function
        ''' <summary>Ideal gas entropy from 298.15 K and 101.325 kPa with ideal mixing.</summary>
        Friend Overrides Function S() As Double
            Dim tK = T()
            Return Comps().Select(Function(c, i) m_x(i) * (c.Cp * Math.Log(tK / 298.15) - If(IsVapour, 0, c.Hvap() / tK) -
                                     Units.R * If(m_x(i) > 0, Math.Log(m_x(i)), 0))).Sum() - Units.R * Math.Log(P() / 101.325)
        End Function
        ''' <summary>Vapour: ideal gas. Liquid: ideal mixing of standard liquid volumes.</summary>
        Friend Overrides Function MolarVol() As Double
            If IsVapour Then Return Units.R * T() / P()
            Return Comps().Select(Function(c, i) m_x(i) * c.MW / c.RhoLiq).Sum()
        End Function
        ''' <summary>ln of the fugacities in kPa: y P for the vapour, x Psat for the liquid.</summary>
        Public ReadOnly Property FugacitiesValue As Object
            Get
                Dim tK = T(), pk = P()
                Return Comps().Select(Function(c, i) Math.Log(Math.Max(m_x(i) * If(IsVapour, pk, c.Psat(tK)), 1.0E-300))).ToArray()
            End Get
        End Property
    End Class

    Public Class FluidPhases
        Implements IEnumerable
        Private ReadOnly m_list As List(Of FluidPhase)
        Friend Sub New(ByVal list As List(Of FluidPhase))
            m_list = New List(Of FluidPhase)(list)
        End Sub
        Public ReadOnly Property Count As Integer
            Get
                Return m_list.Count
            End Get
        End Property
        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return m_list.GetEnumerator()
        End Function
    End Class

    Public Class UtilityObjects
        Private ReadOnly m_items As New Dictionary(Of String, Object)
        Public ReadOnly Property Names As Object
            Get
                Return m_items.Keys.ToArray()
            End Get
        End Property
        Public Function Item(ByVal name As Object) As Object
            Return m_items(CStr(name))
        End Function
        Public Function Add(ByVal name As String, ByVal utilityType As String) As Object
            ' Only the boiling point table type is accepted and any other type name throws,
            ' whereas the host's utility collection can create many other kinds of utility.
            If utilityType <> "bptableutility" Then Throw New ArgumentException("Unknown utility type " & utilityType)
            Dim u As New BPTableUtility
            m_items.Add(name, u)
            Return u
        End Function
    End Class

    ''' <summary>Boiling point table of the attached stream: its components in order of normal
    ''' boiling point against the cumulative fraction boiled off. Every assay curve reads the
    ''' component boiling points, as for a mixture of pure components.</summary>
    Public Class BPTableUtility
        Public Property AttachedStream As ProcessStream
        Public Property BPCurveBasis As BPCurveBasis_enum
        Private Function Order() As Integer()
            Dim comps = AttachedStream.Fluid.Comps()
            Return Enumerable.Range(0, comps.Count).OrderBy(Function(i) comps(i).NbpK).ToArray()
        End Function
        Private Function CutPoints() As Double()
            Dim fr As Double() = If(BPCurveBasis = BPCurveBasis_enum.bpcb_MassFraction, AttachedStream.Fluid.MassFractions, AttachedStream.Fluid.MolarFractions).GetValues()
            Dim acc = 0.0
            Return Order().Select(Function(i)
                                      acc += fr(i)
                                      Return acc
                                  End Function).ToArray()
        End Function
        Private Function BoilingPoints() As Double()
            Return Order().Select(Function(i) AttachedStream.Fluid.Comps()(i).NbpK - 273.15).ToArray()
        End Function
        Public ReadOnly Property CutPointCurve As New RealFlexVariable("", AddressOf CutPoints)
        Public ReadOnly Property TBPCurve As New RealFlexVariable("C", AddressOf BoilingPoints)
        Public ReadOnly Property D86Curve As RealFlexVariable = TBPCurve
        Public ReadOnly Property D86CorrectedCurve As RealFlexVariable = TBPCurve
        Public ReadOnly Property D1160AtmCurve As RealFlexVariable = TBPCurve
        Public ReadOnly Property D1160VacCurve As RealFlexVariable = TBPCurve
    End Class

    Public Class InternalTextVariable
        Private m_value As String = ""
        Friend Changed As Action
        Public Property Value As String
            Get
                Return m_value
            End Get
            Set(ByVal v As String)
                m_value = v
                If Changed IsNot Nothing Then Changed()
            End Set
        End Property
    End Class

    Public Class InternalRealVariable
        Public Property Value As Double
    End Class

    ''' <summary>What FindVariable returns: the variable and its name.</summary>
    Public Class InternalVariableWrapper
        Public ReadOnly Property Tag As String
        Public ReadOnly Property Variable As Object
        Friend Sub New(ByVal tag As String, ByVal variable As Object)
            Me.Tag = tag : Me.Variable = variable
        End Sub
    End Class

    ''' <summary>The container the host hands to an extension unit operation: the case, the
    ''' flowsheet it sits in, its variables, its feed and product attachments and the trace.</summary>
    Public Class ExtnUnitOperationContainer
        Private ReadOnly m_flowsheet As Flowsheet
        Private ReadOnly m_vars As New Dictionary(Of String, InternalVariableWrapper)(StringComparer.OrdinalIgnoreCase)
        Public ReadOnly Feeds As New List(Of ProcessStream)
        Public ReadOnly Products As New List(Of ProcessStream)
        Public ReadOnly TraceLines As New List(Of String)
        Public Property Extension As IExtnUnitOperation
        ''' <summary>textVariables and realVariables are the names the extension's definition declares.
        ''' Writing a text variable tells the extension (VariableChanged).</summary>
        Public Sub New(ByVal flowsheet As Flowsheet, ByVal textVariables As String(), ByVal realVariables As String())
            m_flowsheet = flowsheet
            For Each n In textVariables
                Dim v As New InternalTextVariable
                Dim w As New InternalVariableWrapper(n, v)
                v.Changed = Sub() If Extension IsNot Nothing Then Extension.VariableChanged(w)
                m_vars.Add(n, w)
            Next
            For Each n In realVariables
                m_vars.Add(n, New InternalVariableWrapper(n, New InternalRealVariable))
            Next
        End Sub
        Public ReadOnly Property SimulationCase As SimulationCase
            Get
                Return m_flowsheet.SimulationCase
            End Get
        End Property
        Public ReadOnly Property Flowsheet As Flowsheet
            Get
                Return m_flowsheet
            End Get
        End Property
        Public Function FindVariable(ByVal tag As String) As InternalVariableWrapper
            Dim w As InternalVariableWrapper = Nothing
            m_vars.TryGetValue(tag, w)
            Return w
        End Function
        Public Sub Trace(ByVal msg As String, ByVal isError As Boolean)
            ' Trace lines are only collected in TraceLines with an "Error: " prefix, whereas the
            ' host writes them to its trace window.
            TraceLines.Add(If(isError, "Error: ", "") & msg)
        End Sub
        ''' <summary>The host runs one thing at a time, so the turn is always free.</summary>
        Public Sub WaitForTurn()
        End Sub
        ''' <summary>Asks the solver to run the extension again.</summary>
        Public Sub SolveRequest()
            ' The extension's Execute runs at once inside this call, with Forgetting set to False,
            ' whereas the host's solver schedules the run itself rather than running it within
            ' SolveRequest.
            Extension.Execute(False)
        End Sub
    End Class
End Namespace

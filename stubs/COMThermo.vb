' Stand-in for the COMThermo thermodynamics engine (ThPropertyManagerLib, ThContainersLib,
' ThFlashManagerLib, THIPMANAGERLib, ThUtilityLib). Plain ideal models: a phase's model file lists
' the properties it offers (<Property NAME="..."/>); the vapour is an ideal gas and the liquid an
' ideal solution whose vapour pressure comes from the Wilson correlation. Compounds are read by
' their HYSYS id from databases\compounds.txt. Values are natural logs, pressures in kPa.
Namespace ThPropertyManagerLib
    Public Enum tagPhaseTypeEnum
        xptFeed = 0
        xptVapour = 1
        xptLiquid = 2
    End Enum
    Public Enum tagPhasePropEnum
        xpVaporPhase = 0
        xpLiquidPhase = 1
    End Enum
    Public Interface IRealArrayDisp
        Property Size As Integer
        Default Property Item(ByVal index As Integer) As Double
    End Interface
    Public Interface IInteractionParametersInitFromHypDB : End Interface
    Public Interface ISetupInteractionParameters
        Property ModelName As String
    End Interface
    ''' <summary>Ideal models have no interaction parameters; the model name is kept.</summary>
    Public Class COTHInteractionParameters
        Implements IInteractionParametersInitFromHypDB, ISetupInteractionParameters
        Public Property ModelName As String Implements ISetupInteractionParameters.ModelName
    End Class
    Public Interface IThermoPropertyManager1
        Sub SetCompoundCollection(ByVal compounds As ThContainersLib.COTHCompoundCollection)
        Sub SetPropModelCreatePropObjects(ByVal modelFile As String, ByVal phase As tagPhasePropEnum)
    End Interface
    Public Interface IThermoProperty
        Sub EvaluatePhaseProperty(ByVal propertyId As Integer, ByVal phase As ThContainersLib.COTHPhase)
    End Interface
    ''' <summary>Property names by id; 0 is a name no model registered.</summary>
    Public Class COTHPropertyEnumerationRegistry
        Private ReadOnly m_names As New List(Of String)
        Public Function GetPropertyIDByName(ByVal name As String) As Integer
            Return m_names.FindIndex(Function(n) String.Equals(n, name, StringComparison.OrdinalIgnoreCase)) + 1
        End Function
        Friend Function Register(ByVal name As String) As Integer
            If GetPropertyIDByName(name) = 0 Then m_names.Add(name)
            Return GetPropertyIDByName(name)
        End Function
        Friend Function NameOf_(ByVal id As Integer) As String
            Return m_names(id - 1)
        End Function
    End Class
    Public Class COTHPropertyManager
        Implements IThermoPropertyManager1, IThermoProperty
        Private m_compounds As ThContainersLib.COTHCompoundCollection
        Private m_registry As New COTHPropertyEnumerationRegistry
        Private ReadOnly m_models As New Dictionary(Of tagPhasePropEnum, List(Of String))
        Public Sub SetCompoundCollection(ByVal compounds As ThContainersLib.COTHCompoundCollection) Implements IThermoPropertyManager1.SetCompoundCollection
            m_compounds = compounds
        End Sub
        Public Sub SetPropertyEnumerationRegistry(ByVal registry As COTHPropertyEnumerationRegistry)
            m_registry = registry
        End Sub
        Public ReadOnly Property PropertyEnumerationRegistry As COTHPropertyEnumerationRegistry
            Get
                Return m_registry
            End Get
        End Property
        ''' <summary>Reads the model file's property list and registers its names.</summary>
        Public Sub SetPropModelCreatePropObjects(ByVal modelFile As String, ByVal phase As tagPhasePropEnum) Implements IThermoPropertyManager1.SetPropModelCreatePropObjects
            Dim doc As New Xml.XmlDocument
            doc.Load(modelFile)
            Dim props As New List(Of String)
            For Each n As Xml.XmlElement In doc.GetElementsByTagName("Property")
                props.Add(n.GetAttribute("NAME"))
                m_registry.Register(n.GetAttribute("NAME"))
            Next
            If doc.GetElementsByTagName("Phase").Count > 0 Then m_models(phase) = props
        End Sub
        Public Sub EvaluatePhaseProperty(ByVal propertyId As Integer, ByVal phase As ThContainersLib.COTHPhase) Implements IThermoProperty.EvaluatePhaseProperty
            Dim key = If(phase.PhaseType = ThContainersLib.tagPhaseTypeEnum.xptVapour, tagPhasePropEnum.xpVaporPhase, tagPhasePropEnum.xpLiquidPhase)
            Dim name = m_registry.NameOf_(propertyId)
            If Not m_models.ContainsKey(key) OrElse Not m_models(key).Exists(Function(n) String.Equals(n, name, StringComparison.OrdinalIgnoreCase)) Then
                Throw New InvalidOperationException("The model of this phase does not offer " & name)
            End If
            Dim vapour = key = tagPhasePropEnum.xpVaporPhase
            Dim x = phase.MolarComposition
            Dim values(x.Size - 1) As Double
            For i = 0 To x.Size - 1
                Dim c = m_compounds.Item(i)
                ' ln phi: 0 for the ideal gas, ln(Psat/P) for the ideal solution; ln gamma is 0.
                Dim lnPhi = If(vapour, 0.0, Math.Log(c.Psat(phase.Temperature) / phase.Pressure))
                ' Any other name a model file offers leaves that component's value at 0 in this
                ' stub, unlike COMThermo, which computes the property the name stands for.
                Select Case name.ToUpperInvariant()
                    Case "LNFUGACITYCOEFF" : values(i) = lnPhi
                    Case "LNFUGACITY" : values(i) = lnPhi + Math.Log(Math.Max(x(i), 1.0E-300) * phase.Pressure)
                    Case "LNACTIVITYCOEFF" : values(i) = 0
                End Select
            Next
            phase.Store(propertyId, values)
        End Sub
    End Class
End Namespace

Namespace ThContainersLib
    Public Enum tagPhaseTypeEnum
        xptFeed = 0
        xptVapour = 1
        xptLiquid = 2
    End Enum
    Public Interface ICompoundCollectionSetup
        Property InteractionParameters As Object
    End Interface
    Public Interface IRegisterableObject
        Sub RegisterProperties(ByVal registry As ThPropertyManagerLib.COTHPropertyEnumerationRegistry)
    End Interface
    Public Interface IPhaseCollection
        Sub Finalize(ByVal compounds As COTHCompoundCollection, ByVal nPhases As Integer, ByVal nFeeds As Integer)
    End Interface
    Public Interface ICompoundInitFromHypDB
        Sub Init(ByVal databasePath As String, ByVal idNumber As Object)
    End Interface
    Public Interface IEnumeratedPropertyContainer
        Function GetPropertyValue(ByVal propertyId As Integer) As Object
    End Interface
    Public Class COTHCompoundCollection
        Implements ICompoundCollectionSetup
        Private ReadOnly m_list As New List(Of COTHCompound)
        Public Property InteractionParameters As Object Implements ICompoundCollectionSetup.InteractionParameters
        Public Sub Reset()
            m_list.Clear()
        End Sub
        Public Sub AddCompound(ByVal compound As ICompoundInitFromHypDB)
            m_list.Add(CType(compound, COTHCompound))
        End Sub
        Friend Function Item(ByVal i As Integer) As COTHCompound
            Return m_list(i)
        End Function
    End Class
    ''' <summary>A compound's critical constants, from the database line with its HYSYS id.</summary>
    Public Class COTHCompound
        Implements ICompoundInitFromHypDB
        Private m_tc, m_pc, m_omega As Double
        Public Sub Init(ByVal databasePath As String, ByVal idNumber As Object) Implements ICompoundInitFromHypDB.Init
            For Each line In IO.File.ReadAllLines(IO.Path.Combine(databasePath, "compounds.txt"))
                Dim f = line.Split(","c)
                If f(0) = CStr(idNumber) Then
                    Dim inv = Globalization.CultureInfo.InvariantCulture
                    m_tc = Double.Parse(f(2), inv) : m_pc = Double.Parse(f(3), inv) : m_omega = Double.Parse(f(4), inv)
                    Exit Sub
                End If
            Next
            Throw New ArgumentException("Compound " & CStr(idNumber) & " is not in the database")
        End Sub
        ''' <summary>Wilson vapour pressure in kPa at T in K.</summary>
        Friend Function Psat(ByVal T As Double) As Double
            Return m_pc * Math.Exp(5.373 * (1 + m_omega) * (1 - m_tc / T))
        End Function
    End Class
    Public Class COTHPhaseCollection
        Implements IRegisterableObject, IPhaseCollection
        Private ReadOnly m_phases As New List(Of COTHPhase)
        Public Sub RegisterProperties(ByVal registry As ThPropertyManagerLib.COTHPropertyEnumerationRegistry) Implements IRegisterableObject.RegisterProperties
        End Sub
        Private Sub FinalizeCollection(ByVal compounds As COTHCompoundCollection, ByVal nPhases As Integer, ByVal nFeeds As Integer) Implements IPhaseCollection.Finalize
            m_phases.Clear()
            For i = 1 To nPhases
                m_phases.Add(New COTHPhase)
            Next
        End Sub
        ''' <summary>The index-th phase of the given type, or Nothing.</summary>
        Public Function LocatePhase(ByVal phaseType As Integer, ByVal index As Integer) As COTHPhase
            Dim found = m_phases.FindAll(Function(p) p.PhaseType = phaseType)
            Return If(index < found.Count, found(index), Nothing)
        End Function
    End Class
    Public Class COTHPhase
        Implements IRegisterableObject, IEnumeratedPropertyContainer
        Private ReadOnly m_values As New Dictionary(Of Integer, Double())
        Public Property PhaseType As tagPhaseTypeEnum
        Public Property Temperature As Double
        Public Property Pressure As Double
        Public Property MolarComposition As ThPropertyManagerLib.IRealArrayDisp
        Public Sub RegisterProperties(ByVal registry As ThPropertyManagerLib.COTHPropertyEnumerationRegistry) Implements IRegisterableObject.RegisterProperties
        End Sub
        Public Sub ResetProperties(ByVal settings As Integer)
            m_values.Clear()
        End Sub
        Friend Sub Store(ByVal id As Integer, ByVal values As Double())
            m_values(id) = values
        End Sub
        Public Function GetPropertyValue(ByVal propertyId As Integer) As Object Implements IEnumeratedPropertyContainer.GetPropertyValue
            Dim a As New ThUtilityLib.COTHRealArray
            Dim v = m_values(propertyId)
            a.Size = v.Length
            For i = 0 To v.Length - 1
                a(i) = v(i)
            Next
            Return a
        End Function
    End Class
End Namespace

Namespace ThFlashManagerLib
    ''' <summary>Flashes stay with the host; the manager only keeps its property manager.</summary>
    Public Class COTHFlashManager
        Private m_pm As ThPropertyManagerLib.COTHPropertyManager
        Public Sub Initialize(ByVal propertyManager As ThPropertyManagerLib.COTHPropertyManager)
            m_pm = propertyManager
        End Sub
    End Class
End Namespace

Namespace THIPMANAGERLib
    ''' <summary>Ideal models need no interaction parameters: there is nothing to create or load.</summary>
    Public Class COTHIPManager
        Private m_pm As ThPropertyManagerLib.COTHPropertyManager
        Public Sub SetPropertyManager(ByVal propertyManager As ThPropertyManagerLib.COTHPropertyManager)
            m_pm = propertyManager
        End Sub
        Public Sub CreateIPs(ByVal compounds As ThContainersLib.COTHCompoundCollection, ByVal databasePath As String)
        End Sub
        Public Sub LoadIPObjects(ByVal compounds As ThContainersLib.COTHCompoundCollection)
        End Sub
    End Class
End Namespace

Namespace ThUtilityLib
    Public Class COTHRealArray
        Implements ThPropertyManagerLib.IRealArrayDisp
        Private m_values As Double() = {}
        Public Property Size As Integer Implements ThPropertyManagerLib.IRealArrayDisp.Size
            Get
                Return m_values.Length
            End Get
            Set(ByVal value As Integer)
                ReDim Preserve m_values(value - 1)
            End Set
        End Property
        Default Public Property Item(ByVal index As Integer) As Double Implements ThPropertyManagerLib.IRealArrayDisp.Item
            Get
                Return m_values(index)
            End Get
            Set(ByVal value As Double)
                m_values(index) = value
            End Set
        End Property
    End Class
End Namespace

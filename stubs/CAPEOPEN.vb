' Stand-in for the CAPE-OPEN type library: the interfaces and enums that src implements and calls,
' with the signatures src uses. Interfaces only; no behaviour.
Namespace CAPEOPEN
    Public Interface ICapeThermoMaterialObject
        ReadOnly Property ComponentIds As Object
        ReadOnly Property PhaseIds As Object
        Sub CalcEquilibrium(ByVal flashType As String, ByVal props As Object)
        Sub CalcProp(ByVal props As Object, ByVal phases As Object, ByVal calcType As String)
        Function CreateMaterialObject() As Object
        Function Duplicate() As Object
        Function GetIndependentVar(ByVal indVars As Object) As Object
        Sub SetIndependentVar(ByVal indVars As Object, ByVal values As Object)
        Sub RemoveResults(ByVal props As Object)
        Function ValidityCheck(ByVal props As Object) As Object
        Function GetUniversalConstant(ByVal props As Object) As Object
        Function GetNumComponents() As Integer
        Function GetPropList() As Object
        Function GetComponentConstant(ByVal props As Object, ByVal compIds As Object) As Object
        Function GetProp(ByVal [property] As String, ByVal phase As String, ByVal compIds As Object, ByVal calcType As String, ByVal basis As String) As Object
        Function PropCheck(ByVal props As Object) As Object
        Sub SetProp(ByVal [property] As String, ByVal phase As String, ByVal compIds As Object, ByVal calcType As String, ByVal basis As String, ByVal values As Object)
        Function AvailableProps() As Object
    End Interface
    Public Interface ICapeIdentification
        Property ComponentName As String
        Property ComponentDescription As String
    End Interface
    Public Interface ICapeThermoMaterialTemplate
        Function CreateMaterialObject() As Object
        Sub SetProp(ByVal [property] As String, ByVal values As Object)
    End Interface
    ''' <summary>The simulation context through which a unit asks for material templates.</summary>
    Public Interface ICapeMaterialTemplateSystem
        ReadOnly Property MaterialTemplates As Object
        Function CreateMaterialTemplate(ByVal materialTemplateName As String) As Object
    End Interface
    Public Interface ICapeParametersHolder
        ReadOnly Property parameters As Object
    End Interface
    Public Interface ICapeUnit
        Inherits ICapeParametersHolder
        ReadOnly Property ports As Object
        ReadOnly Property ValStatus As CapeValidationStatus
        Sub calculate()
        Sub initialize()
        Sub terminate()
        Function validate(ByRef message As String) As Boolean
    End Interface
    Public Interface ICapeUtilities
        Inherits ICapeParametersHolder
        WriteOnly Property simulationContext As Object
        Sub initialize()
        Sub terminate()
        Function edit() As Integer
    End Interface
    Public Interface ICapeUnitReport
        ReadOnly Property reports As Object
        Property selectedReport As String
        Sub ProduceReport(ByRef message As String)
    End Interface
    ''' <summary>Ports and parameters collections: 1-based index or name.</summary>
    Public Interface ICapeCollection
        Function Item(ByVal index As Object) As Object
        Function Count() As Integer
    End Interface
    Public Interface ICapeUnitPort
        ReadOnly Property connectedObject As Object
        ReadOnly Property direction As CapePortDirection
        ReadOnly Property portType As CapePortType
        Sub Connect(ByVal objectToConnect As Object)
        Sub Disconnect()
    End Interface
    ''' <summary>
    ''' Unlike the CAPE-OPEN ICapeParameter, this stub has no ValStatus property.
    ''' </summary>
    Public Interface ICapeParameter
        Property value As Object
        ReadOnly Property Specification As Object
        ReadOnly Property Mode As CapeParamMode
        Function Validate(ByRef message As String) As Boolean
        Sub Reset()
    End Interface
    ''' <summary>
    ''' The CAPE-OPEN parameter spec also has Dimensionality, which this stub leaves out.
    ''' </summary>
    Public Interface ICapeParameterSpec
        ReadOnly Property Type As CapeParamType
    End Interface
    ''' <summary>
    ''' The CAPE-OPEN real parameter spec also offers DefaultValue and Validate; this stub has only
    ''' the bounds.
    ''' </summary>
    Public Interface ICapeRealParameterSpec
        ReadOnly Property LowerBound As Double
        ReadOnly Property UpperBound As Double
    End Interface
    ''' <summary>
    ''' The CAPE-OPEN array parameter spec also has NumDimensions, ItemsSpecifications and Validate;
    ''' this stub has only Size.
    ''' </summary>
    Public Interface ICapeArrayParameterSpec
        ReadOnly Property Size As Object
    End Interface
    ''' <summary>
    ''' The CAPE-OPEN option parameter spec also has DefaultValue, RestrictedToList and Validate;
    ''' this stub has only OptionList.
    ''' </summary>
    Public Interface ICapeOptionParameterSpec
        ReadOnly Property OptionList As Object
    End Interface
    Public Enum CapeParamMode
        CAPE_INPUT = 0
        CAPE_OUTPUT = 1
        CAPE_INPUT_OUTPUT = 2
    End Enum
    Public Interface ECapeRoot
        ReadOnly Property name As String
    End Interface
    Public Interface ECapeUser
        ReadOnly Property code As Integer
        ReadOnly Property description As String
        ReadOnly Property interfaceName As String
        ReadOnly Property moreInfo As String
        ReadOnly Property operation As String
        ReadOnly Property scope As String
    End Interface
    Public Interface ECapeUnknown : End Interface
    Public Interface ECapeImplementation : End Interface
    Public Interface ECapeNoImpl : End Interface
    Public Interface ECapeLimitedImpl : End Interface
    Public Interface ECapeData : End Interface
    Public Interface ECapeLicenceError : End Interface
    Public Interface ECapeBadArgument
        ReadOnly Property position As Short
    End Interface
    Public Interface ECapeInvalidArgument : End Interface
    Public Interface ECapeComputation : End Interface
    Public Interface ECapeFailedInitialisation : End Interface
    Public Interface ECapeSolvingError : End Interface
    Public Interface ECapeInvalidOperation : End Interface
    Public Interface ECapeBadInvOrder
        ReadOnly Property requestedOperation As String
    End Interface
    Public Interface ECapePersistence : End Interface
    Public Interface ECapeIllegalAccess : End Interface
    Public Interface ECapePersistenceSystemError : End Interface
    Public Interface ECapePersistenceNotFound
        ReadOnly Property itemName As String
    End Interface
    ''' <summary>
    ''' This stub lists only some of the CAPE-OPEN error HRESULTs; the CAPE-OPEN enumeration also
    ''' has codes for the other error interfaces.
    ''' </summary>
    Public Enum eCapeErrorInterfaceHR_tag
        ECapeUnknownHR = &H80040501
        ECapeLicenceErrorHR = &H80040503
        ECapeInvalidArgumentHR = &H80040506
        ECapeNoImplHR = &H80040509
        ECapeLimitedImplHR = &H8004050A
        ECapeSolvingErrorHR = &H80040510
        ECapeBadInvOrderHR = &H80040511
    End Enum
    Public Enum CapePortDirection
        CAPE_INLET = 0
        CAPE_OUTLET = 1
        CAPE_INLET_OUTLET = 2
    End Enum
    Public Enum CapePortType
        CAPE_MATERIAL = 0
        CAPE_ENERGY = 1
        CAPE_INFORMATION = 2
        CAPE_ANY = 3
    End Enum
    Public Enum CapeValidationStatus
        CAPE_NOT_VALIDATED = 0
        CAPE_INVALID = 1
        CAPE_VALID = 2
    End Enum
    Public Enum CapeParamType
        CAPE_REAL = 0
        CAPE_INT = 1
        CAPE_OPTION = 2
        CAPE_BOOLEAN = 3
        CAPE_ARRAY = 4
    End Enum
    Public Enum eCapeParamType
        CAPE_REAL = 0
        CAPE_INT = 1
        CAPE_OPTION = 2
        CAPE_BOOLEAN = 3
        CAPE_ARRAY = 4
    End Enum
End Namespace

''' <summary>
''' Holds a material's component IDs and names, phase IDs, pure-component constant tables, and a
''' table of property values indexed by phase row and property column, with property names kept
''' alongside. The count properties drive the arrays. Setting numPhases or numProps, or a new
''' property added by SetProp, resizes m_PropsNames and m_PropsValues through upBoundVar, so both
''' keep at least one slot. GetProp and SetProp find a property and a phase by linear name search
''' before reading or writing a cell, and raise numbered errors for unknown names or rejected
''' qualifiers. GetComponentConstant answers lookups from the separate constant tables. Duplicate
''' builds a new instance by calling the setters in an order that the resizing depends on.
''' </summary>
Friend Class ExtnMaterialClass


    Private m_numComponents As Integer 'number of components
    Private m_numPhases As Integer 'number of phases
    Private m_numProps As Integer 'number of supported properities
    Private m_componentIDs As Object ' array as variant of strings - componantIDs
    Private m_componentNames As Object 'array as variant of strings - componentNames
    Private m_phaseIDs As Object ' array as variant of strings - phaseIDs
    Private m_PropsNames() As String 'array as variant of strings - property names
    ''' <summary>
    ''' Its first dimension is kept at upBoundVar(m_numPhases) and its second at
    ''' upBoundVar(m_numProps), matching m_PropsNames. The resizing code relies on the first
    ''' dimension always matching the current phase count, because ReDim Preserve may change only
    ''' the last dimension.
    ''' </summary>
    Private m_PropsValues(,) As Object 'two dimensional array of values (phases then properties values)

    'Names of pure component constants (LIKE AMW for example)
    Private m_pureCompConstants As Object
    ''' <summary>
    ''' Entry k of this list names row k of the two-dimensional m_pureCompConstants, whose row 0
    ''' holds the component IDs that lookups match against.
    ''' </summary>
    Private m_pureCompConstantNames As Object

    '-------------------------------------------------------------------------------
    'SIMPLE STATES INITIALISTAION
    '-------------------------------------------------------------------------------
    Private Sub Class_Initialize_Renamed()
        m_numPhases = 0
        m_numProps = 0
        m_numComponents = 0
        ' Zero counts still get one-element arrays, matching upBoundVar(0) = 0, so the first
        ' resize finds the shape the setters expect.
        ReDim m_PropsNames(0)
        ReDim m_PropsValues(0, 0)
    End Sub

    Public Sub New()
        MyBase.New()
        Class_Initialize_Renamed()
    End Sub

    '-------------------------------------------------------------------------------
    '-------------------------------------------------------------------------------
    Public Function upBoundVar(ByRef num As Integer) As Integer
        ' Turns a count into the upper bound of a zero-based array, clamped so that a count of 0
        ' still gives a one-slot array: 3 gives 2, while 1 and 0 both give 0.
        upBoundVar = num - 1
        If upBoundVar = -1 Then upBoundVar = 0
    End Function

    '-------------------------------------------------------------------------------
    '-------------------------------------------------------------------------------
    Friend Sub CopyProps(ByRef PropNames As Object, ByRef PropValues As Object)
        Dim i As Integer
        Dim j As Integer
        ' Names and values are copied into the same indices they have in the source, with no
        ' resizing. The caller must first size this instance through numPhases and numProps, as
        ' Duplicate does, or the out-of-range indices raise an error.
        For i = LBound(PropNames) To UBound(PropNames)
            m_PropsNames(i) = CStr(PropNames(i))
        Next
        For i = LBound(PropValues, 1) To UBound(PropValues, 1)
            For j = LBound(PropValues, 2) To UBound(PropValues, 2)
                m_PropsValues(i, j) = PropValues(i, j)
            Next
        Next
    End Sub

    Public Property numComponents() As Integer
        Get
            numComponents = m_numComponents
        End Get
        Set(ByVal Value As Integer)
            m_numComponents = Value
        End Set
    End Property

    Public Property numPhases() As Integer
        Get
            numPhases = m_numPhases
        End Get
        Set(ByVal Value As Integer)
            m_numPhases = Value
            ' Resizes the value table to the new phase count and keeps the current property count.
            ' ReDim Preserve changes only the last dimension, so the kept rows are copied over.
            Dim oldValues(,) As Object = m_PropsValues
            Dim i As Integer, j As Integer
            ReDim m_PropsValues(upBoundVar(m_numPhases), upBoundVar(m_numProps))
            ' Columns are copied up to the new column bound, which equals the old one because the
            ' property count is unchanged here. Example: going from 2 to 3 phases with 4
            ' properties copies rows 0 and 1 into the new 3 by 4 table and leaves row 2 as
            ' Nothing.
            For i = 0 To Math.Min(UBound(oldValues, 1), UBound(m_PropsValues, 1))
                For j = 0 To UBound(m_PropsValues, 2)
                    m_PropsValues(i, j) = oldValues(i, j)
                Next
            Next
        End Set
    End Property

    Public Property numProps() As Integer
        Get
            numProps = m_numProps
        End Get
        Set(ByVal Value As Integer)
            m_numProps = Value
            ' Only the last dimension of the value table changes, so Preserve is allowed and
            ' existing values keep their row and column. Shrinking drops the trailing names and
            ' property columns.
            ReDim Preserve m_PropsNames(upBoundVar(m_numProps))
            ReDim Preserve m_PropsValues(upBoundVar(m_numPhases), upBoundVar(m_numProps))
        End Set
    End Property

    Public Property componentIds() As Object
        Get
            componentIds = m_componentIDs
        End Get
        Set(ByVal Value As Object)
            m_componentIDs = Value
        End Set
    End Property

    Public Property componentNames() As Object
        Get
            componentNames = m_componentNames
        End Get
        Set(ByVal Value As Object)
            m_componentNames = Value
        End Set
    End Property

    Public Property phaseIDs() As Object
        Get
            phaseIDs = m_phaseIDs
        End Get
        Set(ByVal Value As Object)
            m_phaseIDs = Value
        End Set
    End Property

    '-------------------------------------------------------------------------------
    'used when non of the standard property list is supported
    '-------------------------------------------------------------------------------
    Public Property propIDs() As Object
        Get
            ' Returns the internal names array itself, which has one slot even when there are no
            ' properties.
            propIDs = m_PropsNames
        End Get
        Set(ByVal Value As Object)
            Dim lngLowerBound As Integer
            Dim lngUpperBound As Integer
            Dim i As Integer
            ' CheckSAFEARRAY fills in the lower and upper bounds; its result is not used here.
            CheckSAFEARRAY(Value, 8200, lngLowerBound, lngUpperBound)
            ' A zero-based array gives ub+1 names stored at the same indices. Any other lower
            ' bound is treated as one-based, so bounds 1 to 3 give 3 names stored at 0 to 2.
            ' Setting numProps also resizes the value table.
            If lngLowerBound = 0 Then
                numProps = lngUpperBound + 1
            Else
                numProps = lngUpperBound
            End If
            For i = lngLowerBound To lngUpperBound
                If lngLowerBound = 0 Then
                    m_PropsNames(i) = Value(i)
                Else
                    m_PropsNames(i - 1) = Value(i)
                End If
            Next
        End Set
    End Property

    Public Property pureCompConstants() As Object
        Get
            pureCompConstants = m_pureCompConstants
        End Get
        Set(ByVal Value As Object)
            m_pureCompConstants = Value
        End Set
    End Property

    Public Property pureCompConstantNames() As Object
        Get
            pureCompConstantNames = m_pureCompConstantNames
        End Get
        Set(ByVal Value As Object)
            m_pureCompConstantNames = Value
        End Set
    End Property

    '-------------------------------------------------------------------------------
    'used to duplicate state
    '-------------------------------------------------------------------------------
    Public Function Duplicate() As Object
        Dim mat As New ExtnMaterialClass
        With mat
            .numComponents = m_numComponents
            ' numPhases must be set before numProps, and both before CopyProps, because each
            ' setter resizes the new instance's tables and CopyProps writes by index without
            ' resizing.
            .numPhases = m_numPhases
            .numProps = m_numProps
            ' These are passed on as the same object references, so an array held in them is
            ' shared between the copy and this instance.
            .componentIds = m_componentIDs
            .componentNames = m_componentNames
            .phaseIDs = m_phaseIDs
            .pureCompConstants = m_pureCompConstants
            .pureCompConstantNames = m_pureCompConstantNames
            ' Names and values are copied only when CheckVARIANT accepts m_PropsNames; otherwise
            ' the copy keeps its freshly sized, empty tables.
            If CheckVARIANT(m_PropsNames) Then
                .CopyProps(m_PropsNames, m_PropsValues)
            End If
        End With
        Duplicate = mat
    End Function

    '-------------------------------------------------------------------------------
    'should be used just to return a single constant property
    'useful like data retrieval methods creating an ICapeCollection in CAPE-OPEN
    '-------------------------------------------------------------------------------
    Public Function GetComponentConstant(ByVal props As Object, ByVal compIds As Object) As Object
        ' Builds a table with one row per requested property and one column per requested
        ' component. Example: names (id, mw) and constant rows (A, B) and (18, 44). Requesting
        ' props (mw) with compIds (B) finds name index 1 and column 1, so the result holds 44 at
        ' (0, 0).
        Dim compLB As Integer
        Dim compUB As Integer
        Dim propsLB As Integer
        Dim propsUB As Integer
        Dim compIdsOK As Boolean
        Dim propsOK As Boolean
        Dim i As Integer
        Dim j As Integer
        Dim m As Integer
        Dim n As Integer
        Dim FoundProp As Boolean
        Dim FoundComp As Boolean
        Dim aConstPosition As Integer
        Dim aCompPosition As Integer
        Dim returnArray(,) As Object

        compIdsOK = CheckSAFEARRAY(compIds, 8200, compLB, compUB)
        propsOK = CheckSAFEARRAY(props, 8200, propsLB, propsUB)

        If Not (compIdsOK = False Or propsOK = False) Then
            ' The result is sized from the input upper bounds. Any missing property or component
            ' raises an error, so m and n always equal i and aCompPosition, and each result sits
            ' at the same indices as its inputs.
            ReDim returnArray(propsUB, compUB)
            m = propsLB
            For i = propsLB To propsUB
                ' Each property starts its row at the first column and is looked up afresh.
                n = compLB
                FoundProp = False
                For aConstPosition = LBound(pureCompConstantNames) To UBound(pureCompConstantNames)
                    If props(i) = pureCompConstantNames(aConstPosition) Then
                        FoundProp = True
                        For aCompPosition = compLB To compUB
                            FoundComp = False
                            For j = LBound(pureCompConstants, 2) To UBound(pureCompConstants, 2)
                                If pureCompConstants(0, j) = compIds(aCompPosition) Then
                                    FoundComp = True
                                    returnArray(m, n) = pureCompConstants(aConstPosition, j)
                                    n = n + 1
                                    Exit For
                                End If
                            Next
                            ' The first missing component or property abandons the whole result
                            ' and raises error 101; no partial table is returned.
                            If Not FoundComp Then GoTo ErrorAlias
                        Next
                        m = m + 1
                        Exit For
                    End If
                Next
                If Not FoundProp Then GoTo ErrorAlias
            Next
            GetComponentConstant = returnArray
        Else
            ' Raised when either input fails CheckSAFEARRAY, before any lookup is made.
            Err.Number = 100
            Err.Description = "ERROR_CATCH_ERRORINARGUMENTS"
            Err.Source = Nothing
            Err.Raise(100)
        End If
        Exit Function
ErrorAlias:
        Err.Number = 101
        Err.Description = "ERROR_CATCH_PROPERTYDOESNOTEXIST"
        Err.Source = Nothing
        Err.Raise(101)
    End Function

    '-------------------------------------------------------------------------------
    '-------------------------------------------------------------------------------
    Public Function GetProp(ByVal property_Renamed As String, ByVal phase As String, ByVal compIds As Object, ByVal calcType As String, ByVal basis As String) As Object
        Dim i As Integer
        Dim propPosition As Integer
        Dim phasePosition As Integer
        Dim propValue As Object
        propValue = Nothing
        ' Requests for pure or mass-based values are rejected with error 102 before any lookup;
        ' compIds plays no part in reading.
        If Not (CStr(calcType) = "Pure" Or CStr(basis) = "mass") Then
            propPosition = -1 'init - 'not found'
            ' Searches only the first m_numProps names, and the first match wins, so the
            ' placeholder slot kept when there are no properties is never matched.
            For i = 0 To m_numProps - 1
                If m_PropsNames(i) = property_Renamed Then
                    propPosition = i
                    Exit For
                End If
            Next
            ' The property is checked before the phase, so a request naming neither reports the
            ' missing property with error 100.
            If propPosition <> -1 Then 'well found - otherwise nothing
                phasePosition = -1
                For i = 0 To m_numPhases - 1
                    If m_phaseIDs(i) = phase Then
                        phasePosition = i
                        Exit For
                    End If
                Next
                If phasePosition <> -1 Then
                    ' A cell never written by SetProp returns Nothing. Values stored with
                    ' component IDs sit under the name with COMPBASED appended, and are found here
                    ' only when that suffixed name is passed.
                    propValue = m_PropsValues(phasePosition, propPosition)
                Else
                    GoTo ErrorHandlePhaseDoesNotExists
                End If
            Else
                GoTo ErrorHandlePropertyDoesNotExists
            End If
        Else 'this front will fully know to do recognition of states
            GoTo ErrorHandlePropertyNotSupportWantedQualifier
        End If
        GetProp = propValue
        Exit Function
ErrorHandlePropertyDoesNotExists:
        Err.Description = "ERROR_CATCH_PROPERTYDOESNOTEXIST"
        Err.Source = Nothing
        Err.Raise(100)
        Exit Function
ErrorHandlePhaseDoesNotExists:
        Err.Description = "ERROR_CATCH_PHASEDOESNOTEXIST"
        Err.Source = Nothing
        Err.Raise(101)
        Exit Function
ErrorHandlePropertyNotSupportWantedQualifier:
        Err.Description = "ERROR_CATCH_WRONG_QUALIFIERS"
        Err.Source = Nothing
        Err.Raise(102)
    End Function

    '-------------------------------------------------------------------------------
    '-------------------------------------------------------------------------------
    Public Sub SetProp(ByVal property_Renamed As String, ByVal phase As String, ByVal compIds As Object, ByVal calcType As String, ByVal basis As String, ByVal values As Object)
        Dim propPosition As Integer
        Dim phasePosition As Integer
        Dim i As Integer
        Dim found As Boolean
        ' Same qualifier rule as GetProp, but raised here as error 101.
        If Not (CStr(calcType) = "Pure" Or CStr(basis) = "mass") Then
            ' Any compIds of another VarType makes the value component-based. Its name gains the
            ' COMPBASED suffix, and compIds must list the stored component IDs in the same order;
            ' they are checked element by element over m_numComponents, and the first mismatch
            ' raises error 102.
            If VarType(compIds) <> vbNull Then 'can happen if there is only one component in overall composition
                property_Renamed = property_Renamed & "COMPBASED"
                For i = 0 To m_numComponents - 1
                    If m_componentIDs(i) <> compIds(i) Then GoTo ErrorHandleComp
                Next
            End If
            found = False
            propPosition = -1
            For i = 0 To m_numProps - 1
                If m_PropsNames(i) = property_Renamed Then
                    found = True
                    propPosition = i
                    Exit For
                End If
            Next
            phasePosition = -1
            For i = 0 To m_numPhases - 1
                If m_phaseIDs(i) = phase Then
                    phasePosition = i
                    Exit For
                End If
            Next
            ' The phase must already exist, even for a new property; an unknown phase raises error
            ' 100 and leaves the tables unchanged.
            If phasePosition <> -1 Then
                If found Then
                    m_PropsValues(phasePosition, propPosition) = values
                Else 'add the property
                    ' Adds a column while the first dimension stays at upBoundVar(m_numPhases), so
                    ' Preserve is allowed. Only the given phase's cell is filled; the other phases
                    ' stay Nothing. Going from 0 properties to 1 gives upBoundVar(1) = 0, so the
                    ' existing single slot is reused without growing.
                    m_numProps = m_numProps + 1
                    ReDim Preserve m_PropsNames(upBoundVar(m_numProps))
                    ReDim Preserve m_PropsValues(upBoundVar(m_numPhases), upBoundVar(m_numProps))
                    m_PropsNames(m_numProps - 1) = property_Renamed
                    m_PropsValues(phasePosition, m_numProps - 1) = values
                End If
            Else
                Err.Number = 100
                Err.Description = "ERROR_CATCH_PHASEDOESNOTEXIST"
                Err.Source = Nothing
                Err.Raise(100)
            End If
        Else
            Err.Number = 101
            Err.Description = "ERROR_CATCH_PROPERTYCANNOTBESET"
            Err.Source = Nothing
            Err.Raise(101)
        End If
        Exit Sub
ErrorHandleComp:
        Err.Number = 102
        Err.Description = "ERROR_CATCH_WRONGCOMPONENTS"
        Err.Source = Nothing
        Err.Raise(102)

    End Sub

End Class

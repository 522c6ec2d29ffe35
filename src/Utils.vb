''' <summary>
''' Helpers shared by the whole project: messages and errors, VB arrays held in Object, comparisons,
''' the registry, the DLL folder and the dialog's keys.
''' </summary>
Module Utils

    Public Enum FormShowStyle
        Modeless = 0
        Modal = 1
    End Enum

    '-------------------------------------------------------------------------------
    'messages and errors
    '-------------------------------------------------------------------------------
    ''' <summary>
    ''' Shows the message and the current error, if any; it does not raise. source is a routine
    ''' name or a title.
    ''' </summary>
    Public Sub popUpError(ByVal errNo As Integer, ByVal msg As Object, Optional ByVal source As Object = Nothing)
        Dim text As String = variantToStrAlways(msg)
        If Err.Number <> 0 Then text = text & vbCrLf & "(" & Err.Number & ") " & Err.Description
        MsgBox(text, MsgBoxStyle.Exclamation, variantToStrAlways(IIf(IsNothing(source), "CAPE-OPEN Unit socket", source)) & " " & errNo)
    End Sub

    ''' <summary>Raises the current error again, with msg before its description.</summary>
    Public Sub forwardError(ByRef msg As String)
        Dim number As Integer = Err.Number, source As String = Err.Source, description As String = Err.Description
        Err.Raise(number, source, msg & description)
    End Sub

    Public Sub raiseError(ByVal code As Integer, ByVal description As String, Optional ByVal source As Object = Nothing)
        Err.Raise(code, IIf(IsNothing(source), "ActiveXtender", source), description)
    End Sub

    Public Sub logVar(ByVal msg As String, Optional ByVal x As Object = Nothing)
        Debug.WriteLine(msg & IIf(IsNothing(x), "", " " & variantToStrAlways(x)))
    End Sub

    Public Sub logTMP(ByVal msg As String)
        Debug.WriteLine(msg)
    End Sub

    '-------------------------------------------------------------------------------
    'arrays held in Object
    '-------------------------------------------------------------------------------
    ''' <summary>A scalar becomes a one-element array of its own type; arrays and Nothing pass.</summary>
    Public Function SASetProp(ByVal v As Object) As Object
        If IsNothing(v) OrElse IsArray(v) Then Return v
        Dim a As Array = Array.CreateInstance(v.GetType(), 1)
        a.SetValue(v, 0)
        Return a
    End Function

    ''' <summary>The first element of an array; a scalar is returned as it is.</summary>
    Public Function SAGetProp(ByVal v As Object) As Object
        If IsArray(v) Then Return v(LBound(v))
        Return v
    End Function

    ''' <summary>The values of constant propIndex from a result laid out constant by constant.</summary>
    Public Function SAGetConstProp(ByVal flat As Object, ByVal nComps As Integer, ByVal propIndex As Integer) As Object
        Dim slice(nComps - 1) As Object
        For j As Integer = 0 To nComps - 1
            slice(j) = flat(LBound(flat) + propIndex * nComps + j)
        Next
        Return slice
    End Function

    Public Function varLength(ByVal v As Object, Optional ByVal x As Object = Nothing) As Integer
        If Not IsArray(v) Then Return 0
        Return UBound(v) - LBound(v) + 1
    End Function

    Public Function safeUBound(ByVal v As Object, Optional ByVal x As Object = Nothing) As Integer
        If Not IsArray(v) Then Return -1
        Return UBound(v)
    End Function

    Public Function isArray_Renamed(ByVal v As Object) As Boolean
        Return IsArray(v)
    End Function

    ''' <summary>Appends item and keeps the element type; a list that is Nothing becomes a new
    ''' 0-based array of the item's type.</summary>
    Public Sub addToVariant(ByRef list As Object, ByVal item As Object)
        Dim n As Integer = varLength(list)
        Dim a As Array = Array.CreateInstance(If(IsArray(list), list.GetType().GetElementType(), If(IsNothing(item), GetType(Object), item.GetType())), n + 1)
        For i As Integer = 0 To n - 1
            a.SetValue(list(LBound(list) + i), i)
        Next
        a.SetValue(item, n)
        list = a
    End Sub

    Public Sub removeIfExisting(ByRef list As Object, ByVal item As Object)
        If contains(list, item) Then removeFromVariant(list, item)
    End Sub

    ''' <summary>Removes the first occurrence of item and keeps the element type, as addToVariant
    ''' does; an absent item raises error 9.</summary>
    Public Sub removeFromVariant(ByRef list As Object, ByVal item As Object)
        Dim pos As Integer = findPosition(list, item)
        If pos < 0 Then Err.Raise(9, "removeFromVariant", "Item not in the list")
        Dim a As Array = Array.CreateInstance(list.GetType().GetElementType(), varLength(list) - 1), k As Integer = 0
        For i As Integer = LBound(list) To UBound(list)
            If i <> pos Then a.SetValue(list(i), k) : k += 1
        Next
        list = a
    End Sub

    ''' <summary>The index of item, or -1. Strings compare without case.</summary>
    Public Function findPosition(ByVal list As Object, ByVal item As Object) As Integer
        If Not IsArray(list) Then Return -1
        For i As Integer = LBound(list) To UBound(list)
            If TypeOf list(i) Is String OrElse TypeOf item Is String Then
                If COIdentifiers.sameId(list(i), item) Then Return i
            ElseIf equalVariants(list(i), item) Then
                Return i
            End If
        Next
        Return -1
    End Function

    Public Function contains(ByVal list As Object, ByVal item As Object) As Boolean
        Return findPosition(list, item) >= 0
    End Function

    Public Function containsString(ByVal s As Object, ByVal part As String) As Boolean
        Return InStr(1, variantToStrAlways(s), part, CompareMethod.Text) > 0
    End Function

    ''' <summary>Element by element for arrays; Nothing equals only Nothing.</summary>
    Public Function equalVariants(ByVal a As Object, ByVal b As Object) As Boolean
        If IsNothing(a) OrElse IsNothing(b) Then Return IsNothing(a) And IsNothing(b)
        If IsArray(a) <> IsArray(b) Then Return False
        If IsArray(a) Then
            If varLength(a) <> varLength(b) Then Return False
            For i As Integer = 0 To varLength(a) - 1
                If Not equalVariants(a(LBound(a) + i), b(LBound(b) + i)) Then Return False
            Next
            Return True
        End If
        On Error GoTo differ
        Return a = b
differ:
        Return False
    End Function

    ''' <summary>
    ''' Relative comparison within tolerance (default 1e-4); with isFraction True, values are
    ''' compared absolutely, since fractions near 0 have no useful relative error.
    ''' </summary>
    Public Function equalDoubleArrays(ByVal expected As Object, ByVal actual As Object, ByVal isFraction As Object, ByVal tolerance As Object) As Boolean
        Dim tol As Double = IIf(IsNothing(tolerance), 0.0001, tolerance)
        Dim e As Object = SASetProp(expected), a As Object = SASetProp(actual)
        If varLength(e) <> varLength(a) Then Return False
        For i As Integer = 0 To varLength(e) - 1
            Dim x As Double = e(LBound(e) + i), y As Double = a(LBound(a) + i)
            Dim scale As Double = IIf(Not IsNothing(isFraction) AndAlso isFraction, 1.0, Math.Abs(x))
            If Math.Abs(x - y) > tol * scale Then Return False
        Next
        Return True
    End Function

    Public Function RelErrorString(ByVal expected As Object, ByVal actual As Object) As String
        Dim e As Object = SASetProp(expected), a As Object = SASetProp(actual)
        Dim parts As New List(Of String)
        For i As Integer = 0 To Math.Min(varLength(e), varLength(a)) - 1
            Dim x As Double = e(LBound(e) + i), y As Double = a(LBound(a) + i)
            parts.Add(IIf(x = 0, CStr(y - x), CStr((y - x) / x)))
        Next
        Return "[" & String.Join(",", parts) & "]"
    End Function

    ''' <summary>Any value as text, arrays as [a,b]; it never raises.</summary>
    Public Function variantToStrAlways(ByVal v As Object, Optional ByVal a As Object = Nothing, Optional ByVal b As Boolean = False) As String
        On Error GoTo notText
        If IsNothing(v) Then Return "Nothing"
        If IsArray(v) Then
            Dim parts As New List(Of String)
            For Each x In v
                parts.Add(variantToStrAlways(x))
            Next
            Return "[" & String.Join(",", parts) & "]"
        End If
        Return CStr(v)
notText:
        Return "<" & TypeName(v) & ">"
    End Function

    Public Sub variantToCOTHArray(ByRef target As ThPropertyManagerLib.IRealArrayDisp, ByVal values As Object)
        target.Size = varLength(values)
        For i As Integer = 0 To target.Size - 1
            target(i) = values(LBound(values) + i)
        Next
    End Sub

    '-------------------------------------------------------------------------------
    'machine
    '-------------------------------------------------------------------------------
    ''' <summary>The registry value, or Nothing when the key or value is missing.</summary>
    Public Function regKeyGetString(ByVal keyPath As String, ByVal valueName As String, ByVal hive As Microsoft.Win32.RegistryHive) As Object
        Using key = Microsoft.Win32.RegistryKey.OpenBaseKey(hive, Microsoft.Win32.RegistryView.Default).OpenSubKey(keyPath)
            If key Is Nothing Then Return Nothing
            Return key.GetValue(valueName)
        End Using
    End Function

    ''' <summary>The folder of this DLL, with a trailing separator.</summary>
    Public Function getCurrentDLLPath() As String
        Return IO.Path.GetDirectoryName(GetType(Utils).Assembly.Location) & IO.Path.DirectorySeparatorChar
    End Function

    '-------------------------------------------------------------------------------
    'forms and keys
    '-------------------------------------------------------------------------------
    ''' <summary>Escape closes the form; the key is then handled.</summary>
    Public Function accelerators(ByVal frm As Form, ByRef KeyCode As Short, ByRef Shift As Short) As Boolean
        If KeyCode = Keys.Escape Then
            frm.Close()
            Return True
        End If
        Return False
    End Function

    ''' <summary>Editing keys typed on a grid act on the combo that edits it.</summary>
    Public Sub forwardKey(ByVal KeyCode As Short, ByVal target As ComboBox)
        Select Case KeyCode
            Case Keys.Back
                If Len(target.Text) > 0 Then target.Text = Left(target.Text, Len(target.Text) - 1)
            Case Keys.F2
                target.Focus()
        End Select
    End Sub

    ''' <summary>A character typed on a grid starts a new entry: the combo's text becomes that
    ''' character, and the keys that follow go to the combo and add to it.</summary>
    Public Sub forwardKeyAscii(ByVal ch As Char, ByVal target As ComboBox)
        If Char.IsControl(ch) Then Exit Sub
        target.Text = ch
        target.Focus()
        target.SelectionStart = Len(target.Text)
    End Sub

    Public Sub showUp(ByVal frm As Form, ByVal mode As FormShowStyle, ByVal flag As Boolean)
        If mode = FormShowStyle.Modal Then
            If Not frm.Visible Then frm.ShowDialog()
        Else
            frm.Show()
            frm.Activate()
        End If
    End Sub

    Public Function CheckSAFEARRAY(ByRef rgArray As Object, ByRef lngType As Integer, ByRef lngLowerBound As Integer, ByRef lngUpperBound As Integer, Optional ByRef lngSize As Object = Nothing) As Boolean
        Dim blnReturn As Boolean
        blnReturn = True
        ' The bounds are returned only when the type matches. Otherwise the caller's bound
        ' variables are left unchanged.
        If VarType(rgArray) <> lngType Then
            blnReturn = False
        Else
            lngLowerBound = LBound(rgArray)
            lngUpperBound = UBound(rgArray)
            If Not IsNothing(lngSize) Then
                ' With a size given, a zero-based array must span exactly lngSize elements. For
                ' example, size 3 needs bounds 0..2.
                If Not ((lngLowerBound = 0 And (lngUpperBound - lngLowerBound) = lngSize - 1) Or  'zero-based
                        (lngLowerBound = 1 And (lngUpperBound - lngLowerBound) = lngSize)) Then  'one-based
                    blnReturn = False
                End If
            Else
                If Not ((lngLowerBound = 0 Or lngLowerBound = 1) And (lngUpperBound >= lngUpperBound)) Then
                    blnReturn = False
                End If
            End If
        End If
        CheckSAFEARRAY = blnReturn
    End Function

    Public Function CheckVARIANT(ByRef var As Object) As Boolean
        ' The result is True only when LBound succeeds, which means var is an array. Any error
        ' gives False.
        On Error GoTo ErrorHandler
        CheckVARIANT = True
        LBound(var)
        Exit Function
ErrorHandler:     'not array
        CheckVARIANT = False
        Exit Function
    End Function
End Module

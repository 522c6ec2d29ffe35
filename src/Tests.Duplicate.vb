Imports CAPEOPEN

Partial Module Tests

    Private m_error As Object

    ''' <summary>A duplicate must hold the same overall state as its original.</summary>
    Sub testDup(ByRef mo As ICapeThermoMaterialObject)
        Dim dup As ICapeThermoMaterialObject = mo.Duplicate()
        Dim prop As Object
        For Each prop In New String() {PpTEMPERATURE, PpPRESSURE, PpFRACTION}
            ' equalVariants compares arrays element by element, so fractions must match in count
            ' and every value; popUpError does not raise, so later properties are still checked.
            If Not equalVariants(GetPropAuto(mo, prop, phOVERALL), GetPropAuto(dup, prop, phOVERALL)) Then
                popUpError(100, "Duplicate differs in " & prop, "testDup")
            End If
        Next
    End Sub

End Module

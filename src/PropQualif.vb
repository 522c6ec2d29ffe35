''' <summary>The qualifiers of one property request: names, phases, calculation type, basis and ids.</summary>
Public Class PropQualif
    Public PropNames As Object
    Public phases As Object
    Public calcType As Object
    Public basis As Object
    Public compIds As Object
    Public isSetting As Boolean
    Friend COproperty_Renamed As COProperty
    ''' <summary>Every component id of the fluid, in fluid order.</summary>
    Public allCompids As Object

    ''' <summary>Position of the (first) requested id among all ids, or -1.</summary>
    Public Function getCompidPosition() As Short
        If IsNothing(compIds) Then Return -1
        Return findPosition(allCompids, SAGetProp(compIds))
    End Function
End Class

' Keeps material objects in a Visual Basic Collection, so indexes start at 1, and exposes it to
' For Each; Terminate ends every material, then releases the collection.
Option Explicit On

Friend Class COMaterials
Implements System.Collections.IEnumerable

    Private m_COMaterials As Collection


    Public Sub New()
        m_COMaterials = New Collection
    End Sub

    Public Sub Add(ByRef COMaterial As Object)

        On Error Resume Next
        m_COMaterials.Add(COMaterial)

    End Sub

    Public Function Item(ByRef index As Integer) As Object

        ' Errors are suppressed, so an index outside 1 to Count returns Nothing.
        On Error Resume Next
        Item = m_COMaterials.Item(index)

    End Function

    Public Function Count() As Integer
        Count = m_COMaterials.Count
    End Function

    Public Function GetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
        GetEnumerator = m_COMaterials.GetEnumerator
    End Function

    Public Sub Remove(ByRef index As Integer)
        m_COMaterials.Remove(index)
    End Sub

    Public Sub Terminate()
        Dim i As Integer

        ' The bound is read once and item 1 is always taken, because each Remove shifts the rest
        ' down: three materials mean three passes.
        For i = 1 To m_COMaterials.Count
            DirectCast(m_COMaterials.Item(1), MaterialClass).Terminate()
            m_COMaterials.Remove(1)
        Next i
        m_COMaterials = Nothing

    End Sub

    Private Sub Class_Terminate_Renamed()

    End Sub
End Class

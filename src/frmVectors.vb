Imports CO = CAPEOPEN

''' <summary>
''' Edits the elements of an array parameter in a grid. OK writes the vector back to the
''' parameter. OK and Cancel end a modal showing (the owner is enabled again); a user close hides
''' a modeless one; only kill_Renamed lets the form really close.
''' </summary>
Friend Class frmVectors
    Inherits System.Windows.Forms.Form

    Public parent_Renamed As ActiveXtension
    Public varName As String
    Private m_param As CO.ICapeParameter
    Private m_changed As Boolean
    Private zombie As Boolean

    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

    Public ReadOnly Property somethingChanged() As Boolean
        Get
            Return m_changed
        End Get
    End Property

    ''' <summary>Shows the first size elements of param; an output parameter is read-only.</summary>
    Friend Sub Display(ByVal param As CO.ICapeParameter, ByVal style As Utils.FormShowStyle, ByVal size As Integer, ByVal mode As Object)
        m_param = param
        m_changed = False
        Me.Text = varName
        Dim values As Object = param.value
        fgVector.Rows.Clear()
        For i As Integer = 0 To size - 1
            fgVector.Rows.Add(i + 1, If(i < varLength(values), variantToStrAlways(values(LBound(values) + i)), ""))
        Next
        fgVector.ReadOnly = (mode = CO.CapeParamMode.CAPE_OUTPUT)
        Element.ReadOnly = fgVector.ReadOnly
        cmdOK.Enabled = Not fgVector.ReadOnly
        Utils.showUp(Me, style, False)
    End Sub

    Private Sub cmdOK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdOK.Click
        Dim values(fgVector.Rows.Count - 1) As Double
        For i As Integer = 0 To values.Length - 1
            values(i) = CDbl(fgVector.Rows(i).Cells(1).Value)
        Next
        If Not equalVariants(values, m_param.value) Then
            m_param.value = values
            m_changed = True
        End If
        Me.DialogResult = DialogResult.OK
        Me.Hide()
    End Sub

    Private Sub cmdCancel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdCancel.Click
        Me.Hide()
    End Sub

    Friend Sub kill_Renamed()
        zombie = True
        Me.Close()
    End Sub

    Private Sub frmVectors_FormClosing(ByVal sender As Object, ByVal e As FormClosingEventArgs) Handles MyBase.FormClosing
        If e.CloseReason = CloseReason.UserClosing And Not zombie And Not Modal Then
            e.Cancel = True
            Me.Hide()
        End If
    End Sub
End Class

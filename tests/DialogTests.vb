Imports System.Reflection
Imports System.Windows.Forms

''' <summary>The configuration dialog as a user drives it: the host opens it (View) and the
''' tests type into the combo and press keys through the form's own handlers.</summary>
Public Class DialogTests
    Implements IDisposable
    ''' <summary>
    ''' Each test gets its own Host, so the case, its streams and the extension's connected ports
    ''' start fresh for every test.
    ''' </summary>
    Private ReadOnly h As New Host
    ''' <summary>
    ''' The dialog the extension created in View, read from its private m_form field; the tests
    ''' drive it directly, not through the host.
    ''' </summary>
    Private ReadOnly form As frmConfigureUnit

    ''' <summary>
    ''' View runs before the field is read because the test takes m_form from the extension after
    ''' View has filled it, so every test starts with the dialog open.
    ''' </summary>
    Public Sub New()
        h.Ext.View()
        form = Field(h.Ext, "m_form")
    End Sub

    ''' <summary>
    ''' The test runner calls this after each test; Terminate ends the extension so the dialog
    ''' opened in the constructor does not outlive the test.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        h.Ext.Terminate()
    End Sub

    ''' <summary>
    ''' Reads a private instance field by reflection; a misspelt name makes GetField return Nothing,
    ''' and the GetValue call then fails.
    ''' </summary>
    Private Shared Function Field(ByVal target As Object, ByVal name As String) As Object
        Return target.GetType().GetField(name, BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(target)
    End Function

    ''' <summary>
    ''' Calls a private event handler of the form as the form's own wiring would, with the form
    ''' itself as sender.
    ''' </summary>
    Private Sub Handler(ByVal name As String, ByVal e As EventArgs)
        GetType(frmConfigureUnit).GetMethod(name, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(form, {form, e})
    End Sub

    ''' <summary>
    ''' Typing is a two-step act: set the combo text, then send Enter (character 13) to the combo's
    ''' key handler, which is where the entry is committed.
    ''' </summary>
    Private Sub Type_(ByVal text As String)
        form.cboEntries.Text = text
        Handler("cboEntries_KeyPress", New KeyPressEventArgs(ChrW(13)))
    End Sub

    ''' <summary>
    ''' Switches to the second tab and puts the cursor on column 5 of the row before raising the
    ''' grid's click handler, which loads the combo for that variable.
    ''' </summary>
    Private Sub SelectVariable(ByVal row As Integer)
        form.SSTab1.SelectedIndex = 1
        form.fgVariables.CurrentCell = form.fgVariables.Rows(row).Cells(5)
        Handler("fgVariables_ClickEvent", EventArgs.Empty)
    End Sub

    ''' <summary>
    ''' Column 3 of the connections grid holds the connected stream's name, as the checks on
    ''' Rows(2).Cells(3) show.
    ''' </summary>
    Private Sub ClickConnection(ByVal row As Integer)
        form.fgConnections.CurrentCell = form.fgConnections.Rows(row).Cells(3)
        Handler("fgConnections_ClickEvent", EventArgs.Empty)
    End Sub

    <Fact>
    Public Sub DeleteDisconnectsAndChoosingAStreamConnectsIt()
        ' Row 2 of the grid is the third port, Product, which is checked through ports_item(3)
        ' because ports are numbered from 1.
        ClickConnection(2)
        Handler("fgConnections_KeyDownEvent", New KeyEventArgs(Keys.Delete))
        Assert.Equal("", form.fgConnections.Rows(2).Cells(3).Value)
        Assert.Null(h.Ext.ports_item(3).connectedObject)
        ClickConnection(2)
        ' Copying the emptied cell leaves the clipboard empty.
        Handler("fgConnections_KeyDownEvent", New KeyEventArgs(Keys.C Or Keys.Control))
        Assert.False(Clipboard.ContainsText())
        ' Typing a stream name on the emptied row reconnects the port, so both the cell and the
        ' port's connected object change.
        Type_("Mixed")
        Assert.Equal("Mixed", form.fgConnections.Rows(2).Cells(3).Value)
        Assert.NotNull(h.Ext.ports_item(3).connectedObject)
    End Sub

    <Fact>
    Public Sub AnOutletIsOfferedNoStreamThatFeedsTheUnit()
        ClickConnection(2)
        ' Gas and Liquid already feed the unit through Feed1 and Feed2, so the outlet row offers
        ' only Mixed.
        Assert.Equal(New Object() {"Mixed"}, form.cboEntries.Items.Cast(Of Object).ToArray())
    End Sub

    <Fact>
    Public Sub TypedValuesSetTheParametersAfterTheTypeChecks()
        SelectVariable(0)
        ' 1500 passes the numeric check and is stored; "abc" then fails it, and the earlier 1500
        ' stays.
        Type_("1500")
        Assert.Equal(1500.0, h.Ext.getParamByName("PressureDrop").value)
        Type_("abc")
        Assert.Equal(1500.0, h.Ext.getParamByName("PressureDrop").value)
        ' A key typed on a cell starts a new entry over the value shown, and Enter moves down a row.
        SelectVariable(1)
        Handler("fgVariables_KeyPressEvent", New KeyPressEventArgs("5"c))
        Handler("cboEntries_KeyPress", New KeyPressEventArgs(ChrW(13)))
        Assert.Equal(5, h.Ext.getParamByName("Stages").value)
        Assert.Equal(2, form.fgVariables.CurrentCell.RowIndex)
        SelectVariable(2)
        Type_("False")
        Assert.Equal(False, h.Ext.getParamByName("Adiabatic").value)
        SelectVariable(3)
        ' An option parameter offers its allowed values in the combo, and choosing one writes it
        ' to the parameter.
        Assert.Equal(New Object() {"PH", "TP"}, form.cboEntries.Items.Cast(Of Object).ToArray())
        Type_("TP")
        Assert.Equal("TP", h.Ext.getParamByName("FlashType").value)
        ' Row 4 holds the array parameter Efficiencies, which shows "[...]" instead of its values.
        Assert.Equal("[...]", form.fgVariables.Rows(4).Cells(5).Value)
    End Sub

    <Fact>
    Public Sub AnOutOfBoundsValueIsShownAsInvalidInTheTrace()
        SelectVariable(1)
        Type_("500")
        ' 500 lies outside the 1 to 100 range of Stages, so the message goes to column 6 of the
        ' row and also to the trace box.
        Assert.Equal("Stages must lie between 1 and 100", form.fgVariables.Rows(1).Cells(6).Value)
        Assert.Contains("Stages must lie between 1 and 100", form.txtTrace.Text)
    End Sub

    <Fact>
    Public Sub TheVectorFormEditsOneElementAndLeavesTheDialogUsable()
        Dim vectors As frmVectors = Field(form, "vectFrm")
        ' The timer ticks on the message loop while the vector form is shown from within the key
        ' handler, so a tick is the only place the test can edit that form and press OK; shown
        ' counts the ticks that find the form visible.
        Dim ok As New Timer With {.Interval = 50}, shown As Integer = 0
        AddHandler ok.Tick, Sub()
                                If Not vectors.Visible Then Exit Sub
                                shown += 1
                                ' Row 1 of the vector grid is the second element, which is why
                                ' only the middle value becomes 0.5 below.
                                vectors.fgVector.Rows(1).Cells(1).Value = "0.5"
                                vectors.cmdOK.PerformClick()
                            End Sub
        SelectVariable(4)
        ok.Start()
        ' A typed key opens it once: Mono raises the key on the editing control, then on the grid.
        Handler("fgVariables_KeyDownEvent", New KeyEventArgs(Keys.X))
        Handler("fgVariables_keyDownRedirection", New KeyEventArgs(Keys.X))
        ok.Stop()
        ' Both key handlers run for one key press, yet the form must open only once, so shown must
        ' be 1.
        Assert.Equal(1, shown)
        Assert.Equal(New Double() {1, 0.5, 1}, h.Ext.getParamByName("Efficiencies").value)
        Assert.True(vectors.somethingChanged)
        ' After OK the dialog must be enabled again, or the user could no longer work in it.
        Assert.True(form.Enabled)
    End Sub

    <Fact>
    Public Sub TheGeneralTabNamesTheUnitAndShowsItsReports()
        Assert.Equal("Mixer", form.ComponentName.Text)
        Assert.Equal("SampleUnit.Mixer", form.ComponentClass.Text)
        ' An empty name keeps the dialog open on Close; a non-empty one lets it close and is
        ' written to the unit's ComponentName.
        form.ComponentName.Text = ""
        form.Close()
        Assert.True(form.Visible)
        form.ComponentName.Text = "M-100"
        form.Close()
        Assert.False(form.Visible)
        Assert.Equal("M-100", h.Ext.capeunit.ComponentName)
        form.cboUnitReports.SelectedIndex = 1
        ' Choosing the second report fills the report box, whose text lists PressureDrop at 0.
        Assert.Contains("PressureDrop = 0", form.txtUnitReport.Text)
    End Sub

    <Fact>
    Public Sub ShowUnitGUIValidatesAndSolves()
        ' The button validates and then solves, so the trace reads Valid and Mixed gets the summed
        ' feed flow 0.05 + 0.03 = 0.08.
        form.cmdViewUOInterface.PerformClick()
        Assert.Equal("Valid", form.txtTrace.Text)
        Assert.Equal(0.08, h.Case_.Flowsheet.Streams.Item("Mixed").Fluid.MolarFlow.Value, 9)
    End Sub

    <Fact>
    Public Sub EnablingLogicalsShowsTheExportableNamesBeforeHysys3()
        ' A second host whose application reports version 2500 is built here, and it is terminated
        ' in Finally because Dispose ends only the main host.
        Dim older As New Host
        older.Case_.Application.Version = 2500
        older.Ext.View()
        Dim olderForm As frmConfigureUnit = Field(older.Ext, "m_form")
        Try
            olderForm.SSTab1.SelectedIndex = 1
            ' Checking the box writes 1.0 into the container's EnableLogicals variable and shows
            ' the grid of exportable names, each given as unit name dot parameter.
            olderForm.chkAdjust.CheckState = CheckState.Checked
            Assert.Equal(1.0, older.Ext.EnableLogicals.Value)
            Assert.True(olderForm.fgAdjustable.Visible)
            Assert.Equal("Mixer.PressureDrop", olderForm.fgAdjustable.Rows(0).Cells(1).Value)
        Finally
            older.Ext.Terminate()
        End Try
    End Sub

    <Fact>
    Public Sub TheThermoTabListsTheModelsAndStoresTheChosenFile()
        ' Tab 3 is the thermo tab, which lists the models found in the files that Host placed
        ' under CommonFilesDir.
        form.SSTab1.SelectedIndex = 3
        Assert.Equal(New Object() {"Ideal Gas"}, form.lstVapor.Items.Cast(Of Object).ToArray())
        Assert.Equal(New Object() {"Ideal Solution"}, form.lstLiquid.Items.Cast(Of Object).ToArray())
        form.lstLiquid.SelectedIndex = 0
        ' Selecting a model stores the path of its file in the extension; the test checks only the
        ' file name at its end.
        Assert.EndsWith("idealsolution_liquid.xml", h.Ext.liquidModel)
        ' The vapour model's file spells its phase "Vapor".
        form.lstVapor.SelectedIndex = 0
        Assert.EndsWith("idealgas_vapour.xml", h.Ext.vaporModel)
    End Sub
End Class

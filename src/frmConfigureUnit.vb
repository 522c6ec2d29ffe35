' Drives the configuration dialog of a CAPE-OPEN unit whose data is held by the object in
' parent_Renamed; the form only shows and edits that data. The connections grid and the variables
' grid copy their selected cell into the shared combo cboEntries, and the row and column fields
' record which cell that is. Enter in the combo, a pick from its list, or a paste writes the value
' back through parent_Renamed, which then refills the grids and the trace box. Other tabs choose
' thermodynamic models from lists that COMTh2Hy loads, and show unit reports. parent_Renamed must
' be set before Load and Display run, and a user close only hides the form unless kill_Renamed was
' called first.
Imports CO = CAPEOPEN

Friend Class frmConfigureUnit
	Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Companion editor for array parameters. The Load handler creates it with the same parent, and
    ''' the variables grid opens it; it stays Nothing until the form has loaded.
    ''' </summary>
    Private vectFrm As frmVectors
    ''' <summary>
    ''' Last key code seen by the combo's KeyPress handler; only Enter (13) or 0 leads to a commit
    ''' there.
    ''' </summary>
    Private cboEntriesKeyPressed As Short
    ''' <summary>
    ''' Trace text captured when the trace box is clicked; the KeyDown handler puts it back on every
    ''' key that is not an accelerator.
    ''' </summary>
    Private m_traceText As String
    ''' <summary>
    ''' Set only by kill_Renamed. While it is False, a user close becomes a hide, so the form
    ''' instance and its state survive between showings.
    ''' </summary>
    Private zombie As Boolean
    ''' <summary>
    ''' Separates the first Display call from later ones: only on the first call does a unit with
    ''' zero ports open the unit's own editor automatically.
    ''' </summary>
    Private m_alreadyDisplayed As Boolean
    ''' <summary>
    ''' Owner of the unit data. Every grid fill, connect, disconnect and parameter write goes
    ''' through it, so it must be assigned before Load and Display run.
    ''' </summary>
    Public parent_Renamed As ActiveXtension
    ''' <summary>
    ''' Column and row of the selected connections cell, refreshed on click, cell enter, cell leave
    ''' and typing. The commit path reads them to know where the combo text goes, and Display starts
    ''' them at row index 1, column 3.
    ''' </summary>
    Public colfgConnections As Integer
    Public rowfgConnections As Integer

    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New()
        MyBase.New()
        InitializeComponent()
        ' Runs after the designer code so that zombie is reset before any close can be handled.
        Form_Initialize_Renamed()
    End Sub

    Private _rowfgvariables As Integer
    ''' <summary>
    ''' Row of the variables-grid cell the combo is editing. The commit, cursor and vector-form
    ''' paths all read it, and column 0 of that row holds the parameter name.
    ''' </summary>
    Public Property rowfgVariables() As Integer
        Get
            rowfgVariables = _rowfgvariables
        End Get
        Set(ByVal Value As Integer)
            _rowfgvariables = Value
        End Set
    End Property
    ' called by fgVariables to communicate the row and column where the entry was placed
    Private _colfgvariables As Integer
    ''' <summary>
    ''' Column of that cell, used as the target when the combo text is written back to the variables
    ''' grid.
    ''' </summary>
    Public Property colfgVariables() As Integer
        Get
            colfgVariables = _colfgvariables
        End Get
        Set(ByVal Value As Integer)
            _colfgvariables = Value
        End Set
    End Property

    ' checks if "grid" has an entry at  "row" and "col". To be used when variables are changed in the code
    Private Sub updateMatrix(ByRef grid As DataGridView, ByRef row As Integer, ByRef col As Integer)
        Dim portType As String
        Dim direction As String
        Dim portId As String
        Dim materialName As String
        ' Columns 0, 1 and 2 of the row hold the port id, port type and direction. The material to
        ' connect comes from the combo text, not from the grid cell.
        portType = FormUtils.getTextFromGrid(grid, row, 1) : direction = FormUtils.getTextFromGrid(grid, row, 2) : portId = FormUtils.getTextFromGrid(grid, row, 0)
        ' An empty combo leaves both the grid and the connection untouched, so clearing the combo
        ' and pressing Enter does not disconnect; Delete in the grid does that.
        If cboEntries.Text <> vbNullString Then
            materialName = cboEntries.Text
            FormUtils.putTextToGrid(grid, row, col, cboEntries.Text)
            parent_Renamed.Connect(direction, portType, portId, materialName)
            ' After Connect, the grid and the trace box are rebuilt through the parent.
            parent_Renamed.FillConnectionsMatrix(grid)
            parent_Renamed.UpdateTraceWindow(txtTrace, True)
        End If
    End Sub

    Private Sub cboEntries_SelectionChangeCommitted(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboEntries.SelectionChangeCommitted
        ' Copying the picked item into Text and faking an Enter keypress makes a pick from the
        ' dropdown commit at once, through the same validation and write path as typed text.
        cboEntries.Text = CStr(cboEntries.SelectedItem)
        cboEntries_KeyPress(cboEntries, New System.Windows.Forms.KeyPressEventArgs(Chr(Keys.Enter)))
    End Sub

    Private Sub cboEntries_KeyDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles cboEntries.KeyDown
        Dim KeyCode As Short = eventArgs.KeyCode
        ' Modifier flags sit in the high word of Keys, so integer division by &H10000 gives 1 for
        ' Shift, 2 for Ctrl and 4 for Alt. For Ctrl+Shift+A, KeyData is &H30041 and Shift becomes
        ' 3.
        Dim Shift As Short = eventArgs.KeyData \ &H10000
        Select Case KeyCode
            ' On the grid tabs, Escape discards the combo edit by copying back the grid's Text and
            ' returns focus to that grid; on any other tab, Escape goes to the accelerator
            ' handler.
            Case System.Windows.Forms.Keys.Escape ' ESC pushed
                If SSTab1.SelectedIndex = 0 Then
                    cboEntries.Text = fgConnections.Text
                    fgConnections.Focus()
                ElseIf SSTab1.SelectedIndex = 1 Then 'User Variables
                    cboEntries.Text = fgVariables.Text
                    fgVariables.Focus()
                Else
                    Utils.accelerators(Me, KeyCode, Shift)
                End If
            Case System.Windows.Forms.Keys.Up, System.Windows.Forms.Keys.Down
                KeyCode = 0
        End Select
    End Sub

    Private Sub cboEntries_KeyPress(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyPressEventArgs) Handles cboEntries.KeyPress
        Dim KeyAscii As Short = Asc(eventArgs.KeyChar)
        Dim aVar As Object, var As String

        cboEntriesKeyPressed = KeyAscii
        ' The test passes only for Enter (13) or 0. For "a" (97) both inequalities hold and Not
        ' makes the result False, so ordinary typing only changes the combo text without
        ' committing.
        If Not ((cboEntriesKeyPressed <> Keys.Enter) And (cboEntriesKeyPressed <> 0)) Then
            ' From here, any failure in the commit jumps to changeValueError, which shows the
            ' message in the trace box instead of raising it.
            On Error GoTo changeValueError
            If SSTab1.SelectedIndex = 0 Then
                updateMatrix(fgConnections, rowfgConnections, colfgConnections)
                FormUtils.updateCursor(fgConnections, rowfgConnections, colfgConnections)
            ElseIf SSTab1.SelectedIndex = 1 Then
                var = FormUtils.getTextFromGrid(fgVariables, rowfgVariables, 0)
                ' Input is checked against the parameter's declared type before anything is
                ' written. REAL and INT need numeric text; BOOLEAN accepts numeric text or
                ' true/false in lower or leading-capital form, so "TRUE" is refused; ARRAY values
                ' are never typed here. Other types pass unchecked.
                Select Case CType(parent_Renamed.getParamByName(var).Specification, CO.ICapeParameterSpec).Type
                    Case CO.CapeParamType.CAPE_REAL, CO.CapeParamType.CAPE_INT
                        If Not IsNumeric((cboEntries.Text)) Then
                            cboEntries.Text = vbNullString
                            Beep()
                            GoTo exitSub
                        End If
                    Case CO.CapeParamType.CAPE_BOOLEAN
                        If Not IsNumeric((cboEntries.Text)) And (cboEntries.Text <> "true" And cboEntries.Text <> "false") And (cboEntries.Text <> "True" And cboEntries.Text <> "False") Then
                            cboEntries.Text = vbNullString
                            Beep()
                            GoTo exitSub
                        End If
                    Case CO.CapeParamType.CAPE_ARRAY
                        ' Array cells always show the "[...]" marker. Their values are edited in
                        ' the vector form, which the double-click path opens when it finds this
                        ' marker in column 5.
                        cboEntries.Text = "[...]"
                        Beep()
                        GoTo exitSub
                End Select
                ' After validation, the value goes into the grid cell and then to the parameter
                ' through PutVariableValue. GridChange is set before the grid is refilled from the
                ' parent.
                If cboEntries.Text <> vbNullString Then
                    aVar = cboEntries.Text
                    FormUtils.putTextToGrid(fgVariables, rowfgVariables, colfgVariables, aVar)
                    parent_Renamed.PutVariableValue(var, aVar)
                    parent_Renamed.GridChange = True
                    parent_Renamed.FillVariablesMatrix(fgVariables, True)
                    parent_Renamed.UpdateTraceWindow(txtTrace, True)
                End If
                ' The cursor is moved even when the text was empty, so the selection is restored
                ' whether or not a value was written.
                FormUtils.updateCursor(fgVariables, rowfgVariables, colfgVariables)
            End If
            GoTo exitSub
' Reached only through On Error. The error text replaces the trace box contents and control falls
' through to exitSub, so any steps after the failing one are skipped.
changeValueError:
            txtTrace.Text = Err.Description
            Err.Description = vbNullString
        End If
exitSub:
        ' The code is written back, and the event is marked handled only when the code is 0, so
        ' every other key, including the synthetic Enter, reaches the combo as usual.
        eventArgs.KeyChar = Chr(KeyAscii)
        If KeyAscii = 0 Then
            eventArgs.Handled = True
        End If
    End Sub

    Private Function exitForm() As Boolean
        Dim retValue As Boolean = False
        ' Hiding depends on the parent accepting the name and description. If setIdentification
        ' returns False, the form stays visible and the function returns False.
        If parent_Renamed.setIdentification(ComponentName.Text, ComponentDescription.Text) Then
            Me.Hide()
            retValue = True
        End If
        Return retValue
    End Function

    Private Sub cboUnitReports_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cboUnitReports.SelectedIndexChanged
        Dim retText As String
        ' Every failure in this handler is ignored. If the report request fails, retText stays
        ' unset and the report box is emptied.
        On Error Resume Next
        If parent_Renamed Is Nothing Then
            Exit Sub
        End If
        ' An empty list is refreshed once from the parent before reading, so the first call can
        ' fill it. If the list is still empty, the report box is cleared.
        If cboUnitReports.Items.Count = 0 Then
            parent_Renamed.refreshUnitReportsList(False)
        End If
        If Not parent_Renamed Is Nothing And cboUnitReports.Items.Count > 0 Then
            retText = parent_Renamed.requestSelectedUnitReport
        Else
            retText = ""
        End If
        txtUnitReport.Text = retText
    End Sub

    Private Sub chkAdjust_CheckStateChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles chkAdjust.CheckStateChanged
        Dim toset As Boolean

        ' Only Unchecked gives False, so Indeterminate counts as checked.
        toset = (chkAdjust.CheckState <> CheckState.Unchecked)
        If (toset) Then
            ' EnableLogicals is stored as 1 or 0, and Display reads it back into CheckState, where
            ' 1 is Checked and 0 is Unchecked.
            parent_Renamed.EnableLogicals.Value = 1
            With fgVariables
                ' The variables grid gives up fgAdjustable.Height + 5 pixels when the adjustable
                ' grid appears and takes the same amount back when it hides, so both branches must
                ' stay in step. With a variables grid 300 high and an adjustable grid 100 high,
                ' checking makes it 195 and unchecking restores 300.
                .Height = .Height - (fgAdjustable.Height + 5)
            End With
            parent_Renamed.FillAdjustablesMatrix(fgAdjustable)
        Else
            parent_Renamed.EnableLogicals.Value = 0
            With fgVariables
                .Height = .Height + (fgAdjustable.Height + 5)
            End With
        End If
        fgAdjustable.Visible = toset
    End Sub

    Private Sub chkAdjust_KeyDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles chkAdjust.KeyDown
        Dim KeyCode As Short = eventArgs.KeyCode
        Dim Shift As Short = eventArgs.KeyData \ &H10000
        Utils.accelerators(Me, KeyCode, Shift)
    End Sub

    Private Sub cmdReset_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdReset.Click
        Dim retValue As String
        Dim resp As String
        resp = "This action will reset all the parameters." & vbNewLine & "Proceed anyway?"
        ' The combined style asks Yes or No, and only No cancels the reset.
        If MsgBox(resp, MsgBoxStyle.Question + MsgBoxStyle.YesNo + MsgBoxStyle.Critical, "Reset Parameters") <> MsgBoxResult.No Then
            ' A non-empty returned string is shown as a message, but the grids and the trace are
            ' refreshed either way.
            retValue = parent_Renamed.ResetAllParams
            If Len(retValue) > 0 Then
                MsgBox(retValue)
            End If
            parent_Renamed.GridChange = True
            parent_Renamed.FillVariablesMatrix(fgVariables, True)
            parent_Renamed.UpdateTraceWindow(txtTrace, True)
        End If
    End Sub

    Private Sub fgVariables_DblClick(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs) Handles fgVariables.DoubleClick
        ' ChrW(0) is never Escape, so a double-click on an array cell always passes the key check
        ' in fgVariables_enterDblClick.
        fgVariables_enterDblClick(ChrW(0))
    End Sub

    Private Sub Form_Initialize_Renamed()
        zombie = False
    End Sub

    Friend Sub kill_Renamed()
        ' zombie must be set before Close so that the FormClosing handler lets the close go ahead
        ' instead of hiding the form.
        zombie = True
        Me.Close()
    End Sub

    Private Sub frmConfigureUnit_FormClosing(eventSender As Object, eventArgs As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        ' A user close while zombie is False is cancelled and routed through exitForm, which hides
        ' the form. Any other close reason, or a close after kill_Renamed, goes ahead.
        Dim Cancel As Boolean = eventArgs.Cancel
        '  Unload was called from a user-request
        If ((eventArgs.CloseReason = CloseReason.UserClosing) And (Not zombie)) Then
            '  Do not unload, just hide
            Cancel = True
            exitForm()
        End If
        eventArgs.Cancel = Cancel
    End Sub

    Private Sub Form_Terminate_Renamed()
        ' Releases the companion vector form through its own kill_Renamed, then drops the parent
        ' reference.
        If Not vectFrm Is Nothing Then
            vectFrm.kill_Renamed()
            vectFrm = Nothing
        End If
        parent_Renamed = Nothing
    End Sub

    Private Sub SSTab1_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles SSTab1.SelectedIndexChanged
        ' Static, so it takes the tab index only on the first call and keeps its value across
        ' calls.
        Static lastIndex As Short = SSTab1.SelectedIndex
        Dim VP_roots() As String
        Dim LP_roots() As String
        Dim PP_roots() As String
        Dim step_ As String

        On Error GoTo initError
        ' Each tab change starts from an empty, enabled combo. Tabs 2 and 3 then disable it
        ' because they have no grid cell to edit.
        cboEntries.Items.Clear()
        cboEntries.Text = ""
        cboEntries.Enabled = True
        If SSTab1.SelectedIndex = 3 Then
            cboEntries.Enabled = False
            ' step_ names the last stage reached, so the error popup can say where loading failed.
            step_ = "initial"
            ' The lists are built from the cached vectors. Only when GetVectors reports failure is
            ' the XML loaded and the vectors read again.
            If (Not COMTh2Hy.GetVectors(VP_roots, LP_roots, PP_roots)) Then
                step_ = "before LoadXML"
                COMTh2Hy.LoadXML()
                step_ = "before GetVectors"
                COMTh2Hy.GetVectors(VP_roots, LP_roots, PP_roots)
            End If
            step_ = "before FromVec2List"
            COMTh2Hy.FromVec2List(VP_roots, lstVapor)
            COMTh2Hy.FromVec2List(LP_roots, lstLiquid)
            step_ = "before selectListBox"
            ' Preselects the entry in each list that matches the model the parent already holds,
            ' using the filename lists to match them.
            FormUtils.selectListBox(lstVapor, parent_Renamed.vaporModel, COMTh2Hy.COTHmodelFilenames("Vapor"))
            FormUtils.selectListBox(lstLiquid, parent_Renamed.liquidModel, COMTh2Hy.COTHmodelFilenames("Liquid"))
        ElseIf SSTab1.SelectedIndex = 0 Then 'first tab
            ' Re-running the grid's click handler reloads the combo items and text for the cell
            ' already selected in that grid.
            fgConnections_ClickEvent(fgConnections, New System.EventArgs())
        ElseIf SSTab1.SelectedIndex = 1 Then 'User Variables tab
            fgVariables_ClickEvent(fgVariables, New System.EventArgs())
        ElseIf SSTab1.SelectedIndex = 2 Then
            cboEntries.Enabled = False
        End If
        Exit Sub
initError:
        Utils.popUpError(100, "changing dialog tab " & step_, Nothing)
        lastIndex = SSTab1.SelectedIndex
    End Sub

    Private Sub cmdViewUOInterface_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdViewUOInterface.Click
        Dim errorInterfaceString As String
        Dim uIP As Object
        ' The unit object is held late-bound, so it can be cast to ICapeUtilities and also called
        ' by name for Validate.
        uIP = parent_Renamed.capeunit

        Dim capeUI As CO.ICapeUtilities
        Dim resEdit As Integer
        ' If the cast or Edit raises, resEdit keeps its default 0 and the refresh below still
        ' runs. Errors after this point go to the trace handler instead.
        On Error Resume Next
        capeUI = uIP
        resEdit = capeUI.Edit
        On Error GoTo ShowUnitSocketError
        ' The refresh runs only when Edit returns 0, in this order: validate, disconnect dangling
        ' materials, rebuild both grids and the trace, reload the combo for the visible tab, and
        ' finally ask the solver to run.
        If resEdit = 0 Then
            uIP.Validate(errorInterfaceString)
            parent_Renamed.GridChange = True
            parent_Renamed.DisconnectDanglingMaterials()
            parent_Renamed.FillConnectionsMatrix(fgConnections)
            parent_Renamed.FillVariablesMatrix(fgVariables, True)
            parent_Renamed.UpdateTraceWindow(txtTrace, True)
            If SSTab1.SelectedTab Is _SSTab1_TabPage0 Then
                fgConnections_ClickEvent(fgConnections, New System.EventArgs())
            ElseIf SSTab1.SelectedTab Is _SSTab1_TabPage1 Then
                fgVariables_ClickEvent(fgVariables, New System.EventArgs())
            Else
                cboEntries.Items.Clear()
                cboEntries.Text = ""
            End If
            parent_Renamed.TriggerSolver()
        End If
        Exit Sub
ShowUnitSocketError:
        ' Any error after Edit skips the rest of the refresh and is reported through the parent's
        ' trace.
        parent_Renamed.TraceCOError(Nothing, "")
    End Sub

    Private Function fgVariables_enterDblClick(ByRef KeyCode As Char) As Boolean
        Dim retValue As Boolean
        Dim varName As String
        Dim var As CO.ICapeParameter
        Dim dim_ As Integer
        ' Column 5 holds the value, and "[...]" marks an array parameter. The function returns
        ' True whenever that marker is present and the key is not Escape, even if the vector form
        ' is not opened, so callers treat the key as consumed.
        If FormUtils.getTextFromGrid(fgVariables, rowfgVariables, 5) = "[...]" And KeyCode <> ChrW(Keys.Escape) Then
            retValue = True
            If Not (vectFrm Is Nothing) Then
                If Not vectFrm.Visible Then
                    varName = FormUtils.getTextFromGrid(fgVariables, rowfgVariables, 0)
                    vectFrm.varName = varName
                    var = parent_Renamed.getParamByName(varName)
                    ' Only the size of the first dimension goes to the vector form; a spec whose
                    ' Size returns {4} opens an editor for four entries.
                    dim_ = CType(var.Specification, CO.ICapeArrayParameterSpec).Size()(0)
                    vectFrm.Display(var, Utils.FormShowStyle.Modal, dim_, var.Mode)
                    MyBase.Select()
                    ' After the vector form returns, the trace, the variables grid and the
                    ' adjustables grid are rebuilt, because the parameter may have changed.
                    parent_Renamed.UpdateTraceWindow(txtTrace, vectFrm.somethingChanged)
                    parent_Renamed.FillVariablesMatrix(fgVariables, True)
                    parent_Renamed.FillAdjustablesMatrix(fgAdjustable)
                End If
            End If
        End If
        Return retValue
    End Function

    Private Sub fgVariables_keyDownRedirection(eventsender As Object, eventargs As System.Windows.Forms.KeyEventArgs) Handles fgVariables.KeyDown
        ' A key that starts editing reaches the handlers through the editing control (Mono hands it
        ' on there as well as raising it here), so it is handled once.
        If fgVariables.CurrentCell Is Nothing OrElse Not fgVariables.CurrentCell.KeyEntersEditMode(eventargs) Then fgVariables_KeyDownEvent(eventsender, eventargs)
    End Sub

    Private Sub fgVariables_KeyDownEvent(ByVal eventSender As Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles fgVariablesEntry.KeyDown
        Dim KeyCode As Short = eventArgs.KeyCode
        ' eventArgs.Shift is a Boolean, and converting it to Short gives -1 for True and 0 for
        ' False.
        Dim Shift As Short = eventArgs.Shift
        Dim result As Boolean
        ' Handling order: accelerators first, then clipboard keys, then the vector-form check, and
        ' only then Delete or forwarding to the combo. A key taken at an earlier stage never
        ' reaches a later one.
        If Not Utils.accelerators(Me, KeyCode, Shift) Then
            '    Do the table handling
            result = FormUtils.clipboardStroke(fgVariables, CShort(eventArgs.KeyCode), eventArgs.Shift, eventArgs.Control)
            If Not result Then
                '        Code to fire up the Vector Form
                '        Check to see if we want to open the VectorForm
                If fgVariables_enterDblClick(ChrW(eventArgs.KeyCode)) Then
                    '        Nothing to do...
                Else
                    ' Variable values cannot be cleared with Delete; it only beeps.
                    If eventArgs.KeyCode = Keys.Delete Then
                        Beep()
                    Else
                        ' if the key is escape,deletion,... handle them here
                        Utils.forwardKey(CShort(eventArgs.KeyCode), cboEntries)
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Entry point for showing the dialog. Each call refreshes everything from the parent, puts
    ''' title into the caption and passes amode to Utils.showUp.
    ''' </summary>
    Friend Sub Display(ByRef title As String, ByRef amode As Utils.FormShowStyle)
        Dim retString As String
        On Error GoTo displayError

        Me.Text = title
        rowfgConnections = 1
        colfgConnections = 3
        ' Starts on row index 1, column 3 of the connections grid, the column that holds the
        ' material name.
        FormUtils.SelectCell(fgConnections, rowfgConnections, colfgConnections)
        ' The grids, the trace and the identification fields are all filled from the parent before
        ' the form is shown.
        parent_Renamed.FillConnectionsMatrix(fgConnections)
        parent_Renamed.FillVariablesMatrix(fgVariables, True)
        parent_Renamed.FillAdjustablesMatrix(fgAdjustable)
        parent_Renamed.UpdateTraceWindow(txtTrace, False)
        parent_Renamed.WriteIdentification(ComponentName, ComponentDescription)
        ' determines if the HYSYS version is 3.1 and the stream is using COMThermo
        ' if hysys is 3.0 or if hysys is 3.1 but stream aren't using COMThermo, shows the additional tab
        Dim warnThermo As Boolean = allStreamsUseCOMThermo()
        ' Tab 3 (model choice) is added when hyUtils.isHYSYS31 is False or any stream fails the
        ' check, and removed otherwise. The Contains guards keep it from being added twice or
        ' removed when absent.
        If Not hyUtils.isHYSYS31 Or Not warnThermo Then
            retString = "For HYSYS to be able to calculate activity values, please manually select the COMThermo models to be used for each phase.  Consult the release notes for more information."
            If hyUtils.isHYSYS31 Then
                lblThermoDescription.Text = "Some streams connected to the unit have been configured with a non-COMThermo fluidpackage.  " & retString
            Else
                lblThermoDescription.Text = "HYSYS 3.0 is not able to automatically select the fluidpackage which is assigned to the stream connected to the unit.  " & retString
            End If
            If Not SSTab1.TabPages.Contains(_SSTab1_TabPage3) Then
                SSTab1.TabPages.Add(_SSTab1_TabPage3)
            End If
        ElseIf SSTab1.TabPages.Contains(_SSTab1_TabPage3) Then
            ' remove the additional tab, we won't choose thermo model
            SSTab1.TabPages.Remove(_SSTab1_TabPage3)
        End If
        ' When hyUtils.isHYSYS3 is True, the checkbox is hidden. Otherwise its state is set from
        ' EnableLogicals, which fires CheckStateChanged and resizes the grids if the state
        ' changes.
        If hyUtils.isHYSYS3 Then
            chkAdjust.Visible = False
        Else
            chkAdjust.CheckState = CType(parent_Renamed.EnableLogicals.Value, System.Windows.Forms.CheckState)
        End If
        cboEntries.Text = vbNullString
        ComponentClass.Text = parent_Renamed.extensionProgID.Value
        parent_Renamed.refreshUnitReportsList(False)
        ' Called directly so the report box is filled even when the selected index does not
        ' change.
        cboUnitReports_SelectedIndexChanged(cboUnitReports, New System.EventArgs())
        If Not m_alreadyDisplayed Then
            m_alreadyDisplayed = True
            ' On the first Display only, a unit with no ports opens its own editor at once,
            ' through the same path as the button.
            If 0 = parent_Renamed.ports_count Then
                cmdViewUOInterface_Click(cmdViewUOInterface, New System.EventArgs())
            End If
        End If
        ' Loads the combo for the preselected connections cell before the form is shown.
        fgConnections_ClickEvent(fgConnections, New System.EventArgs())
        Utils.showUp(Me, amode, False)
        Exit Sub
displayError:
        ' Any failure skips the remaining steps, including showing the form, and pops up the error
        ' text.
        Utils.popUpError(100, "CAPE-OPEN Unit socket", "Error displaying the CAPE-OPEN dialog. " & Err.Description)
    End Sub

    Private Function allStreamsUseCOMThermo() As Boolean
        ' Starts True, so a loop in which every material passes returns True; the first failing
        ' material ends the loop.
        Dim retBool As Boolean = True
        Dim count As Integer
        Dim aMat As MaterialClass
        With parent_Renamed
            If (.materials.Count = 0) Then 'condition added to take care of units without material ports
                ' With no material ports, the answer comes from the flowsheet's fluid package
                ' instead, and it is False unless hyUtils.isHYSYS31 is True.
                retBool = hyUtils.isHYSYS31 And hyUtils.fluidPackUsesCOMThermo(.hContainer.Flowsheet.FluidPackage)
            Else
                ' The materials collection is indexed from 1 here.
                For count = 1 To .materials.Count
                    aMat = .materials.Item(count)
                    If Not aMat.exposesCOMThermoProps Then
                        retBool = False
                        Exit For
                    End If
                Next
            End If
        End With
        Return retBool
    End Function

    Private Sub frmConfigureUnit_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        txtVapor.Text = "None"
        ' The vector form is created once per load and shares this form's parent, so
        ' parent_Renamed must be set before Load fires.
        vectFrm = New frmVectors
        vectFrm.parent_Renamed = parent_Renamed
    End Sub

    Private Sub fgConnections_ClickEvent(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs) Handles fgConnections.Click
        Dim direction As String
        Dim portType As String
        Dim celletta As DataGridViewCell

        ' makes sure we checked something
        If fgConnections.SelectedCells.Count > 0 Then
            ' Get the column/row upper left corner
            celletta = fgConnections.SelectedCells.Item(0)
            colfgConnections = celletta.ColumnIndex
            rowfgConnections = celletta.RowIndex
            portType = FormUtils.getTextFromGrid(fgConnections, celletta.RowIndex, 1)
            direction = FormUtils.getTextFromGrid(fgConnections, celletta.RowIndex, 2)
            ' The combo items are the attachable materials for this port's direction and type. The
            ' text then shows the cell's current value, or is empty for a blank cell.
            parent_Renamed.GenerateAttachables(cboEntries, direction, portType)
            If Not celletta.Value Is Nothing Then
                 cboEntries.Text = celletta.Value.ToString()
            Else
                 cboEntries.Text = String.Empty
            End If
        Else
            cboEntries.Text = String.Empty
        End If
    End Sub

    Private Sub fgConnections_EnterCell(ByVal eventSender As Object, ByVal eventArgs As DataGridViewCellEventArgs) Handles fgConnections.CellEnter
        fgConnections_ClickEvent(fgConnections, New System.EventArgs())
    End Sub

    Private WithEvents fgConnectionsEntry As New DataGridViewTextBoxEditingControl

    Private Sub fgConnections_EditingControlShowing(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewEditingControlShowingEventArgs) Handles fgConnections.EditingControlShowing
        ' Assigning the WithEvents field moves the KeyPress and KeyDown handlers onto the editor
        ' the grid has just created, so keys typed while a cell is in edit mode reach this form's
        ' handlers.
        fgConnectionsEntry = CType(fgConnections.EditingControl, DataGridViewTextBoxEditingControl)
    End Sub

    Private Sub fgConnections_KeyPressEvent(sender As Object, eventArgs As System.Windows.Forms.KeyPressEventArgs) Handles fgConnectionsEntry.KeyPress
        Dim KeyAscii As Char = eventArgs.KeyChar
        Select Case KeyAscii
            ' ChrW(22) is Ctrl+V: the current cell value is copied into the combo and committed by
            ' a synthetic Enter.
            Case ChrW(22) ' enables the pasting of variables also into table cells
                If Not fgConnections.CurrentCell Is Nothing Then
                    If Not fgConnections.CurrentCell.Value Is Nothing Then
                        cboEntries.Text = fgConnections.CurrentCell.Value.ToString()
                    End If
                End If
                cboEntries_KeyPress(cboEntries, New System.Windows.Forms.KeyPressEventArgs(Chr(Keys.Enter)))
            ' Ctrl+C (3) and Ctrl+X (24) do nothing here, so they are not forwarded to the combo.
            Case ChrW(3), ChrW(24) ' Ctrl-c,  Ctrl-x
            Case Else
                If (fgConnections.SelectedCells.Count > 0) Then
                    'get the column/row upper left corner
                    Dim celletta As DataGridViewCell = fgConnections.SelectedCells.Item(0)
                    colfgConnections = celletta.ColumnIndex
                    rowfgConnections = celletta.RowIndex
                End If
                ' Other characters are recorded against the selected cell and then forwarded to
                ' the combo, so typing in the grid edits the shared combo.
                Utils.forwardKeyAscii(eventArgs.KeyChar, cboEntries)
        End Select
    End Sub

    Private Sub fgConnections_keyDownRedirection(eventsender As Object, eventargs As System.Windows.Forms.KeyEventArgs) Handles fgConnections.KeyDown
        ' KeyDown from the grid itself and from its editing control end in the same handler.
        fgConnections_KeyDownEvent(eventsender, eventargs)
    End Sub

    Private Sub fgConnections_KeyDownEvent(sender As Object, eventArgs As System.Windows.Forms.KeyEventArgs) Handles fgConnectionsEntry.KeyDown
        Dim KeyCode As Short = eventArgs.KeyCode
        Dim Shift As Short = eventArgs.Shift
        Dim result As Boolean
        If Not Utils.accelerators(Me, KeyCode, Shift) Then
            '    Do the table handling
            result = FormUtils.clipboardStroke(fgConnections, CShort(eventArgs.KeyCode), eventArgs.Shift, eventArgs.Control)
            If Not result Then
                ' Delete disconnects the material named in column 3 of the recorded row, clears
                ' the combo, and rebuilds the grid and the trace.
                If eventArgs.KeyCode = Keys.Delete Then
                    Dim direction As String = FormUtils.getTextFromGrid(fgConnections, rowfgConnections, 2)
                    Dim portType As String = FormUtils.getTextFromGrid(fgConnections, rowfgConnections, 1)
                    Dim portId As String = FormUtils.getTextFromGrid(fgConnections, rowfgConnections, 0)
                    Dim materialName As String = FormUtils.getTextFromGrid(fgConnections, rowfgConnections, 3)
                    cboEntries.Text = vbNullString
                    parent_Renamed.Disconnect(direction, portType, portId, materialName)
                    parent_Renamed.FillConnectionsMatrix(fgConnections)
                    parent_Renamed.UpdateTraceWindow(txtTrace, True)
                Else
                    ' if the key is escape,deletion,... handle them here
                    Utils.forwardKey(CShort(eventArgs.KeyCode), cboEntries)
                End If
            End If
        End If
    End Sub
    Private Sub fgConnections_LeaveCell(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles fgConnections.CellLeave
        ' Keeps the recorded cell current when focus moves off a cell.
        If (fgConnections.SelectedCells.Count > 0) Then
            'get the column/row upper left corner
            Dim celletta As DataGridViewCell = fgConnections.SelectedCells.Item(0)
            colfgConnections = celletta.ColumnIndex
            rowfgConnections = celletta.RowIndex
        End If
    End Sub
    Private Sub fgVariables_ClickEvent(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs) Handles fgVariables.Click
        Dim var As CO.ICapeOptionParameterSpec
        Dim vartext As String
        If fgVariables.SelectedCells.Count > 0 Then
            ' Get the column/row upper left corner
            Dim celletta As DataGridViewCell = fgVariables.SelectedCells.Item(0)
            colfgVariables = celletta.ColumnIndex
            rowfgVariables = celletta.RowIndex
        End If

        ' Column 1 holds the type label. Boolean and Option rows get a choice list in the combo;
        ' any other type gets an empty list and free typing.
        If FormUtils.getTextFromGrid(fgVariables, rowfgVariables, 1) = "Boolean" Then
            parent_Renamed.GenerateBooleanList(cboEntries)
        ElseIf FormUtils.getTextFromGrid(fgVariables, rowfgVariables, 1) = "Option" Then
            var = parent_Renamed.getParamByName(FormUtils.getTextFromGrid(fgVariables, rowfgVariables, 0)).Specification
            parent_Renamed.OptionListToCombo(cboEntries, var.OptionList)
        Else
            cboEntries.Items.Clear()
        End If
        ' The text is read from the recorded column, which SelectionChanged steers to column 5.
        vartext = FormUtils.getTextFromGrid(fgVariables, rowfgVariables, colfgVariables)
        cboEntries.Text = vartext
    End Sub

    Private Sub fgVariables_EnterCell(ByVal eventSender As Object, ByVal eventArgs As DataGridViewCellEventArgs) Handles fgVariables.CellEnter
        fgVariables_ClickEvent(fgVariables, New System.EventArgs())
    End Sub

    Private WithEvents fgVariablesEntry As New DataGridViewTextBoxEditingControl

    Private Sub fgVariables_EditingControlShowing(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewEditingControlShowingEventArgs) Handles fgVariables.EditingControlShowing
        fgVariablesEntry = CType(fgVariables.EditingControl, DataGridViewTextBoxEditingControl)
    End Sub

    Private Sub fgVariables_KeyPressEvent(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyPressEventArgs) Handles fgVariablesEntry.KeyPress
        Dim KeyAscii As Char = eventArgs.KeyChar
        Select Case KeyAscii
            Case ChrW(22) ' enables the pasting of variables also into table cells
                If Not fgVariables.CurrentCell Is Nothing Then
                    If Not fgVariables.CurrentCell.Value Is Nothing Then
                        cboEntries.Text = fgVariables.CurrentCell.Value.ToString()
                    End If
                End If
                cboEntries_KeyPress(cboEntries, New System.Windows.Forms.KeyPressEventArgs(Chr(Keys.Enter)))
            Case ChrW(3), ChrW(24) ' Ctrl-c,  Ctrl-x
            Case Else
                ' On an array row, any key except Escape opens the vector form instead of being
                ' forwarded.
                If (fgVariables_enterDblClick(eventArgs.KeyChar)) Then
                    ' nothing to do
                Else
                    If (fgVariables.SelectedCells.Count > 0) Then
                        'get the column/row upper left corner
                        Dim celletta As DataGridViewCell = fgVariables.SelectedCells.Item(0)
                        colfgVariables = celletta.ColumnIndex()
                        rowfgVariables = celletta.RowIndex
                    End If
                    Utils.forwardKeyAscii(eventArgs.KeyChar, cboEntries)
                End If
        End Select
    End Sub
    Private Sub fgVariables_LeaveCell(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs) Handles fgVariables.CellLeave
        If (fgVariables.SelectedCells.Count > 0) Then
            'get the column/row upper left corner
            Dim celletta As DataGridViewCell = fgVariables.SelectedCells.Item(0)
            colfgVariables = celletta.ColumnIndex
            rowfgVariables = celletta.RowIndex
        End If
    End Sub

    Private Sub SSTab1_KeyDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles SSTab1.KeyDown
        Dim KeyCode As Short = eventArgs.KeyCode
        Dim Shift As Short = eventArgs.KeyData \ &H10000

        Utils.accelerators(Me, KeyCode, Shift)
    End Sub
    ''' <summary>
    ''' Same accelerator routing, for key codes passed in directly rather than through event args.
    ''' </summary>
    Private Sub SSTab2_KeyDown(ByRef KeyCode As Short, ByRef shift As Short)
        Utils.accelerators(Me, KeyCode, shift)
    End Sub
    Private Sub SSTab3_KeyDown(ByRef KeyCode As Short, ByRef shift As Short)
        Utils.accelerators(Me, KeyCode, shift)
    End Sub
    Private Sub txtTrace_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtTrace.Click
        m_traceText = txtTrace.Text
    End Sub
    Private Sub txtTrace_KeyDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles txtTrace.KeyDown
        Dim KeyCode As Short = eventArgs.KeyCode
        Dim Shift As Short = eventArgs.KeyData \ &H10000
        If Not Utils.accelerators(Me, KeyCode, Shift) Then
            ' Any key that is not an accelerator puts back the text saved at the last click.
            txtTrace.Text = m_traceText
        End If
    End Sub

    Private WithEvents fgAdjustableEntry As New DataGridViewTextBoxEditingControl

    Private Sub fgAdjustable_EditingControlShowing(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewEditingControlShowingEventArgs) Handles fgAdjustable.EditingControlShowing
        fgAdjustableEntry = CType(fgAdjustable.EditingControl, DataGridViewTextBoxEditingControl)
    End Sub

    Private Sub fgAdjustable_KeyDownRedirection(eventSender As Object, eventArgs As System.Windows.Forms.KeyEventArgs) Handles fgAdjustable.KeyDown
        fgAdjustable_KeyDownEvent(eventSender, eventArgs)
    End Sub

    Private Sub fgAdjustable_KeyDownEvent(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles fgAdjustableEntry.KeyDown
        Dim KeyCode As Short = eventArgs.KeyCode
        Dim Shift As Short = eventArgs.Shift
        Utils.accelerators(Me, KeyCode, Shift)
    End Sub

    Private Sub cmdViewUOInterface_KeyDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles cmdViewUOInterface.KeyDown
        Dim KeyCode As Short = eventArgs.KeyCode
        Dim Shift As Short = eventArgs.KeyData \ &H10000
        Utils.accelerators(Me, KeyCode, Shift)
    End Sub
    Private Sub ComponentDescription_KeyDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles ComponentDescription.KeyDown
        Dim KeyCode As Short = eventArgs.KeyCode
        Dim Shift As Short = eventArgs.KeyData \ &H10000
        Utils.accelerators(Me, KeyCode, Shift)
    End Sub

    Private Sub ComponentName_KeyDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles ComponentName.KeyDown
        Dim KeyCode As Short = eventArgs.KeyCode
        Dim Shift As Short = eventArgs.KeyData \ &H10000
        Utils.accelerators(Me, KeyCode, Shift)
    End Sub
    Private Sub frmConfigureUnit_KeyDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        Dim KeyCode As Short = eventArgs.KeyCode
        Dim Shift As Short = eventArgs.KeyData \ &H10000
        Utils.accelerators(Me, KeyCode, Shift)
    End Sub
    Private Sub cmdReset_KeyDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles cmdReset.KeyDown
        Dim KeyCode As Short = eventArgs.KeyCode
        Dim Shift As Short = eventArgs.KeyData \ &H10000
        Utils.accelerators(Me, KeyCode, Shift)
    End Sub
    Private Sub lstLiquid_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles lstLiquid.SelectedIndexChanged
        ' A plain selection change applies the model at once, the same as a double-click.
        lstLiquid_DoubleClick(lstLiquid, New System.EventArgs())
    End Sub
    Private Sub lstVapor_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles lstVapor.SelectedIndexChanged
        lstVapor_DoubleClick(lstVapor, New System.EventArgs())
    End Sub
	Public Sub resetCOMThermo()
        ' Called after each vapour or liquid choice; it passes an empty name to SetCOMThermoModel.
        parent_Renamed.SetCOMThermoModel("")
	End Sub

	Private Sub lstVapor_DoubleClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles lstVapor.DoubleClick
		' Runs only when an item is selected.
		If lstVapor.SelectedItem Is vbNullString = False Then
			Dim selectedModel As String = lstVapor.SelectedItem.ToString
			txtVapor.Text = selectedModel
			' The chosen name is stored in COMTh2Hy.VapPP and converted to a file name for the
			' parent.
			COMTh2Hy.VapPP = selectedModel
            parent_Renamed.vaporModel = COMTh2Hy.COTHmodel2filename(txtVapor.Text, "Vapor")
			resetCOMThermo()
		End If
	End Sub

	Private Sub lstLiquid_DoubleClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles lstLiquid.DoubleClick
		If lstLiquid.SelectedItem Is vbNullString = False Then
			Dim selectedModel As String = lstLiquid.SelectedItem.ToString
			txtLiquid.Text = selectedModel
			' The chosen name is stored in COMTh2Hy.LiqPP and converted to a file name for the
			' parent.
			COMTh2Hy.LiqPP = selectedModel
            parent_Renamed.liquidModel = COMTh2Hy.COTHmodel2filename(txtLiquid.Text, "Liquid")
			resetCOMThermo()
		End If
	End Sub
	Private Sub cmdRefreshXML_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdRefreshXML.Click
		Dim VP_roots() As String
		Dim LP_roots() As String
		Dim PP_roots() As String
		' Unlike a tab change, the button always reloads the XML before it rebuilds both lists and
		' restores the parent's selections.
		COMTh2Hy.LoadXML()
		COMTh2Hy.GetVectors(VP_roots, LP_roots, PP_roots)
		COMTh2Hy.FromVec2List(VP_roots, lstVapor)
		COMTh2Hy.FromVec2List(LP_roots, lstLiquid)
        FormUtils.selectListBox(lstVapor, parent_Renamed.vaporModel, COMTh2Hy.COTHmodelFilenames("Vapor"))
        FormUtils.selectListBox(lstLiquid, parent_Renamed.liquidModel, COMTh2Hy.COTHmodelFilenames("Liquid"))
	End Sub

    Private Sub cmdRefreshXML_KeyDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles cmdRefreshXML.KeyDown
		Dim KeyCode As Short = eventArgs.KeyCode
		Dim Shift As Short = eventArgs.KeyData \ &H10000
		Utils.accelerators(Me, KeyCode, Shift)
	End Sub

    Private Sub lstVapor_KeyDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles lstVapor.KeyDown
		Dim KeyCode As Short = eventArgs.KeyCode
		Dim Shift As Short = eventArgs.KeyData \ &H10000
		Utils.accelerators(Me, KeyCode, Shift)
	End Sub

    Private Sub lstLiquid_KeyDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles lstLiquid.KeyDown
		Dim KeyCode As Short = eventArgs.KeyCode
		Dim Shift As Short = eventArgs.KeyData \ &H10000
		Utils.accelerators(Me, KeyCode, Shift)
	End Sub

    Private Sub txtVapor_KeyDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles txtVapor.KeyDown
		Dim KeyCode As Short = eventArgs.KeyCode
		Dim Shift As Short = eventArgs.KeyData \ &H10000
		Utils.accelerators(Me, KeyCode, Shift)
	End Sub

    Private Sub txtLiquid_KeyDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles txtLiquid.KeyDown
		Dim KeyCode As Short = eventArgs.KeyCode
		Dim Shift As Short = eventArgs.KeyData \ &H10000
		Utils.accelerators(Me, KeyCode, Shift)
	End Sub

    Private Sub cboUnitReports_KeyDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles cboUnitReports.KeyDown
		Dim KeyCode As Short = eventArgs.KeyCode
		Dim Shift As Short = eventArgs.KeyData \ &H10000
		Utils.accelerators(Me, KeyCode, Shift)
	End Sub

    Private Sub txtUnitReport_KeyDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles txtUnitReport.KeyDown
		Dim KeyCode As Short = eventArgs.KeyCode
		Dim Shift As Short = eventArgs.KeyData \ &H10000
		Utils.accelerators(Me, KeyCode, Shift)
	End Sub

	Private Sub cmdTriggerSolver_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        parent_Renamed.TriggerSolver()
	End Sub

    Private Sub fgVariables_SelectionChanged(sender As Object, e As EventArgs) Handles fgVariables.SelectionChanged
        If Not fgVariables.CurrentCell Is Nothing Then
            ' Column 5 is the only column a user can land on. Setting CurrentCell raises
            ' SelectionChanged again, but 5 is not below 5, so the redirect happens only once.
            If fgVariables.CurrentCell.ColumnIndex < 5 Then
                fgVariables.CurrentCell = fgVariables.Rows(fgVariables.CurrentCell.RowIndex).Cells(5)
            End If
        End If
    End Sub

    Private Sub fgConnections_SelectionChanged(sender As Object, e As EventArgs) Handles fgConnections.SelectionChanged
        If Not fgConnections.CurrentCell Is Nothing Then
            ' Same rule for the connections grid: any selection left of column 3 moves to column 3
            ' of the same row.
            If fgConnections.CurrentCell.ColumnIndex < 3 Then
                fgConnections.CurrentCell = fgConnections.Rows(fgConnections.CurrentCell.RowIndex).Cells(3)
            End If
        End If
    End Sub
End Class

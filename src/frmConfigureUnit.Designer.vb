<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmConfigureUnit
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal Disposing As Boolean)
        Static fTerminateCalled As Boolean
        If Disposing Then
            If Not fTerminateCalled Then
                Me.Form_Terminate_Renamed()
                fTerminateCalled = True
            End If
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(Disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Public ToolTip1 As System.Windows.Forms.ToolTip
    Public WithEvents cmdViewUOInterface As System.Windows.Forms.Button
    Public WithEvents txtTrace As System.Windows.Forms.TextBox
    Public WithEvents cboEntries As System.Windows.Forms.ComboBox
    Public WithEvents fgConnections As System.Windows.Forms.DataGridView
    Public WithEvents Frame1 As System.Windows.Forms.GroupBox
    Public WithEvents _SSTab1_TabPage0 As System.Windows.Forms.TabPage
    Public WithEvents cmdReset As System.Windows.Forms.Button
    Public WithEvents chkAdjust As System.Windows.Forms.CheckBox
    Public WithEvents fgAdjustable As System.Windows.Forms.DataGridView
    Public WithEvents fgVariables As System.Windows.Forms.DataGridView
    Public WithEvents Frame3 As System.Windows.Forms.GroupBox
    Public WithEvents _SSTab1_TabPage1 As System.Windows.Forms.TabPage
    Public WithEvents ComponentDescription As System.Windows.Forms.TextBox
    Public WithEvents ComponentName As System.Windows.Forms.TextBox
    Public WithEvents ComponentClass As System.Windows.Forms.TextBox
    Public WithEvents txtNotes As System.Windows.Forms.TextBox
    Public WithEvents txtUnitReport As System.Windows.Forms.TextBox
    Public WithEvents cboUnitReports As System.Windows.Forms.ComboBox
    Public WithEvents lblUnitType As System.Windows.Forms.Label
    Public WithEvents Label4 As System.Windows.Forms.Label
    Public WithEvents lblReport As System.Windows.Forms.Label
    Public WithEvents Label2 As System.Windows.Forms.Label
    Public WithEvents Label3 As System.Windows.Forms.Label
    Public WithEvents Label1 As System.Windows.Forms.Label
    Public WithEvents Frame2 As System.Windows.Forms.GroupBox
    Public WithEvents _SSTab1_TabPage2 As System.Windows.Forms.TabPage
    Public WithEvents lblLiquid As System.Windows.Forms.Label
    Public WithEvents lblVapor As System.Windows.Forms.Label
    Public WithEvents lblFile As System.Windows.Forms.Label
    Public WithEvents lblThermoDescription As System.Windows.Forms.Label
    Public WithEvents txtLiquid As System.Windows.Forms.TextBox
    Public WithEvents txtVapor As System.Windows.Forms.TextBox
    Public WithEvents cmdRefreshXML As System.Windows.Forms.Button
    Public WithEvents lstLiquid As System.Windows.Forms.ListBox
    Public WithEvents lstVapor As System.Windows.Forms.ListBox
    Public WithEvents txtFilename As System.Windows.Forms.TextBox
    Public WithEvents _SSTab1_TabPage3 As System.Windows.Forms.TabPage
    Public WithEvents SSTab1 As System.Windows.Forms.TabControl
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmConfigureUnit))
        Me.ToolTip1 = New System.Windows.Forms.ToolTip()
        Me.cmdViewUOInterface = New System.Windows.Forms.Button()
        Me.txtTrace = New System.Windows.Forms.TextBox()
        Me.cboEntries = New System.Windows.Forms.ComboBox()
        Me.SSTab1 = New System.Windows.Forms.TabControl()
        Me._SSTab1_TabPage0 = New System.Windows.Forms.TabPage()
        Me.Frame1 = New System.Windows.Forms.GroupBox()
        Me.fgConnections = New System.Windows.Forms.DataGridView()
        Me.PortID = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.PortType = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Direction = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.MaterialName = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me._SSTab1_TabPage1 = New System.Windows.Forms.TabPage()
        Me.Frame3 = New System.Windows.Forms.GroupBox()
        Me.cmdReset = New System.Windows.Forms.Button()
        Me.chkAdjust = New System.Windows.Forms.CheckBox()
        Me.fgAdjustable = New System.Windows.Forms.DataGridView()
        Me.UnitVariablesName = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ExportableVariablesName = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.fgVariables = New System.Windows.Forms.DataGridView()
        Me.varName = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Type = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Mode = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.LowerBound = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.UpperBound = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Value = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Validation = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me._SSTab1_TabPage2 = New System.Windows.Forms.TabPage()
        Me.ComponentDescription = New System.Windows.Forms.TextBox()
        Me.ComponentName = New System.Windows.Forms.TextBox()
        Me.Frame2 = New System.Windows.Forms.GroupBox()
        Me.ComponentClass = New System.Windows.Forms.TextBox()
        Me.txtNotes = New System.Windows.Forms.TextBox()
        Me.txtUnitReport = New System.Windows.Forms.TextBox()
        Me.cboUnitReports = New System.Windows.Forms.ComboBox()
        Me.lblUnitType = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.lblReport = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me._SSTab1_TabPage3 = New System.Windows.Forms.TabPage()
        Me.lblLiquid = New System.Windows.Forms.Label()
        Me.lblVapor = New System.Windows.Forms.Label()
        Me.lblFile = New System.Windows.Forms.Label()
        Me.lblThermoDescription = New System.Windows.Forms.Label()
        Me.txtLiquid = New System.Windows.Forms.TextBox()
        Me.txtVapor = New System.Windows.Forms.TextBox()
        Me.cmdRefreshXML = New System.Windows.Forms.Button()
        Me.lstLiquid = New System.Windows.Forms.ListBox()
        Me.lstVapor = New System.Windows.Forms.ListBox()
        Me.txtFilename = New System.Windows.Forms.TextBox()
        Me.SSTab1.SuspendLayout()
        Me._SSTab1_TabPage0.SuspendLayout()
        Me.Frame1.SuspendLayout()
        CType(Me.fgConnections, System.ComponentModel.ISupportInitialize).BeginInit()
        Me._SSTab1_TabPage1.SuspendLayout()
        Me.Frame3.SuspendLayout()
        CType(Me.fgAdjustable, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.fgVariables, System.ComponentModel.ISupportInitialize).BeginInit()
        Me._SSTab1_TabPage2.SuspendLayout()
        Me.Frame2.SuspendLayout()
        Me._SSTab1_TabPage3.SuspendLayout()
        Me.SuspendLayout()
        '
        'cmdViewUOInterface
        '
        Me.cmdViewUOInterface.BackColor = System.Drawing.SystemColors.Control
        Me.cmdViewUOInterface.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdViewUOInterface.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdViewUOInterface.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdViewUOInterface.Location = New System.Drawing.Point(504, 432)
        Me.cmdViewUOInterface.Name = "cmdViewUOInterface"
        Me.cmdViewUOInterface.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdViewUOInterface.Size = New System.Drawing.Size(113, 25)
        Me.cmdViewUOInterface.TabIndex = 0
        Me.cmdViewUOInterface.Text = "&Show Unit GUI"
        Me.cmdViewUOInterface.UseVisualStyleBackColor = False
        '
        'txtTrace
        '
        Me.txtTrace.AcceptsReturn = True
        Me.txtTrace.BackColor = System.Drawing.Color.Red
        Me.txtTrace.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtTrace.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtTrace.ForeColor = System.Drawing.Color.Black
        Me.txtTrace.Location = New System.Drawing.Point(8, 434)
        Me.txtTrace.MaxLength = 0
        Me.txtTrace.Multiline = True
        Me.txtTrace.Name = "txtTrace"
        Me.txtTrace.ReadOnly = True
        Me.txtTrace.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtTrace.Size = New System.Drawing.Size(489, 20)
        Me.txtTrace.TabIndex = 14
        Me.txtTrace.TabStop = False
        Me.txtTrace.Text = "Need to be Validated"
        Me.txtTrace.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'cboEntries
        '
        Me.cboEntries.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.cboEntries.Cursor = System.Windows.Forms.Cursors.Default
        Me.cboEntries.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cboEntries.ForeColor = System.Drawing.Color.Blue
        Me.cboEntries.Location = New System.Drawing.Point(317, 3)
        Me.cboEntries.Name = "cboEntries"
        Me.cboEntries.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cboEntries.Size = New System.Drawing.Size(305, 22)
        Me.cboEntries.Sorted = True
        Me.cboEntries.TabIndex = 5
        '
        'SSTab1
        '
        Me.SSTab1.Controls.Add(Me._SSTab1_TabPage0)
        Me.SSTab1.Controls.Add(Me._SSTab1_TabPage1)
        Me.SSTab1.Controls.Add(Me._SSTab1_TabPage2)
        Me.SSTab1.Controls.Add(Me._SSTab1_TabPage3)
        Me.SSTab1.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.SSTab1.ItemSize = New System.Drawing.Size(42, 25)
        Me.SSTab1.Location = New System.Drawing.Point(0, 0)
        Me.SSTab1.Multiline = True
        Me.SSTab1.Name = "SSTab1"
        Me.SSTab1.SelectedIndex = 0
        Me.SSTab1.Size = New System.Drawing.Size(625, 427)
        Me.SSTab1.TabIndex = 6
        '
        '_SSTab1_TabPage0
        '
        Me._SSTab1_TabPage0.Controls.Add(Me.Frame1)
        Me._SSTab1_TabPage0.Location = New System.Drawing.Point(4, 29)
        Me._SSTab1_TabPage0.Name = "_SSTab1_TabPage0"
        Me._SSTab1_TabPage0.Size = New System.Drawing.Size(617, 394)
        Me._SSTab1_TabPage0.TabIndex = 0
        Me._SSTab1_TabPage0.Text = "Material Connections"
        '
        'Frame1
        '
        Me.Frame1.BackColor = System.Drawing.SystemColors.Control
        Me.Frame1.Controls.Add(Me.fgConnections)
        Me.Frame1.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Frame1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Frame1.Location = New System.Drawing.Point(8, 8)
        Me.Frame1.Name = "Frame1"
        Me.Frame1.Padding = New System.Windows.Forms.Padding(0)
        Me.Frame1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Frame1.Size = New System.Drawing.Size(607, 374)
        Me.Frame1.TabIndex = 15
        Me.Frame1.TabStop = False
        Me.Frame1.Text = " Feed, Product Streams and Material Ports"
        '
        'fgConnections
        '
        Me.fgConnections.AllowUserToAddRows = False
        Me.fgConnections.AllowUserToDeleteRows = False
        Me.fgConnections.AllowUserToResizeRows = False
        Me.fgConnections.BackgroundColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.fgConnections.ClipboardCopyMode = System.Windows.Forms.DataGridViewClipboardCopyMode.EnableWithoutHeaderText
        Me.fgConnections.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.PortID, Me.PortType, Me.Direction, Me.MaterialName})
        Me.fgConnections.Location = New System.Drawing.Point(23, 24)
        Me.fgConnections.MultiSelect = False
        Me.fgConnections.Name = "fgConnections"
        Me.fgConnections.RowHeadersVisible = False
        Me.fgConnections.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.CellSelect
        Me.fgConnections.Size = New System.Drawing.Size(569, 334)
        Me.fgConnections.TabIndex = 8
        '
        'PortID
        '
        Me.PortID.Frozen = True
        Me.PortID.HeaderText = "Port ID"
        Me.PortID.Name = "PortID"
        Me.PortID.ReadOnly = True
        Me.PortID.Width = 180
        '
        'PortType
        '
        Me.PortType.Frozen = True
        Me.PortType.HeaderText = "Port type"
        Me.PortType.Name = "PortType"
        Me.PortType.ReadOnly = True
        '
        'Direction
        '
        Me.Direction.Frozen = True
        Me.Direction.HeaderText = "Direction"
        Me.Direction.Name = "Direction"
        Me.Direction.ReadOnly = True
        '
        'MaterialName
        '
        Me.MaterialName.HeaderText = "Material name"
        Me.MaterialName.Name = "MaterialName"
        Me.MaterialName.Width = 180
        '
        '_SSTab1_TabPage1
        '
        Me._SSTab1_TabPage1.Controls.Add(Me.Frame3)
        Me._SSTab1_TabPage1.Location = New System.Drawing.Point(4, 29)
        Me._SSTab1_TabPage1.Name = "_SSTab1_TabPage1"
        Me._SSTab1_TabPage1.Size = New System.Drawing.Size(617, 394)
        Me._SSTab1_TabPage1.TabIndex = 1
        Me._SSTab1_TabPage1.Text = "Unit Variables"
        '
        'Frame3
        '
        Me.Frame3.BackColor = System.Drawing.SystemColors.Control
        Me.Frame3.Controls.Add(Me.cmdReset)
        Me.Frame3.Controls.Add(Me.chkAdjust)
        Me.Frame3.Controls.Add(Me.fgAdjustable)
        Me.Frame3.Controls.Add(Me.fgVariables)
        Me.Frame3.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Frame3.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Frame3.Location = New System.Drawing.Point(8, 8)
        Me.Frame3.Name = "Frame3"
        Me.Frame3.Padding = New System.Windows.Forms.Padding(0)
        Me.Frame3.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Frame3.Size = New System.Drawing.Size(607, 374)
        Me.Frame3.TabIndex = 16
        Me.Frame3.TabStop = False
        Me.Frame3.Text = "Unit Specific Data and Public Variables"
        '
        'cmdReset
        '
        Me.cmdReset.BackColor = System.Drawing.SystemColors.Control
        Me.cmdReset.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdReset.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdReset.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdReset.Location = New System.Drawing.Point(445, 336)
        Me.cmdReset.Name = "cmdReset"
        Me.cmdReset.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdReset.Size = New System.Drawing.Size(132, 25)
        Me.cmdReset.TabIndex = 21
        Me.cmdReset.Text = "Reset Parameters"
        Me.cmdReset.UseVisualStyleBackColor = False
        '
        'chkAdjust
        '
        Me.chkAdjust.BackColor = System.Drawing.SystemColors.Control
        Me.chkAdjust.Cursor = System.Windows.Forms.Cursors.Default
        Me.chkAdjust.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkAdjust.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkAdjust.Location = New System.Drawing.Point(24, 344)
        Me.chkAdjust.Name = "chkAdjust"
        Me.chkAdjust.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.chkAdjust.Size = New System.Drawing.Size(289, 17)
        Me.chkAdjust.TabIndex = 20
        Me.chkAdjust.Text = "Enable Logical operations"
        Me.chkAdjust.UseVisualStyleBackColor = False
        '
        'fgAdjustable
        '
        Me.fgAdjustable.AllowUserToAddRows = False
        Me.fgAdjustable.AllowUserToDeleteRows = False
        Me.fgAdjustable.AllowUserToResizeRows = False
        Me.fgAdjustable.BackgroundColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.fgAdjustable.ClipboardCopyMode = System.Windows.Forms.DataGridViewClipboardCopyMode.EnableWithoutHeaderText
        Me.fgAdjustable.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.UnitVariablesName, Me.ExportableVariablesName})
        Me.fgAdjustable.Location = New System.Drawing.Point(16, 254)
        Me.fgAdjustable.MultiSelect = False
        Me.fgAdjustable.Name = "fgAdjustable"
        Me.fgAdjustable.RowHeadersVisible = False
        Me.fgAdjustable.Size = New System.Drawing.Size(406, 73)
        Me.fgAdjustable.TabIndex = 19
        Me.fgAdjustable.Visible = False
        '
        'UnitVariablesName
        '
        Me.UnitVariablesName.HeaderText = "Unit Variable's Name"
        Me.UnitVariablesName.Name = "UnitVariablesName"
        Me.UnitVariablesName.Width = 200
        '
        'ExportableVariablesName
        '
        Me.ExportableVariablesName.HeaderText = "Exportable Variable's Name"
        Me.ExportableVariablesName.Name = "ExportableVariablesName"
        Me.ExportableVariablesName.Width = 200
        '
        'fgVariables
        '
        Me.fgVariables.AllowUserToAddRows = False
        Me.fgVariables.AllowUserToDeleteRows = False
        Me.fgVariables.AllowUserToResizeRows = False
        Me.fgVariables.BackgroundColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.fgVariables.ClipboardCopyMode = System.Windows.Forms.DataGridViewClipboardCopyMode.EnableWithoutHeaderText
        Me.fgVariables.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.varName, Me.Type, Me.Mode, Me.LowerBound, Me.UpperBound, Me.Value, Me.Validation})
        Me.fgVariables.Location = New System.Drawing.Point(16, 24)
        Me.fgVariables.MultiSelect = False
        Me.fgVariables.Name = "fgVariables"
        Me.fgVariables.RowHeadersVisible = False
        Me.fgVariables.Size = New System.Drawing.Size(575, 303)
        Me.fgVariables.TabIndex = 9
        '
        'varName
        '
        Me.varName.Frozen = True
        Me.varName.HeaderText = "Name"
        Me.varName.Name = "varName"
        Me.varName.ReadOnly = True
        Me.varName.Width = 150
        '
        'Type
        '
        Me.Type.Frozen = True
        Me.Type.HeaderText = "Type"
        Me.Type.Name = "Type"
        Me.Type.ReadOnly = True
        Me.Type.Width = 50
        '
        'Mode
        '
        Me.Mode.Frozen = True
        Me.Mode.HeaderText = "Mode"
        Me.Mode.Name = "Mode"
        Me.Mode.ReadOnly = True
        Me.Mode.Width = 40
        '
        'LowerBound
        '
        Me.LowerBound.Frozen = True
        Me.LowerBound.HeaderText = "Lower bound"
        Me.LowerBound.Name = "LowerBound"
        Me.LowerBound.ReadOnly = True
        Me.LowerBound.Width = 80
        '
        'UpperBound
        '
        Me.UpperBound.Frozen = True
        Me.UpperBound.HeaderText = "Upper bound"
        Me.UpperBound.Name = "UpperBound"
        Me.UpperBound.ReadOnly = True
        Me.UpperBound.Width = 80
        '
        'Value
        '
        Me.Value.HeaderText = "Value"
        Me.Value.Name = "Value"
        '
        'Validation
        '
        Me.Validation.HeaderText = "Validation"
        Me.Validation.Name = "Validation"
        Me.Validation.Width = 150
        '
        '_SSTab1_TabPage2
        '
        Me._SSTab1_TabPage2.Controls.Add(Me.ComponentDescription)
        Me._SSTab1_TabPage2.Controls.Add(Me.ComponentName)
        Me._SSTab1_TabPage2.Controls.Add(Me.Frame2)
        Me._SSTab1_TabPage2.Location = New System.Drawing.Point(4, 29)
        Me._SSTab1_TabPage2.Name = "_SSTab1_TabPage2"
        Me._SSTab1_TabPage2.Size = New System.Drawing.Size(617, 394)
        Me._SSTab1_TabPage2.TabIndex = 2
        Me._SSTab1_TabPage2.Text = "General"
        '
        'ComponentDescription
        '
        Me.ComponentDescription.AcceptsReturn = True
        Me.ComponentDescription.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.ComponentDescription.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.ComponentDescription.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ComponentDescription.ForeColor = System.Drawing.Color.Blue
        Me.ComponentDescription.Location = New System.Drawing.Point(136, 88)
        Me.ComponentDescription.MaxLength = 0
        Me.ComponentDescription.Multiline = True
        Me.ComponentDescription.Name = "ComponentDescription"
        Me.ComponentDescription.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ComponentDescription.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.ComponentDescription.Size = New System.Drawing.Size(465, 67)
        Me.ComponentDescription.TabIndex = 11
        '
        'ComponentName
        '
        Me.ComponentName.AcceptsReturn = True
        Me.ComponentName.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.ComponentName.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.ComponentName.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ComponentName.ForeColor = System.Drawing.Color.Blue
        Me.ComponentName.Location = New System.Drawing.Point(136, 64)
        Me.ComponentName.MaxLength = 0
        Me.ComponentName.Name = "ComponentName"
        Me.ComponentName.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ComponentName.Size = New System.Drawing.Size(233, 20)
        Me.ComponentName.TabIndex = 10
        '
        'Frame2
        '
        Me.Frame2.BackColor = System.Drawing.SystemColors.Control
        Me.Frame2.Controls.Add(Me.ComponentClass)
        Me.Frame2.Controls.Add(Me.txtNotes)
        Me.Frame2.Controls.Add(Me.txtUnitReport)
        Me.Frame2.Controls.Add(Me.cboUnitReports)
        Me.Frame2.Controls.Add(Me.lblUnitType)
        Me.Frame2.Controls.Add(Me.Label4)
        Me.Frame2.Controls.Add(Me.lblReport)
        Me.Frame2.Controls.Add(Me.Label2)
        Me.Frame2.Controls.Add(Me.Label3)
        Me.Frame2.Controls.Add(Me.Label1)
        Me.Frame2.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Frame2.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Frame2.Location = New System.Drawing.Point(8, 9)
        Me.Frame2.Name = "Frame2"
        Me.Frame2.Padding = New System.Windows.Forms.Padding(0)
        Me.Frame2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Frame2.Size = New System.Drawing.Size(607, 374)
        Me.Frame2.TabIndex = 17
        Me.Frame2.TabStop = False
        Me.Frame2.Text = "General properties"
        '
        'ComponentClass
        '
        Me.ComponentClass.AcceptsReturn = True
        Me.ComponentClass.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.ComponentClass.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.ComponentClass.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ComponentClass.ForeColor = System.Drawing.SystemColors.WindowText
        Me.ComponentClass.Location = New System.Drawing.Point(128, 32)
        Me.ComponentClass.MaxLength = 0
        Me.ComponentClass.Name = "ComponentClass"
        Me.ComponentClass.ReadOnly = True
        Me.ComponentClass.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ComponentClass.Size = New System.Drawing.Size(233, 20)
        Me.ComponentClass.TabIndex = 35
        Me.ComponentClass.TabStop = False
        '
        'txtNotes
        '
        Me.txtNotes.AcceptsReturn = True
        Me.txtNotes.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.txtNotes.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtNotes.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtNotes.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtNotes.Location = New System.Drawing.Point(496, 208)
        Me.txtNotes.MaxLength = 0
        Me.txtNotes.Multiline = True
        Me.txtNotes.Name = "txtNotes"
        Me.txtNotes.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtNotes.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtNotes.Size = New System.Drawing.Size(97, 153)
        Me.txtNotes.TabIndex = 22
        Me.txtNotes.Text = "Removed because notes can alerady be typed in Unit description" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10)
        Me.txtNotes.Visible = False
        '
        'txtUnitReport
        '
        Me.txtUnitReport.AcceptsReturn = True
        Me.txtUnitReport.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.txtUnitReport.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtUnitReport.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtUnitReport.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtUnitReport.Location = New System.Drawing.Point(24, 216)
        Me.txtUnitReport.MaxLength = 0
        Me.txtUnitReport.Multiline = True
        Me.txtUnitReport.Name = "txtUnitReport"
        Me.txtUnitReport.ReadOnly = True
        Me.txtUnitReport.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtUnitReport.ScrollBars = System.Windows.Forms.ScrollBars.Both
        Me.txtUnitReport.Size = New System.Drawing.Size(569, 145)
        Me.txtUnitReport.TabIndex = 13
        Me.txtUnitReport.WordWrap = False
        '
        'cboUnitReports
        '
        Me.cboUnitReports.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.cboUnitReports.Cursor = System.Windows.Forms.Cursors.Default
        Me.cboUnitReports.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cboUnitReports.ForeColor = System.Drawing.SystemColors.WindowText
        Me.cboUnitReports.Location = New System.Drawing.Point(256, 160)
        Me.cboUnitReports.Name = "cboUnitReports"
        Me.cboUnitReports.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cboUnitReports.Size = New System.Drawing.Size(297, 22)
        Me.cboUnitReports.TabIndex = 12
        Me.cboUnitReports.Text = "Combo1"
        '
        'lblUnitType
        '
        Me.lblUnitType.BackColor = System.Drawing.SystemColors.Control
        Me.lblUnitType.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblUnitType.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblUnitType.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblUnitType.Location = New System.Drawing.Point(24, 32)
        Me.lblUnitType.Name = "lblUnitType"
        Me.lblUnitType.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblUnitType.Size = New System.Drawing.Size(57, 17)
        Me.lblUnitType.TabIndex = 34
        Me.lblUnitType.Text = "Unit Type"
        '
        'Label4
        '
        Me.Label4.BackColor = System.Drawing.SystemColors.Control
        Me.Label4.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label4.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label4.Location = New System.Drawing.Point(24, 192)
        Me.Label4.Name = "Label4"
        Me.Label4.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label4.Size = New System.Drawing.Size(329, 25)
        Me.Label4.TabIndex = 33
        Me.Label4.Text = "Report result from LAST unit execution"
        '
        'lblReport
        '
        Me.lblReport.BackColor = System.Drawing.SystemColors.Control
        Me.lblReport.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblReport.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblReport.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblReport.Location = New System.Drawing.Point(24, 160)
        Me.lblReport.Name = "lblReport"
        Me.lblReport.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblReport.Size = New System.Drawing.Size(449, 17)
        Me.lblReport.TabIndex = 32
        Me.lblReport.Text = "Report to be integrated in the HYSYS Report"
        '
        'Label2
        '
        Me.Label2.BackColor = System.Drawing.SystemColors.Control
        Me.Label2.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label2.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label2.Location = New System.Drawing.Point(24, 88)
        Me.Label2.Name = "Label2"
        Me.Label2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label2.Size = New System.Drawing.Size(89, 17)
        Me.Label2.TabIndex = 30
        Me.Label2.Text = "Unit description"
        '
        'Label3
        '
        Me.Label3.BackColor = System.Drawing.SystemColors.Control
        Me.Label3.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label3.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label3.Location = New System.Drawing.Point(512, 184)
        Me.Label3.Name = "Label3"
        Me.Label3.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label3.Size = New System.Drawing.Size(49, 17)
        Me.Label3.TabIndex = 29
        Me.Label3.Text = "Notes"
        Me.Label3.Visible = False
        '
        'Label1
        '
        Me.Label1.BackColor = System.Drawing.SystemColors.Control
        Me.Label1.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label1.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label1.Location = New System.Drawing.Point(24, 56)
        Me.Label1.Name = "Label1"
        Me.Label1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label1.Size = New System.Drawing.Size(65, 17)
        Me.Label1.TabIndex = 18
        Me.Label1.Text = "Unit Name"
        '
        '_SSTab1_TabPage3
        '
        Me._SSTab1_TabPage3.Controls.Add(Me.lblLiquid)
        Me._SSTab1_TabPage3.Controls.Add(Me.lblVapor)
        Me._SSTab1_TabPage3.Controls.Add(Me.lblFile)
        Me._SSTab1_TabPage3.Controls.Add(Me.lblThermoDescription)
        Me._SSTab1_TabPage3.Controls.Add(Me.txtLiquid)
        Me._SSTab1_TabPage3.Controls.Add(Me.txtVapor)
        Me._SSTab1_TabPage3.Controls.Add(Me.cmdRefreshXML)
        Me._SSTab1_TabPage3.Controls.Add(Me.lstLiquid)
        Me._SSTab1_TabPage3.Controls.Add(Me.lstVapor)
        Me._SSTab1_TabPage3.Controls.Add(Me.txtFilename)
        Me._SSTab1_TabPage3.Location = New System.Drawing.Point(4, 29)
        Me._SSTab1_TabPage3.Name = "_SSTab1_TabPage3"
        Me._SSTab1_TabPage3.Size = New System.Drawing.Size(617, 394)
        Me._SSTab1_TabPage3.TabIndex = 3
        Me._SSTab1_TabPage3.Text = "Thermo"
        '
        'lblLiquid
        '
        Me.lblLiquid.BackColor = System.Drawing.SystemColors.Control
        Me.lblLiquid.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblLiquid.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblLiquid.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblLiquid.Location = New System.Drawing.Point(256, 72)
        Me.lblLiquid.Name = "lblLiquid"
        Me.lblLiquid.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblLiquid.Size = New System.Drawing.Size(137, 17)
        Me.lblLiquid.TabIndex = 25
        Me.lblLiquid.Text = "Liquid"
        '
        'lblVapor
        '
        Me.lblVapor.BackColor = System.Drawing.SystemColors.Control
        Me.lblVapor.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblVapor.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblVapor.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblVapor.Location = New System.Drawing.Point(32, 72)
        Me.lblVapor.Name = "lblVapor"
        Me.lblVapor.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblVapor.Size = New System.Drawing.Size(137, 17)
        Me.lblVapor.TabIndex = 26
        Me.lblVapor.Text = "Vapor"
        '
        'lblFile
        '
        Me.lblFile.BackColor = System.Drawing.SystemColors.Control
        Me.lblFile.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblFile.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblFile.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblFile.Location = New System.Drawing.Point(520, 176)
        Me.lblFile.Name = "lblFile"
        Me.lblFile.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblFile.Size = New System.Drawing.Size(25, 17)
        Me.lblFile.TabIndex = 28
        Me.lblFile.Text = "File:"
        Me.lblFile.Visible = False
        '
        'lblThermoDescription
        '
        Me.lblThermoDescription.BackColor = System.Drawing.SystemColors.Control
        Me.lblThermoDescription.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblThermoDescription.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblThermoDescription.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblThermoDescription.Location = New System.Drawing.Point(24, 16)
        Me.lblThermoDescription.Name = "lblThermoDescription"
        Me.lblThermoDescription.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblThermoDescription.Size = New System.Drawing.Size(577, 57)
        Me.lblThermoDescription.TabIndex = 31
        Me.lblThermoDescription.Text = "COMThermo models"
        '
        'txtLiquid
        '
        Me.txtLiquid.AcceptsReturn = True
        Me.txtLiquid.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.txtLiquid.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtLiquid.Enabled = False
        Me.txtLiquid.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtLiquid.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtLiquid.Location = New System.Drawing.Point(256, 96)
        Me.txtLiquid.MaxLength = 0
        Me.txtLiquid.Name = "txtLiquid"
        Me.txtLiquid.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtLiquid.Size = New System.Drawing.Size(177, 20)
        Me.txtLiquid.TabIndex = 3
        Me.txtLiquid.Text = "None"
        '
        'txtVapor
        '
        Me.txtVapor.AcceptsReturn = True
        Me.txtVapor.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.txtVapor.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtVapor.Enabled = False
        Me.txtVapor.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtVapor.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtVapor.Location = New System.Drawing.Point(32, 96)
        Me.txtVapor.MaxLength = 0
        Me.txtVapor.Name = "txtVapor"
        Me.txtVapor.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtVapor.Size = New System.Drawing.Size(177, 20)
        Me.txtVapor.TabIndex = 1
        Me.txtVapor.Text = "None"
        '
        'cmdRefreshXML
        '
        Me.cmdRefreshXML.BackColor = System.Drawing.SystemColors.Control
        Me.cmdRefreshXML.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdRefreshXML.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdRefreshXML.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdRefreshXML.Location = New System.Drawing.Point(463, 344)
        Me.cmdRefreshXML.Name = "cmdRefreshXML"
        Me.cmdRefreshXML.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdRefreshXML.Size = New System.Drawing.Size(106, 33)
        Me.cmdRefreshXML.TabIndex = 24
        Me.cmdRefreshXML.Text = "Refresh XML files"
        Me.cmdRefreshXML.UseVisualStyleBackColor = False
        Me.cmdRefreshXML.Visible = False
        '
        'lstLiquid
        '
        Me.lstLiquid.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.lstLiquid.Cursor = System.Windows.Forms.Cursors.Default
        Me.lstLiquid.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lstLiquid.ForeColor = System.Drawing.SystemColors.WindowText
        Me.lstLiquid.ItemHeight = 14
        Me.lstLiquid.Location = New System.Drawing.Point(256, 128)
        Me.lstLiquid.Name = "lstLiquid"
        Me.lstLiquid.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lstLiquid.Size = New System.Drawing.Size(177, 214)
        Me.lstLiquid.TabIndex = 4
        '
        'lstVapor
        '
        Me.lstVapor.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.lstVapor.Cursor = System.Windows.Forms.Cursors.Default
        Me.lstVapor.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lstVapor.ForeColor = System.Drawing.SystemColors.WindowText
        Me.lstVapor.ItemHeight = 14
        Me.lstVapor.Location = New System.Drawing.Point(32, 128)
        Me.lstVapor.Name = "lstVapor"
        Me.lstVapor.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lstVapor.Size = New System.Drawing.Size(177, 214)
        Me.lstVapor.TabIndex = 2
        '
        'txtFilename
        '
        Me.txtFilename.AcceptsReturn = True
        Me.txtFilename.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.txtFilename.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtFilename.Enabled = False
        Me.txtFilename.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtFilename.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtFilename.Location = New System.Drawing.Point(440, 128)
        Me.txtFilename.MaxLength = 0
        Me.txtFilename.Name = "txtFilename"
        Me.txtFilename.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtFilename.Size = New System.Drawing.Size(145, 20)
        Me.txtFilename.TabIndex = 27
        Me.txtFilename.Visible = False
        '
        'frmConfigureUnit
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 14.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.ClientSize = New System.Drawing.Size(626, 462)
        Me.Controls.Add(Me.cmdViewUOInterface)
        Me.Controls.Add(Me.txtTrace)
        Me.Controls.Add(Me.cboEntries)
        Me.Controls.Add(Me.SSTab1)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ForeColor = System.Drawing.Color.Black
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Location = New System.Drawing.Point(-12, 218)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmConfigureUnit"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Connection Manager"
        Me.SSTab1.ResumeLayout(False)
        Me._SSTab1_TabPage0.ResumeLayout(False)
        Me.Frame1.ResumeLayout(False)
        CType(Me.fgConnections, System.ComponentModel.ISupportInitialize).EndInit()
        Me._SSTab1_TabPage1.ResumeLayout(False)
        Me.Frame3.ResumeLayout(False)
        CType(Me.fgAdjustable, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.fgVariables, System.ComponentModel.ISupportInitialize).EndInit()
        Me._SSTab1_TabPage2.ResumeLayout(False)
        Me._SSTab1_TabPage2.PerformLayout()
        Me.Frame2.ResumeLayout(False)
        Me.Frame2.PerformLayout()
        Me._SSTab1_TabPage3.ResumeLayout(False)
        Me._SSTab1_TabPage3.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents PortID As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents PortType As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Direction As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents MaterialName As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents UnitVariablesName As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ExportableVariablesName As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents varName As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Type As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Mode As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents LowerBound As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents UpperBound As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Value As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Validation As System.Windows.Forms.DataGridViewTextBoxColumn
End Class

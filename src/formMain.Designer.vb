<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class formMain
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents cmdLookup As Janus.Windows.EditControls.UIButton
    Friend WithEvents comboFields As Janus.Windows.EditControls.UIComboBox
    Friend WithEvents Grid As Janus.Windows.GridEX.GridEX
    Friend WithEvents ProgBar As Janus.Windows.EditControls.UIProgressBar
    Friend WithEvents optCurrentLookup As Janus.Windows.EditControls.UIRadioButton
    Friend WithEvents optAll As Janus.Windows.EditControls.UIRadioButton
    Friend WithEvents chkParseMultiSelect As Janus.Windows.EditControls.UICheckBox
    Friend WithEvents cmdRefresh As Janus.Windows.EditControls.UIButton
    Friend WithEvents lblMultiselect As System.Windows.Forms.Label
    Friend WithEvents cmdExport As Janus.Windows.EditControls.UIButton
    Friend WithEvents SaveFileDialog As System.Windows.Forms.SaveFileDialog

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(formMain))
        Me.Grid = New Janus.Windows.GridEX.GridEX
        Me.ProgBar = New Janus.Windows.EditControls.UIProgressBar
        Me.cmdLookup = New Janus.Windows.EditControls.UIButton
        Me.comboFields = New Janus.Windows.EditControls.UIComboBox
        Me.optCurrentLookup = New Janus.Windows.EditControls.UIRadioButton
        Me.optAll = New Janus.Windows.EditControls.UIRadioButton
        Me.chkParseMultiSelect = New Janus.Windows.EditControls.UICheckBox
        Me.cmdRefresh = New Janus.Windows.EditControls.UIButton
        Me.lblMultiselect = New System.Windows.Forms.Label
        Me.cmdExport = New Janus.Windows.EditControls.UIButton
        Me.SaveFileDialog = New System.Windows.Forms.SaveFileDialog
        CType(Me.Grid, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Grid
        '
        Me.Grid.AllowCardSizing = False
        Me.Grid.AllowColumnDrag = False
        Me.Grid.AllowEdit = Janus.Windows.GridEX.InheritableBoolean.[True]
        Me.Grid.ColumnAutoResize = True
        Me.Grid.EditorsControlStyle.ButtonAppearance = Janus.Windows.GridEX.ButtonAppearance.Regular
        Me.Grid.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Grid.GroupByBoxVisible = False
        Me.Grid.Location = New System.Drawing.Point(5, 56)
        Me.Grid.Name = "Grid"
        Me.Grid.SelectionMode = Janus.Windows.GridEX.SelectionMode.MultipleSelection
        Me.Grid.Size = New System.Drawing.Size(475, 336)
        Me.Grid.TabIndex = 0
        '
        'ProgBar
        '
        Me.ProgBar.Location = New System.Drawing.Point(5, 446)
        Me.ProgBar.Name = "ProgBar"
        Me.ProgBar.ShowPercentage = True
        Me.ProgBar.Size = New System.Drawing.Size(251, 20)
        Me.ProgBar.TabIndex = 1
        '
        'cmdLookup
        '
        Me.cmdLookup.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdLookup.Icon = CType(resources.GetObject("cmdLookup.Icon"), System.Drawing.Icon)
        Me.cmdLookup.Location = New System.Drawing.Point(352, 444)
        Me.cmdLookup.Name = "cmdLookup"
        Me.cmdLookup.Size = New System.Drawing.Size(128, 24)
        Me.cmdLookup.TabIndex = 2
        Me.cmdLookup.Text = "Suche aufbauen"
        '
        'comboFields
        '
        Me.comboFields.Location = New System.Drawing.Point(5, 5)
        Me.comboFields.Name = "comboFields"
        Me.comboFields.Size = New System.Drawing.Size(475, 20)
        Me.comboFields.Sorted = True
        Me.comboFields.TabIndex = 3
        '
        'optCurrentLookup
        '
        Me.optCurrentLookup.Location = New System.Drawing.Point(8, 34)
        Me.optCurrentLookup.Name = "optCurrentLookup"
        Me.optCurrentLookup.Size = New System.Drawing.Size(200, 16)
        Me.optCurrentLookup.TabIndex = 4
        Me.optCurrentLookup.Text = "Datensätze der aktuellen Suche"
        '
        'optAll
        '
        Me.optAll.Checked = True
        Me.optAll.Location = New System.Drawing.Point(232, 34)
        Me.optAll.Name = "optAll"
        Me.optAll.Size = New System.Drawing.Size(152, 16)
        Me.optAll.TabIndex = 5
        Me.optAll.TabStop = True
        Me.optAll.Text = "Alle Datensätze"
        '
        'chkParseMultiSelect
        '
        Me.chkParseMultiSelect.Checked = True
        Me.chkParseMultiSelect.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkParseMultiSelect.Location = New System.Drawing.Point(8, 423)
        Me.chkParseMultiSelect.Name = "chkParseMultiSelect"
        Me.chkParseMultiSelect.Size = New System.Drawing.Size(408, 16)
        Me.chkParseMultiSelect.TabIndex = 6
        Me.chkParseMultiSelect.Text = "Inhalte von Mehrfachauswahlfeldern einzeln aufschlüsseln"
        '
        'cmdRefresh
        '
        Me.cmdRefresh.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdRefresh.Icon = CType(resources.GetObject("cmdRefresh.Icon"), System.Drawing.Icon)
        Me.cmdRefresh.Location = New System.Drawing.Point(448, 28)
        Me.cmdRefresh.Name = "cmdRefresh"
        Me.cmdRefresh.Size = New System.Drawing.Size(32, 24)
        Me.cmdRefresh.TabIndex = 7
        '
        'lblMultiselect
        '
        Me.lblMultiselect.BackColor = System.Drawing.Color.Transparent
        Me.lblMultiselect.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblMultiselect.Location = New System.Drawing.Point(8, 395)
        Me.lblMultiselect.Name = "lblMultiselect"
        Me.lblMultiselect.Size = New System.Drawing.Size(464, 16)
        Me.lblMultiselect.TabIndex = 8
        Me.lblMultiselect.Text = "Mehrfachselektion mit gedrückter STRG Taste"
        Me.lblMultiselect.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'cmdExport
        '
        Me.cmdExport.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdExport.Icon = CType(resources.GetObject("cmdExport.Icon"), System.Drawing.Icon)
        Me.cmdExport.Location = New System.Drawing.Point(264, 444)
        Me.cmdExport.Name = "cmdExport"
        Me.cmdExport.Size = New System.Drawing.Size(80, 24)
        Me.cmdExport.TabIndex = 9
        Me.cmdExport.Text = "Export"
        '
        'SaveFileDialog
        '
        Me.SaveFileDialog.DefaultExt = "csv"
        Me.SaveFileDialog.Filter = "csv|*.csv"
        '
        'formMain
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(486, 472)
        Me.Controls.Add(Me.cmdExport)
        Me.Controls.Add(Me.lblMultiselect)
        Me.Controls.Add(Me.cmdRefresh)
        Me.Controls.Add(Me.chkParseMultiSelect)
        Me.Controls.Add(Me.optAll)
        Me.Controls.Add(Me.optCurrentLookup)
        Me.Controls.Add(Me.comboFields)
        Me.Controls.Add(Me.cmdLookup)
        Me.Controls.Add(Me.ProgBar)
        Me.Controls.Add(Me.Grid)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "formMain"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Field Statistic"
        CType(Me.Grid, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

End Class

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormNetwork
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FormNetwork))
        Me.ButtonAddSensor = New System.Windows.Forms.Button
        Me.ButtonRemoveSensorPreserveID = New System.Windows.Forms.Button
        Me.ButtonDetectAll = New System.Windows.Forms.Button
        Me.ButtonRemoveSensor = New System.Windows.Forms.Button
        Me.dg1 = New System.Windows.Forms.DataGridView
        Me.LabelBusy = New System.Windows.Forms.Label
        Me.ButtonChangeChannel = New System.Windows.Forms.Button
        Me.ButtonSearchChannels = New System.Windows.Forms.Button
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.Column1 = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.Column2 = New System.Windows.Forms.DataGridViewTextBoxColumn
        CType(Me.dg1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'ButtonAddSensor
        '
        Me.ButtonAddSensor.Location = New System.Drawing.Point(173, 85)
        Me.ButtonAddSensor.Name = "ButtonAddSensor"
        Me.ButtonAddSensor.Size = New System.Drawing.Size(173, 26)
        Me.ButtonAddSensor.TabIndex = 0
        Me.ButtonAddSensor.Text = "Add Sensor"
        Me.ButtonAddSensor.UseVisualStyleBackColor = True
        '
        'ButtonRemoveSensorPreserveID
        '
        Me.ButtonRemoveSensorPreserveID.Location = New System.Drawing.Point(173, 167)
        Me.ButtonRemoveSensorPreserveID.Name = "ButtonRemoveSensorPreserveID"
        Me.ButtonRemoveSensorPreserveID.Size = New System.Drawing.Size(173, 26)
        Me.ButtonRemoveSensorPreserveID.TabIndex = 1
        Me.ButtonRemoveSensorPreserveID.Text = "Remove Sensor Preserve ID"
        Me.ButtonRemoveSensorPreserveID.UseVisualStyleBackColor = True
        '
        'ButtonDetectAll
        '
        Me.ButtonDetectAll.Location = New System.Drawing.Point(173, 43)
        Me.ButtonDetectAll.Name = "ButtonDetectAll"
        Me.ButtonDetectAll.Size = New System.Drawing.Size(173, 26)
        Me.ButtonDetectAll.TabIndex = 2
        Me.ButtonDetectAll.Text = "Scan Network"
        Me.ButtonDetectAll.UseVisualStyleBackColor = True
        '
        'ButtonRemoveSensor
        '
        Me.ButtonRemoveSensor.Location = New System.Drawing.Point(173, 126)
        Me.ButtonRemoveSensor.Name = "ButtonRemoveSensor"
        Me.ButtonRemoveSensor.Size = New System.Drawing.Size(173, 26)
        Me.ButtonRemoveSensor.TabIndex = 3
        Me.ButtonRemoveSensor.Text = "Remove Sensor"
        Me.ButtonRemoveSensor.UseVisualStyleBackColor = True
        '
        'dg1
        '
        Me.dg1.AllowUserToAddRows = False
        Me.dg1.AllowUserToDeleteRows = False
        Me.dg1.AllowUserToResizeColumns = False
        Me.dg1.AllowUserToResizeRows = False
        Me.dg1.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dg1.ColumnHeadersVisible = False
        Me.dg1.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.Column1, Me.Column2})
        Me.dg1.Location = New System.Drawing.Point(21, 31)
        Me.dg1.MultiSelect = False
        Me.dg1.Name = "dg1"
        Me.dg1.ReadOnly = True
        Me.dg1.RowHeadersVisible = False
        Me.dg1.ScrollBars = System.Windows.Forms.ScrollBars.None
        Me.dg1.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.dg1.Size = New System.Drawing.Size(123, 177)
        Me.dg1.TabIndex = 4
        '
        'LabelBusy
        '
        Me.LabelBusy.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.LabelBusy.Location = New System.Drawing.Point(173, 9)
        Me.LabelBusy.Name = "LabelBusy"
        Me.LabelBusy.Size = New System.Drawing.Size(173, 18)
        Me.LabelBusy.TabIndex = 5
        Me.LabelBusy.Text = "LabelBusy"
        Me.LabelBusy.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'ButtonChangeChannel
        '
        Me.ButtonChangeChannel.Location = New System.Drawing.Point(173, 209)
        Me.ButtonChangeChannel.Name = "ButtonChangeChannel"
        Me.ButtonChangeChannel.Size = New System.Drawing.Size(173, 26)
        Me.ButtonChangeChannel.TabIndex = 6
        Me.ButtonChangeChannel.Text = "Set Channel"
        Me.ButtonChangeChannel.UseVisualStyleBackColor = True
        '
        'ButtonSearchChannels
        '
        Me.ButtonSearchChannels.Location = New System.Drawing.Point(173, 253)
        Me.ButtonSearchChannels.Name = "ButtonSearchChannels"
        Me.ButtonSearchChannels.Size = New System.Drawing.Size(173, 25)
        Me.ButtonSearchChannels.TabIndex = 7
        Me.ButtonSearchChannels.Text = "Scan All Channels"
        Me.ButtonSearchChannels.UseVisualStyleBackColor = True
        '
        'Timer1
        '
        '
        'Column1
        '
        Me.Column1.FillWeight = 50.0!
        Me.Column1.HeaderText = "Sensor #"
        Me.Column1.Name = "Column1"
        Me.Column1.ReadOnly = True
        Me.Column1.Width = 60
        '
        'Column2
        '
        Me.Column2.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.Column2.HeaderText = "Status"
        Me.Column2.Name = "Column2"
        Me.Column2.ReadOnly = True
        '
        'FormNetwork
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(373, 301)
        Me.Controls.Add(Me.ButtonSearchChannels)
        Me.Controls.Add(Me.ButtonChangeChannel)
        Me.Controls.Add(Me.LabelBusy)
        Me.Controls.Add(Me.dg1)
        Me.Controls.Add(Me.ButtonRemoveSensor)
        Me.Controls.Add(Me.ButtonDetectAll)
        Me.Controls.Add(Me.ButtonRemoveSensorPreserveID)
        Me.Controls.Add(Me.ButtonAddSensor)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "FormNetwork"
        Me.Text = "FormNetwork"
        CType(Me.dg1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents ButtonAddSensor As System.Windows.Forms.Button
    Friend WithEvents ButtonRemoveSensorPreserveID As System.Windows.Forms.Button
    Friend WithEvents ButtonDetectAll As System.Windows.Forms.Button
    Friend WithEvents ButtonRemoveSensor As System.Windows.Forms.Button
    Friend WithEvents dg1 As System.Windows.Forms.DataGridView
    Friend WithEvents LabelBusy As System.Windows.Forms.Label
    Friend WithEvents ButtonChangeChannel As System.Windows.Forms.Button
    Friend WithEvents ButtonSearchChannels As System.Windows.Forms.Button
    Friend WithEvents Column1 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Column2 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Timer1 As System.Windows.Forms.Timer
End Class

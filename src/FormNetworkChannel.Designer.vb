<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormNetworkChannel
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FormNetworkChannel))
        Me.TextBoxChannel = New System.Windows.Forms.TextBox
        Me.ButtonSetChannel = New System.Windows.Forms.Button
        Me.Label1 = New System.Windows.Forms.Label
        Me.LabelBusy = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.Label3 = New System.Windows.Forms.Label
        Me.Label4 = New System.Windows.Forms.Label
        Me.SuspendLayout()
        '
        'TextBoxChannel
        '
        Me.TextBoxChannel.Location = New System.Drawing.Point(88, 96)
        Me.TextBoxChannel.Name = "TextBoxChannel"
        Me.TextBoxChannel.Size = New System.Drawing.Size(40, 20)
        Me.TextBoxChannel.TabIndex = 0
        Me.TextBoxChannel.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'ButtonSetChannel
        '
        Me.ButtonSetChannel.Location = New System.Drawing.Point(64, 135)
        Me.ButtonSetChannel.Name = "ButtonSetChannel"
        Me.ButtonSetChannel.Size = New System.Drawing.Size(88, 20)
        Me.ButtonSetChannel.TabIndex = 1
        Me.ButtonSetChannel.Text = "Set Channel"
        Me.ButtonSetChannel.UseVisualStyleBackColor = True
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(47, 80)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(128, 13)
        Me.Label1.TabIndex = 2
        Me.Label1.Text = "Channel Number ( 0 - 50 )"
        '
        'LabelBusy
        '
        Me.LabelBusy.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(128, Byte), Integer))
        Me.LabelBusy.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.LabelBusy.Location = New System.Drawing.Point(12, 61)
        Me.LabelBusy.Name = "LabelBusy"
        Me.LabelBusy.Size = New System.Drawing.Size(184, 19)
        Me.LabelBusy.TabIndex = 3
        Me.LabelBusy.Text = "Setting Network Channel"
        Me.LabelBusy.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(12, 9)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(177, 13)
        Me.Label2.TabIndex = 4
        Me.Label2.Text = "This process will set the channels of"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(12, 28)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(130, 13)
        Me.Label3.TabIndex = 5
        Me.Label3.Text = "all sensors on the network"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(14, 48)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(98, 13)
        Me.Label4.TabIndex = 6
        Me.Label4.Text = "and the ADIS1600."
        '
        'FormNetworkChannel
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(218, 190)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.LabelBusy)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.ButtonSetChannel)
        Me.Controls.Add(Me.TextBoxChannel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FormNetworkChannel"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Network Channel Control"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents TextBoxChannel As System.Windows.Forms.TextBox
    Friend WithEvents ButtonSetChannel As System.Windows.Forms.Button
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents LabelBusy As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
End Class

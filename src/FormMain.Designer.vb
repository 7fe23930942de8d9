<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormMain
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

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.ButtonUSB = New System.Windows.Forms.Button()
        Me.ButtonNetwork = New System.Windows.Forms.Button()
        Me.StatusStrip1 = New System.Windows.Forms.StatusStrip()
        Me.StatusGeneral = New System.Windows.Forms.ToolStripStatusLabel()
        Me.StatusUSB = New System.Windows.Forms.ToolStripStatusLabel()
        Me.StatusStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'ButtonUSB
        '
        Me.ButtonUSB.Location = New System.Drawing.Point(20, 20)
        Me.ButtonUSB.Name = "ButtonUSB"
        Me.ButtonUSB.Size = New System.Drawing.Size(120, 30)
        Me.ButtonUSB.TabIndex = 0
        Me.ButtonUSB.Text = "USB Utilities"
        Me.ButtonUSB.UseVisualStyleBackColor = True
        '
        'ButtonNetwork
        '
        Me.ButtonNetwork.Location = New System.Drawing.Point(160, 20)
        Me.ButtonNetwork.Name = "ButtonNetwork"
        Me.ButtonNetwork.Size = New System.Drawing.Size(120, 30)
        Me.ButtonNetwork.TabIndex = 1
        Me.ButtonNetwork.Text = "Network"
        Me.ButtonNetwork.UseVisualStyleBackColor = True
        '
        'StatusStrip1
        '
        Me.StatusStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.StatusGeneral, Me.StatusUSB})
        Me.StatusStrip1.Name = "StatusStrip1"
        '
        'StatusGeneral
        '
        Me.StatusGeneral.Name = "StatusGeneral"
        '
        'StatusUSB
        '
        Me.StatusUSB.Name = "StatusUSB"
        '
        'FormMain
        '
        Me.ClientSize = New System.Drawing.Size(300, 100)
        Me.Controls.Add(Me.ButtonUSB)
        Me.Controls.Add(Me.ButtonNetwork)
        Me.Controls.Add(Me.StatusStrip1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.Name = "FormMain"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Vibration Evaluation"
        Me.StatusStrip1.ResumeLayout(False)
        Me.StatusStrip1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents ButtonUSB As System.Windows.Forms.Button
    Friend WithEvents ButtonNetwork As System.Windows.Forms.Button
    Friend WithEvents StatusStrip1 As System.Windows.Forms.StatusStrip
    Friend WithEvents StatusGeneral As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents StatusUSB As System.Windows.Forms.ToolStripStatusLabel
End Class

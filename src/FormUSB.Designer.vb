Imports Vibration_Evaluation.GlobalDeclarations


<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormUSB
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
        Me.ButtonConnect = New System.Windows.Forms.Button()
        Me.lblHostRev = New System.Windows.Forms.Label()
        Me.lblCompileTime = New System.Windows.Forms.Label()
        Me.ButtonLED = New System.Windows.Forms.Button()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.lblGUID = New System.Windows.Forms.Label()
        Me.StatusStrip1 = New System.Windows.Forms.StatusStrip()
        Me.ToolStripStatusLabel1 = New System.Windows.Forms.ToolStripStatusLabel()
        Me.Status2 = New System.Windows.Forms.ToolStripStatusLabel()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.lblUserRev = New System.Windows.Forms.Label()
        Me.lblBaseRev = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.ButtonDisConnect = New System.Windows.Forms.Button()
        Me.StatusStrip1.SuspendLayout()
        Me.TableLayoutPanel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'ButtonConnect
        '
        Me.ButtonConnect.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.ButtonConnect.Location = New System.Drawing.Point(117, 9)
        Me.ButtonConnect.Name = "ButtonConnect"
        Me.ButtonConnect.Size = New System.Drawing.Size(92, 22)
        Me.ButtonConnect.TabIndex = 0
        Me.ButtonConnect.Text = "Connect"
        Me.ButtonConnect.UseVisualStyleBackColor = True
        '
        'lblHostRev
        '
        Me.lblHostRev.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.lblHostRev.AutoSize = True
        Me.TableLayoutPanel1.SetColumnSpan(Me.lblHostRev, 2)
        Me.lblHostRev.Location = New System.Drawing.Point(112, 48)
        Me.lblHostRev.MinimumSize = New System.Drawing.Size(55, 2)
        Me.lblHostRev.Name = "lblHostRev"
        Me.lblHostRev.Size = New System.Drawing.Size(59, 13)
        Me.lblHostRev.TabIndex = 2
        Me.lblHostRev.Text = "lblHostRev"
        Me.lblHostRev.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblCompileTime
        '
        Me.lblCompileTime.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.lblCompileTime.AutoSize = True
        Me.TableLayoutPanel1.SetColumnSpan(Me.lblCompileTime, 2)
        Me.lblCompileTime.Location = New System.Drawing.Point(112, 138)
        Me.lblCompileTime.MinimumSize = New System.Drawing.Size(65, 2)
        Me.lblCompileTime.Name = "lblCompileTime"
        Me.lblCompileTime.Size = New System.Drawing.Size(77, 13)
        Me.lblCompileTime.TabIndex = 3
        Me.lblCompileTime.Text = "lblCompileTime"
        Me.lblCompileTime.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'ButtonLED
        '
        Me.ButtonLED.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.ButtonLED.Location = New System.Drawing.Point(227, 9)
        Me.ButtonLED.Name = "ButtonLED"
        Me.ButtonLED.Size = New System.Drawing.Size(92, 22)
        Me.ButtonLED.TabIndex = 4
        Me.ButtonLED.Text = "Blink LED"
        Me.ButtonLED.UseVisualStyleBackColor = True
        '
        'Label4
        '
        Me.Label4.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(3, 78)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(78, 13)
        Me.Label4.TabIndex = 6
        Me.Label4.Text = "Base Revision:"
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label5
        '
        Me.Label5.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(3, 169)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(62, 13)
        Me.Label5.TabIndex = 7
        Me.Label5.Text = "User GUID:"
        Me.Label5.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblGUID
        '
        Me.lblGUID.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.lblGUID.AutoSize = True
        Me.TableLayoutPanel1.SetColumnSpan(Me.lblGUID, 2)
        Me.lblGUID.Location = New System.Drawing.Point(112, 169)
        Me.lblGUID.MinimumSize = New System.Drawing.Size(10, 2)
        Me.lblGUID.Name = "lblGUID"
        Me.lblGUID.Size = New System.Drawing.Size(44, 13)
        Me.lblGUID.TabIndex = 8
        Me.lblGUID.Text = "lblGUID"
        Me.lblGUID.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'StatusStrip1
        '
        Me.StatusStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripStatusLabel1, Me.Status2})
        Me.StatusStrip1.Location = New System.Drawing.Point(0, 223)
        Me.StatusStrip1.Name = "StatusStrip1"
        Me.StatusStrip1.Size = New System.Drawing.Size(356, 22)
        Me.StatusStrip1.TabIndex = 9
        Me.StatusStrip1.Text = "StatusStrip1"
        '
        'ToolStripStatusLabel1
        '
        Me.ToolStripStatusLabel1.Name = "ToolStripStatusLabel1"
        Me.ToolStripStatusLabel1.Size = New System.Drawing.Size(63, 17)
        Me.ToolStripStatusLabel1.Text = "USB Status"
        '
        'Status2
        '
        Me.Status2.Name = "Status2"
        Me.Status2.Size = New System.Drawing.Size(45, 17)
        Me.Status2.Text = "Status2"
        '
        'Label2
        '
        Me.Label2.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(3, 108)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(76, 13)
        Me.Label2.TabIndex = 14
        Me.Label2.Text = "User Revision:"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblUserRev
        '
        Me.lblUserRev.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.lblUserRev.AutoSize = True
        Me.TableLayoutPanel1.SetColumnSpan(Me.lblUserRev, 2)
        Me.lblUserRev.Location = New System.Drawing.Point(112, 108)
        Me.lblUserRev.MinimumSize = New System.Drawing.Size(65, 2)
        Me.lblUserRev.Name = "lblUserRev"
        Me.lblUserRev.Size = New System.Drawing.Size(65, 13)
        Me.lblUserRev.TabIndex = 12
        Me.lblUserRev.Text = "lblUserRev"
        Me.lblUserRev.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblBaseRev
        '
        Me.lblBaseRev.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.lblBaseRev.AutoSize = True
        Me.TableLayoutPanel1.SetColumnSpan(Me.lblBaseRev, 2)
        Me.lblBaseRev.Location = New System.Drawing.Point(112, 78)
        Me.lblBaseRev.MinimumSize = New System.Drawing.Size(65, 2)
        Me.lblBaseRev.Name = "lblBaseRev"
        Me.lblBaseRev.Size = New System.Drawing.Size(65, 13)
        Me.lblBaseRev.TabIndex = 15
        Me.lblBaseRev.Text = "lblBaseRev"
        Me.lblBaseRev.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label3
        '
        Me.Label3.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(3, 48)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(76, 13)
        Me.Label3.TabIndex = 16
        Me.Label3.Text = "Host Revision:"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label6
        '
        Me.Label6.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(3, 138)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(73, 13)
        Me.Label6.TabIndex = 17
        Me.Label6.Text = "Compile Time:"
        Me.Label6.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.ColumnCount = 3
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 33.33444!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 33.33444!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 33.33111!))
        Me.TableLayoutPanel1.Controls.Add(Me.ButtonLED, 2, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.Label6, 0, 4)
        Me.TableLayoutPanel1.Controls.Add(Me.Label5, 0, 5)
        Me.TableLayoutPanel1.Controls.Add(Me.ButtonConnect, 1, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.Label2, 0, 3)
        Me.TableLayoutPanel1.Controls.Add(Me.Label3, 0, 1)
        Me.TableLayoutPanel1.Controls.Add(Me.ButtonDisConnect, 0, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.lblBaseRev, 1, 2)
        Me.TableLayoutPanel1.Controls.Add(Me.Label4, 0, 2)
        Me.TableLayoutPanel1.Controls.Add(Me.lblGUID, 1, 5)
        Me.TableLayoutPanel1.Controls.Add(Me.lblCompileTime, 1, 4)
        Me.TableLayoutPanel1.Controls.Add(Me.lblUserRev, 1, 3)
        Me.TableLayoutPanel1.Controls.Add(Me.lblHostRev, 1, 1)
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(12, 12)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 6
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 40.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 30.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 30.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 30.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 30.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 30.0!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(328, 192)
        Me.TableLayoutPanel1.TabIndex = 18
        '
        'ButtonDisConnect
        '
        Me.ButtonDisConnect.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.ButtonDisConnect.Location = New System.Drawing.Point(8, 9)
        Me.ButtonDisConnect.Name = "ButtonDisConnect"
        Me.ButtonDisConnect.Size = New System.Drawing.Size(92, 22)
        Me.ButtonDisConnect.TabIndex = 1
        Me.ButtonDisConnect.Text = "Disconnect"
        Me.ButtonDisConnect.UseVisualStyleBackColor = True
        '
        'FormUSB
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(356, 245)
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.Controls.Add(Me.StatusStrip1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.maximizebox = false
        Me.minimizebox = false
        Me.Name = "FormUSB"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "USB Utilities"
        Me.StatusStrip1.ResumeLayout(false)
        Me.StatusStrip1.PerformLayout
        Me.TableLayoutPanel1.ResumeLayout(false)
        Me.TableLayoutPanel1.PerformLayout
        Me.ResumeLayout(false)
        Me.PerformLayout

End Sub
    Friend WithEvents ButtonConnect As System.Windows.Forms.Button
    Friend WithEvents lblHostRev As System.Windows.Forms.Label
    Friend WithEvents lblCompileTime As System.Windows.Forms.Label
    Friend WithEvents ButtonLED As System.Windows.Forms.Button
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents lblGUID As System.Windows.Forms.Label
    Friend WithEvents StatusStrip1 As System.Windows.Forms.StatusStrip
    Friend WithEvents ToolStripStatusLabel1 As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents Status2 As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents lblUserRev As System.Windows.Forms.Label
    Friend WithEvents lblBaseRev As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents ButtonDisConnect As System.Windows.Forms.Button
End Class

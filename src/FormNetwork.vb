' Provides a window for listing and changing which of six wireless sensors are on an ADIS16000
' network, working through an iVIBEcontrol handle that is stored when the form is shown. Each
' button handler follows the same order: lock the buttons, show a yellow busy label, run one
' blocking device call, re-read network state into the grid with dgUpdate, then unlock. The grid's
' row index doubles as the sensor number, and row 0 holds the header text. Errors for the user go
' through a small reusable modal box nested in the class.
Imports System.Threading
Public Class FormNetwork
    Private DUTcommand As iVIBEcontrol
    Private smBox As superMessageBox = New superMessageBox

    ''' <summary>
    ''' The handle must be stored before MyBase.Show, because the first show raises Load, and Load
    ''' calls dgUpdate, which reads DUTcommand.
    ''' </summary>
    Overloads Sub [Show](ByVal Dutcmd As iVIBEcontrol)
        DUTcommand = Dutcmd
        MyBase.Show()
    End Sub
    Overloads Sub ShowDialog(ByVal Dutcmd As iVIBEcontrol)
        DUTcommand = Dutcmd
        ' With FormMain as owner, CenterParent places the dialog over the main form.
        Me.Owner = FormMain
        Me.StartPosition = FormStartPosition.CenterParent
        MyBase.ShowDialog()
    End Sub

    Private Sub FormNetwork_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Me.Text = "ADIS16000 Network Control"

        LabelBusy.Visible = False

        dg1.Columns.Item(0).Width = 60
        dg1.Columns.Item(1).Width = 60

        ' Seven rows are added: one header row and one row for each sensor from 1 to 6.
        dg1.Rows.Add()
        dg1.Rows.Add()
        dg1.Rows.Add()
        dg1.Rows.Add()
        dg1.Rows.Add()
        dg1.Rows.Add()
        dg1.Rows.Add()

        'allign header text center
        Dim DG_HeaderCellStyle As DataGridViewCellStyle = New DataGridViewCellStyle(dg1.DefaultCellStyle)
        DG_HeaderCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
        dg1.DefaultCellStyle = DG_HeaderCellStyle
        dg1.ColumnHeadersVisible = False
        dg1.RowHeadersVisible = False
        dg1.AllowUserToAddRows = False
        dg1.AllowUserToDeleteRows = False
        dg1.AllowUserToResizeRows = False
        dg1.ClearSelection()

        dg1.Item(0, 0).Value = "Sensor #"
        dg1.Item(1, 0).Value = "Status"

        dg1.Item(0, 1).Value = "1"
        dg1.Item(0, 2).Value = "2"
        dg1.Item(0, 3).Value = "3"
        dg1.Item(0, 4).Value = "4"
        dg1.Item(0, 5).Value = "5"
        dg1.Item(0, 6).Value = "6"

        dg1.Item(1, 1).Value = "na"
        dg1.Item(1, 2).Value = "na"
        dg1.Item(1, 3).Value = "na"
        dg1.Item(1, 4).Value = "na"
        dg1.Item(1, 5).Value = "na"
        dg1.Item(1, 6).Value = "na"

        ' The grid's column headers are hidden, so row 0 takes their place as a header row.
        dg1.Height = 157

        dgUpdate()


    End Sub

    Private Sub ButtonDetectAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonDetectAll.Click
        Dim SelectedSensor As Integer
        ' The selected sensor is saved here and written back after detection, so that running
        ' SensorDetectAll leaves the selection as it was.
        SelectedSensor = DUTcommand.sensorSelected

        disableUinput()
        labelBusyShow("Searching for sensors.")
        DUTcommand.SensorDetectAll()
        LabelBusy.Visible = False
        dgUpdate()
        enableUinput()
        DUTcommand.sensorSelected = SelectedSensor
    End Sub

    Private Sub ButtonAddSensor_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonAddSensor.Click

        ' The current row index is passed as the sensor number, so row 3 targets sensor 3.
        If dg1.Item(1, dg1.CurrentRow.Index).Value Is "na" Then
            disableUinput()
            labelBusyShow("Adding sensor ( " & dg1.CurrentRow.Index.ToString & " )")
            DUTcommand.SensorAdd(dg1.CurrentRow.Index)
            LabelBusy.Visible = False
            dgUpdate()
            enableUinput()
        Else
            Dim mm As String = "Sensor # ( " & dg1.CurrentRow.Index.ToString & " ) is already active."

            smBox.show(mm)
        End If

    End Sub

    Private Sub ButtonRemoveSensorPreserveID_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonRemoveSensorPreserveID.Click

        If dg1.Item(1, dg1.CurrentRow.Index).Value Is "na" Then
            Dim mm As String = "Sensor # ( " & dg1.CurrentRow.Index.ToString & " ) is Not on the Network."
            smBox.show(mm)
        Else
            disableUinput()
            labelBusyShow("Removing sensor ( " & dg1.CurrentRow.Index.ToString & " )")
            ' After the remove call, the handler waits 500 ms before dgUpdate reads the network
            ' state again.
            DUTcommand.SensorRemovePreserveID(dg1.CurrentRow.Index)
            Thread.Sleep(500)
            LabelBusy.Visible = False
            dgUpdate()
            enableUinput()
        End If

    End Sub

    Private Sub ButtonRemoveSensor_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonRemoveSensor.Click


        If dg1.Item(1, dg1.CurrentRow.Index).Value Is "na" Then
            Dim mm As String = "Sensor # ( " & dg1.CurrentRow.Index.ToString & " ) is Not on the Network."
            smBox.show(mm)
        Else
            disableUinput()
            labelBusyShow("Erasing sensor net ID ( " & dg1.CurrentRow.Index.ToString & " )")
            DUTcommand.SensorEraseNetID(dg1.CurrentRow.Index)
            Thread.Sleep(500)
            LabelBusy.Visible = False
            dgUpdate()
            enableUinput()
        End If

    End Sub

    ''' <summary>
    ''' The device calls run on the UI thread and block the message loop, so Refresh forces the
    ''' label to paint before the call starts.
    ''' </summary>
    Private Sub labelBusyShow(ByVal mstr As String)
        Me.LabelBusy.Text = mstr
        Me.LabelBusy.BackColor = Color.Yellow
        Me.LabelBusy.Visible = True
        Me.Refresh()
    End Sub
    ''' <summary>
    ''' Every status cell is first reset to "na" and then set to "Active" only if IsActive reports
    ''' it, so a sensor that has left the network shows "na" again. Afterwards the current cell is
    ''' set to row 2, which is sensor 2.
    ''' </summary>
    Public Sub dgUpdate()
        Dim z As Integer

        For z = 1 To 6
            dg1.Item(1, z).Value = "na"
            If DUTcommand.SensorsOnNetwork.IsActive(z) Then
                dg1.Item(1, z).Value = "Active"
            End If
        Next z
        dg1.ClearSelection()
        dg1.CurrentCell = dg1.Item(1, 2)

    End Sub
    ''' <summary>
    ''' Disabling the buttons and refreshing stops a second device command from being started while
    ''' one is running.
    ''' </summary>
    Private Sub disableUinput()
        ButtonAddSensor.Enabled = False
        ButtonDetectAll.Enabled = False
        ButtonRemoveSensorPreserveID.Enabled = False
        ButtonRemoveSensor.Enabled = False
        Me.Refresh()
    End Sub
    Private Sub enableUinput()
        LabelBusy.Hide()
        ButtonAddSensor.Enabled = True
        ButtonDetectAll.Enabled = True
        ButtonRemoveSensorPreserveID.Enabled = True
        ButtonRemoveSensor.Enabled = True
        Me.Refresh()
        ' DoEvents lets window messages that queued up during the blocking call run before the
        ' handler returns.
        Application.DoEvents()
    End Sub

    Private Sub dg1_CellClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dg1.CellClick
        ' Clicking the header row moves the current cell to sensor 1, so the buttons do not act on
        ' row 0.
        If dg1.CurrentRow.Index = 0 Then
            dg1.ClearSelection()
            dg1.CurrentCell = dg1.Item(1, 1)
        End If
    End Sub

    Private Sub dg1_CellMouseDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellMouseEventArgs) Handles dg1.CellMouseDoubleClick
        If dg1.CurrentRow.Index = 0 Then
            dg1.ClearSelection()
            dg1.CurrentCell = dg1.Item(1, 1)
        End If
    End Sub

    Private Sub ButtonChangeChannel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonChangeChannel.Click
        ' The channel form gets its handle through a property and not through an overload like the
        ' search form, so it must be set before ShowDialog.
        FormNetworkChannel.DutCon = DUTcommand
        FormNetworkChannel.ShowDialog()
    End Sub

    Private Sub FormNetwork_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
    End Sub

    Private Sub ButtonSearchChannels_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonSearchChannels.Click
        FormNetworkSearch.ShowDialog(DUTcommand)
    End Sub


    ''' <summary>
    ''' One form, label and button are reused for every message. Closing a form that was shown with
    ''' ShowDialog hides it without disposing it, which is what allows the same form to be shown
    ''' again.
    ''' </summary>
    Private Class superMessageBox
        Dim mf As New System.Windows.Forms.Form
        Dim lbl As New System.Windows.Forms.Label
        Dim bt As New System.Windows.Forms.Button
        Private Sub Bt_Click(ByVal sender As Object, ByVal e As System.EventArgs)
            mf.Close()
        End Sub
        Sub show(ByVal mstr As String)
            ' Each message shows the form again; taking the handler off first keeps just one.
            RemoveHandler bt.Click, AddressOf Bt_Click
            AddHandler bt.Click, AddressOf Bt_Click
            mf.Icon = My.Resources.Analog
            mf.MaximizeBox = False
            mf.MinimizeBox = False
            mf.Text = "ADIS16000 Network"
            mf.StartPosition = FormStartPosition.CenterParent
            mf.Height = 200
            mf.Width = 270
            mf.Controls.Add(lbl)
            lbl.TextAlign = ContentAlignment.MiddleCenter
            lbl.Top = 5
            lbl.Left = 5
            lbl.Width = mf.Width - 26
            ' With a default button 23 pixels high, the label is 200 − 23 − 60 = 117 pixels tall,
            ' and the button top is 200 − 23 − 50 = 127, just below it.
            lbl.Height = mf.Height - bt.Height - 60
            lbl.BorderStyle = System.Windows.Forms.BorderStyle.None
            lbl.Text = mstr
            mf.Controls.Add(bt)
            bt.Top = mf.Height - bt.Height - 50
            ' The result of the division is rounded when it is stored as an Integer. A default
            ' button 75 pixels wide gives 135 − 37.5 = 97.5, which rounds to 98.
            bt.Left = mf.Width / 2 - bt.Width / 2
            bt.Text = "OK"
            mf.Refresh()
            mf.ShowDialog()
        End Sub
    End Class


End Class

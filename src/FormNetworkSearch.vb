''' <summary>
''' A modal dialog steps the device through radio channels 0 to 50, asks it to detect sensors on
''' each channel and marks the results in a 51-row grid. ShowDialog must be called first, because it
''' stores the control object and resets the grid and counters before the form opens. searchloop
''' drives the scan: setChannel writes each channel into the TX power register, SensorDetectAll
''' fills SensorsOnNetwork, and waitForUserInput keeps the window responsive between channels.
''' channelNum persists across clicks, so a paused search resumes at the next channel.
''' allowFormClose blocks closing while register writes are in progress.
''' </summary>
Public Class FormNetworkSearch
    Private DUTcommand As iVIBEcontrol
    Dim SearchInProgress As Boolean = False
    Dim allowFormClose As Boolean = True
    Dim channelChanged As Boolean = False
    Dim channelNum As Integer = 0
    Public Sub ShowDialog(ByVal Dutcmd As iVIBEcontrol)
        DUTcommand = Dutcmd
        Me.Owner = FormNetwork
        LabelSearching.Visible = False
        Dim msg As String = "This process will search all channels (0 - 50) for sensors"
        msg = msg & " which have been assigned an ID." & vbCrLf
        msg = msg & "The process requires 15 minutes to complete." & vbCrLf & vbCrLf
        msg = msg & "You can Pause the process when the pause button is enabled after each 12 sec. channel scan."
        label1.Text = msg
        ButtonPause.Enabled = False
        ButtonStart.Text = "Start"
        channelChanged = False
        channelNum = 0
        DataGridView1.Rows.Clear()
        ' Adds one row per channel (rows 0 to 50); column 1 shows the channel number and columns 2
        ' to 7 show sensors 1 to 6.
        DataGridView1.Rows.Add(51)
        Dim i As Integer = 0
        For i = 0 To 50
            DataGridView1.Item(1, i).Value = i
        Next
        DataGridView1.ClearSelection()
        MyBase.ShowDialog()
        ' Runs only after the dialog has closed, because MyBase.ShowDialog blocks until then.
        Me.Top = (FormNetwork.Top - 200)
    End Sub

    Private Sub ButtonStart_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonStart.Click
        searchloop()
    End Sub
    Public Sub searchloop()
        ' A finished scan leaves channelNum at 51, so the next click starts over from channel 0
        ' with a blank grid.
        If channelNum > 50 Then
            channelNum = 0
            clearAllCellData()
        End If

        ' The selected sensor is saved here and written back once the loop stops.
        Dim snVal As Integer = DUTcommand.sensorSelected   'add 5-5-2015 may interfere with other getNum 
        ButtonStart.Text = "Resume"
        ButtonStart.Enabled = False
        LabelSearching.BackColor = Color.Yellow
        LabelSearching.Text = "Searching..."
        LabelSearching.Visible = True
        SearchInProgress = True
        channelChanged = True
        ' A Start at channel 0 blanks the whole grid; a Resume keeps the results of earlier channels.
        If channelNum = 0 Then clearAllCellData()
        ' Pause is enabled only inside waitForUserInput, so a pause takes effect between channels.
        ' Closing the form also clears SearchInProgress and ends the loop.
        While SearchInProgress And (channelNum < 51)
            Application.DoEvents()
            DataGridView1.Item(0, channelNum).Value = "-->"
            DataGridView1.ClearSelection()
            DataGridView1.Item(0, channelNum).Selected = True
            ' Keeps the current row in view: for channel 15 the first visible row becomes 4.
            ' Channels below 11 do not scroll.
            If Not (channelNum - 11 <= -1) Then DataGridView1.FirstDisplayedScrollingRowIndex = channelNum - 11
            DataGridView1.Refresh()
            setChannel(channelNum)
            DUTcommand.SensorDetectAll()
            ' Sensor sn goes in column sn+1. An active sensor shows its number on green; any other
            ' sensor shows "na".
            For sn As Integer = 1 To 6
                If DUTcommand.SensorsOnNetwork.IsActive(sn) Then
                    DataGridView1.Item(sn + 1, channelNum).Value = sn
                    DataGridView1.Item(sn + 1, channelNum).Style.BackColor = Color.LightGreen
                Else
                    DataGridView1.Item(sn + 1, channelNum).Value = "na"
                End If
            Next
            DataGridView1.Item(0, channelNum).Value = " "
            DataGridView1.Refresh()
            channelNum += 1
            waitForUserInput()
        End While
        ButtonStart.Enabled = True
        DUTcommand.sensorSelected = snVal
        LabelSearching.BackColor = Color.White
        LabelSearching.Text = "Search paused."
        If channelNum > 50 Then
            LabelSearching.Text = "Search Completed."
            ButtonStart.Text = "Start"
        End If
    End Sub
    Public Sub setChannel(ByVal channelNum As Integer)
        allowFormClose = False                               'block form escape until command complete  4/14/2014
        'modeified on 8-29-2014 to set TX_Channel not RX_Channel
        If channelNum > 50 Then
            MsgBox("ERROR, chanelNumber > 50; sub writeChannel", MsgBoxStyle.Critical)
            Exit Sub
        End If
        Dim txPwr As UInt32 = 0
        Dim TXwrite As UInt32 = 0


        txPwr = (Dut.ReadUnsigned(Reg("TX_POWER_CTRL_16K")) And &H1F)
        ' Puts the channel in bits 8 and up and keeps only bits 0 to 4 of the old value. For
        ' example, channel 12 with a power of &H0A writes &HC00 Or &H0A = &HC0A.
        TXwrite = CUInt(channelNum * 256.0) Or txPwr                 'radio factory modification to transmit channel number 5-1-2015
        Threading.Thread.Sleep(10)

        Dut.WriteUnsigned(Reg("TX_POWER_CTRL_16K"), TXwrite)       'set TX channel number. updated- radio datalink Factory mod. 5-1-2015
        ' With the two 500 ms waits, each channel costs about one second of register traffic
        ' before detection starts.
        Dut.WriteUnsigned(Reg("COMMAND_16K"), 64)
        Threading.Thread.Sleep(500)
        Dut.WriteUnsigned(Reg("COMMAND_16K"), 128)
        Threading.Thread.Sleep(500)
        allowFormClose = True                               'allow form escape as soon as commands complete
    End Sub

    Private Function GetChannelNumber() As UInt32
        'updated- radio datalink Factory mod- TX conrol register 5-1-2015
        Dim chanelNumber As UInt32 = 0
        Try
            ' Masks bits 8 to 13 and shifts them down: &HC0A gives &HC00 / &H100 = 12. If the read
            ' fails, a message is shown and 0 is returned.
            chanelNumber = (Dut.ReadUnsigned(Reg("TX_POWER_CTRL_16K")) And &H3F00) / &H100
        Catch ex As Exception
            MsgBox(ex.Message.ToString, vbCritical)
        End Try
        Return chanelNumber
    End Function
    Private Sub ButtonPause_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonPause.Click
        SearchInProgress = False
        Me.Refresh()
    End Sub
    ''' <summary>
    ''' Waits until Timer1 ticks or Pause clears SearchInProgress. It polls every 1 ms and calls
    ''' DoEvents so that the click and the tick get processed.
    ''' </summary>
    Public Sub waitForUserInput()
        Timer1.Enabled = True
        ButtonPause.Enabled = True
        While Timer1.Enabled
            Threading.Thread.Sleep(1)
            Application.DoEvents()
            If Not SearchInProgress Then Timer1.Enabled = False
        End While
        ButtonPause.Enabled = False
    End Sub
    Private Sub DataGridView1_CellLeave(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles DataGridView1.CellLeave
        DataGridView1.ClearSelection()
    End Sub
    Private Sub DataGridView1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles DataGridView1.Click
        DataGridView1.ClearSelection()
    End Sub
    Private Sub clearAllCellData()
        For ch As Integer = 0 To 50
            ' Blanks all eight columns and turns them white, then restores the channel number in
            ' column 1.
            For i As Integer = 0 To 7
                DataGridView1.Item(i, ch).Value = " "
                DataGridView1.Item(i, ch).Style.BackColor = Color.White
                If i = 1 Then DataGridView1.Item(i, ch).Value = ch.ToString
            Next
        Next
        DataGridView1.FirstDisplayedScrollingRowIndex = 0
        DataGridView1.Refresh()
    End Sub

    Private Sub FormNetworkSearch_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Refuses to close while setChannel is writing registers.
        If Not allowFormClose Then
            e.Cancel = True
            Exit Sub
        End If
        SearchInProgress = False
        LabelSearching.BackColor = Color.White
        LabelSearching.Text = "Search Paused"
        If channelChanged Then
            ' The channel is read back from the base, so a close in the middle of a channel's scan
            ' reports that channel and a pause after channel 7 reports 7.
            MsgBox("The adis16000 channel has been set to ( " & GetChannelNumber().ToString & " )" & vbCrLf & vbCrLf & _
                             "    Use the Set Channel Function in the Network Form to change the setting.", MsgBoxStyle.Exclamation)
            FormNetwork.dgUpdate()
        End If
    End Sub

    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        ' A single tick ends the wait in waitForUserInput.
        Timer1.Enabled = False
    End Sub
End Class

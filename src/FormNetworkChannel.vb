' Reads the current radio channel from the base's TX power control register and lets the user
' enter a new channel from 0 to 50. On the button click, each active sensor is reprogrammed in
' turn, then the base. For each sensor, writeChannel replaces the channel bits while keeping the
' low power bits, then a fixed series of command-register writes with timed sleeps follows. The
' Busy property disables input while the sequence runs, and the closing handler checks it, so the
' window cannot be closed partway. Sleep here is Thread.Sleep, brought in by this import.
Imports System.Threading.Thread

Public Class FormNetworkChannel

    ''' <summary>
    ''' Must be assigned before the button is clicked, because the click handler reads active
    ''' sensors and selects them through it.
    ''' </summary>
    Private _DutCon As iVIBEcontrol
    ''' <summary>
    ''' Read by the closing handler to refuse closing while a channel change is running.
    ''' </summary>
    Private _Busy As Boolean = False
    Private _newText As String = ""

    Public Property DutCon() As iVIBEcontrol
        Get
            Return _DutCon
        End Get
        Set(ByVal Value As iVIBEcontrol)
            _DutCon = Value
        End Set
    End Property

    ' ---------------------------------------------------------------------------------------------
    '           BUSY Property & Window  
    ' ---------------------------------------------------------------------------------------------
    Public Property Busy() As Boolean
        Get
            Return _Busy
        End Get
        Set(ByVal Value As Boolean)
            _Busy = Value
            ' Disabling the button and text box while busy stops a second click from starting an
            ' overlapping write sequence.
            If Value Then
                LabelBusy.Visible = True
                ButtonSetChannel.Enabled = False
                TextBoxChannel.Enabled = False
            Else
                LabelBusy.Visible = False
                ButtonSetChannel.Enabled = True
                TextBoxChannel.Enabled = True
            End If
            ' The click handler blocks the UI thread with Sleep, so the form is repainted and
            ' pending messages are pumped here to show the change at once.
            Refresh()
            System.Windows.Forms.Application.DoEvents()
        End Set
    End Property


    ' ---------------------------------------------------------------------------------------------
    '           newText Property 
    ' ---------------------------------------------------------------------------------------------
    Public Property newText() As String
        Get
            Return _newText
        End Get
        Set(ByVal Value As String)
            Dim defaultText As String = "Setting Network Channel"
            ' For example, setting "sensor 3" shows "Setting Network Channel sensor 3".
            LabelBusy.Text = defaultText & " " & Value
            Refresh()
            System.Windows.Forms.Application.DoEvents()
        End Set
    End Property

    ' ---------------------------------------------------------------------------------------------
    '           FORM LOAD
    ' ---------------------------------------------------------------------------------------------
    Private Sub FormNetworkChannel_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        LabelBusy.Visible = False

        Dim rData As UInt32 = 0

        ' Read Base sensor
        rData = Dut.ReadUnsigned(Reg.Item("TX_POWER_CTRL_16K"))
        ' The channel shown at load comes from the base register, not from any sensor.
        TextBoxChannel.Text = TxCtrlGetChannelNum(rData).ToString

    End Sub

    Private Function TxCtrlGetChannelNum(ByVal regCode As UInt32) As UInt32
        ' The channel lives in bits 8 to 13. For example, &H0A1F masked gives &H0A00 = 2560, and
        ' 2560 / 256 = 10. The masked value is always a multiple of 256, so the floating-point
        ' division is exact.
        Return CUInt((regCode And &H3F00UL) / 256)
    End Function
    ' ---------------------------------------------------------------------------------------------
    '           BUTTON Set Channel
    ' ---------------------------------------------------------------------------------------------
    Private Sub ButtonSetChannel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonSetChannel.Click

        Dim channelNumber As UInt32 = 0

        ' TryParse rejects an empty box, a negative number, decimals and any non-digit text.
        If Not UInt32.TryParse(TextBoxChannel.Text, channelNumber) Then
            MsgBox("Channel number must be a unitary integer.", MsgBoxStyle.Critical)
            Exit Sub
        End If

        ' The cap is 50 even though the six-bit field could hold up to 63.
        If channelNumber > 50 Then
            MsgBox("ERROR, channelNumber > 50; sub writeChannel", MsgBoxStyle.Critical)
            Exit Sub
        End If


        ' This disables input and shows the busy label until the sequence ends, also when a
        ' register access throws partway.
        Busy = True
        Try
        ' ------------------------------------------------------------------------------------
        '           Loop through sensors and establish new channel size
        ' ------------------------------------------------------------------------------------
        Dim i As Int32
        ' Sensor slots 1 to 6 are checked; inactive slots are skipped.
        For i = 1 To 6
            If (DutCon.SensorsOnNetwork.IsActive(i)) Then
                newText = "sensor " & i.ToString

                ' Selects sensor i on DutCon before its registers are written.
                DutCon.sensorSelected = i
                ' ----- Set Sensor based on 229 Clock -----
                Sleep(1)
                writeChannel(channelNumber, "229")
                Sleep(10)
                Dut.WriteUnsigned(Reg.Item("COMMAND_S"), 64)
                ' ---- Execute FLASH_UPDATE Function
                Dut.WriteUnsigned(Reg.Item("COMMAND_16K"), 2)
                ' ---- Wait for command execution to complete
                Sleep(800)
                Dut.WriteUnsigned(Reg.Item("COMMAND_S"), 128)
                ' ---- Execute FLASH_UPDATE Function
                Dut.WriteUnsigned(Reg.Item("COMMAND_16K"), 2)
                ' ---- Wait for command execution to complete
                Sleep(800)
                ' The sensor index goes into the data buffer before command 256 is issued on the
                ' base.
                Dut.WriteUnsigned(Reg.Item("COMMAND_DATA_BUF"), CUInt(i))
                Sleep(10)
                Dut.WriteUnsigned(Reg.Item("COMMAND_16K"), 256)
                ' ---- Wait for command execution to complete
                Sleep(1)

                ' Reset the IRQ signal to clear the DDS model and start data generation
                Dut.WriteUnsigned(Reg.Item("GPO_CTRL"), &H8)
                ' Each sensor is marked inactive after reprogramming; SensorDetectAll below
                ' rebuilds the active list.
                DutCon.SensorsOnNetwork.setNotActive(i)
                Sleep(100)
            End If
        Next

        newText = "Base"
        ' The base is switched only after every active sensor has been reprogrammed.
        writeChannel(channelNumber, "16K")

        ' stop then start for each to ensure we get the marching binary
        Dut.WriteUnsigned(Reg.Item("COMMAND_16K"), 64)
        ' ---- Wait for command execution to complete
        Sleep(500)
        Dut.WriteUnsigned(Reg.Item("COMMAND_16K"), 128)
        ' Wait for command execution to complete
        Sleep(500)

        ' Sensors are rediscovered on the new channel before the network grid is refreshed.
        DutCon.SensorDetectAll()
        FormNetwork.dgUpdate()
        Finally
        ' Runs even if a register access throws, so the controls are always re-enabled.
        Busy = False
        End Try

    End Sub

    ' ---------------------------------------------------------------------------------------------
    '           Function writeChannel; write channel number to the ADIS1600
    ' ---------------------------------------------------------------------------------------------
    Private Sub writeChannel(ByVal channelNum As UInt32, ByVal target229or16K As String)

        Dim TXwrite As UInt32
        Dim txPwr As UInt32
        Dim txPwrRegister As String

        ' This repeats the caller's check. If it fails, only this write is skipped and the caller
        ' carries on with its sequence.
        If channelNum > 50 Then
            MsgBox("ERROR, chanelNumber > 50; sub writeChannel", MsgBoxStyle.Critical)
            Exit Sub
        End If

        ' Only the exact strings "229" and "16K" are accepted; any other case or spelling is
        ' rejected.
        If Not (target229or16K = "229" Or target229or16K = "16K") Then
            MsgBox("Error sub write channel: Unknown Target code", MsgBoxStyle.Critical)
            Exit Sub
        End If

        ' ---------------------------------------------------------------
        '           Determine Register for Transmit Power Control
        ' ---------------------------------------------------------------
        txPwrRegister = "TX_POWER_CTRL_S" ' default to 229 sensor
        If target229or16K = "16K" Then
            txPwrRegister = "TX_POWER_CTRL_16K"
        End If


        ' ----------------------------------------------------------
        '           Read TX_POWER_CTRL register
        ' ----------------------------------------------------------

        ' Keep the current value of txPwr
        txPwr = CUInt(Dut.ReadUnsigned(Reg(txPwrRegister)) And 31UL)

        ' Add the channel offset
        TXwrite = CUInt(channelNum * 256.0) Or txPwr

        ' Write new channel
        Sleep(10)
        ' Only bits 0 to 4 of the old value are kept; all other bits are replaced. For example, an
        ' old value of &H2C17 keeps &H17, and channel 12 gives 12 * 256 = &H0C00, so &H0C17 is
        ' written.
        Dut.WriteUnsigned(Reg.Item(txPwrRegister), TXwrite)

    End Sub

    ' ---------------------------------------------------------------------------------------------
    '           FORM CLOSING
    ' ---------------------------------------------------------------------------------------------
    Private Sub FormNetworkChannel_FormClosing(ByVal sender As Object, _
                                   ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing

        If Busy Then
            MsgBox("Network Channel Window may not be closed while busy." & vbCrLf & vbCrLf, _
                   MsgBoxStyle.OkOnly, Application.ProductName)
            ' Cancelling the event keeps the form open until Busy is cleared.
            e.Cancel = True
        End If

    End Sub
End Class

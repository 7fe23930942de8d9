Imports System.IO

''' <summary>
''' The screens as a user reaches them from FormMain: start, USB utilities, network control, set
''' channel and the channel search.
''' </summary>
Public Class FormTests
    Implements IDisposable

    ''' <summary>
    ''' xUnit creates a new instance of this class for each test and disposes it afterwards, so
    ''' Finish runs once per test even when an assertion has already failed.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        Finish()
    End Sub

    <Fact>
    Public Sub StartShowsNoConnectionUntilTheBoardConnects()
        ' With connect:=False no scan has run yet, so the main window must show its disconnected
        ' state until ScanForBlackFin is called below.
        Dim main As FormMain = Start(Board, connect:=False)
        Assert.Equal("Error", main.StatusGeneral.Text)
        Assert.Equal("NO USB connection", main.StatusUSB.Text)
        Assert.Equal(Color.Pink, main.StatusUSB.BackColor)
        Assert.False(main.ButtonNetwork.Enabled)

        ' The scan is called directly rather than through a button, and the same open window is
        ' expected to switch to Ready, clear the USB text and enable the network button.
        gUtilities.ScanForBlackFin()
        Assert.Equal("Ready", main.StatusGeneral.Text)
        Assert.Equal("", main.StatusUSB.Text)
        Assert.True(main.ButtonNetwork.Enabled)
    End Sub

    <Fact>
    Public Sub UsbUtilitiesConnectsBlinksAndDisconnects()
        Dim main As FormMain = Start(Board, connect:=False)
        Dim seen As New List(Of String)
        Dim d As New Dialogs
        ' The checks run inside the Once handler while the USB window is open, and are only
        ' recorded into seen; they are asserted after Run returns.
        d.Once(Function() Forms.FormUSB.Visible,
               Sub()
                   Dim usb As FormUSB = Forms.FormUSB
                   seen.Add(usb.Status2.Text)
                   usb.ButtonConnect.PerformClick()
                   ' Compile time, host revision, GUID, status text and colour are joined into one
                   ' string, so the whole connected state is compared as a single expected
                   ' element.
                   seen.Add(String.Join("|", usb.lblCompileTime.Text, usb.lblHostRev.Text, usb.lblGUID.Text, usb.Status2.Text, usb.Status2.BackColor.Name))
                   usb.ButtonLED.PerformClick()
                   seen.Add(usb.Status2.Text)
                   usb.ButtonDisConnect.PerformClick()
                   ' After disconnecting, Connect must be enabled again, which the expected "No
                   ' connection|True" checks.
                   seen.Add(usb.Status2.Text & "|" & usb.ButtonConnect.Enabled)
                   usb.Close()
               End Sub)
        d.Run(Sub() main.ButtonUSB.PerformClick())

        Assert.Equal({"No connection", "Jan 02 2017 08:15:00|3.2.1|0f8fad5b-d9cb-469f-a165-70867728950e|Connected|LightGreen",
                      "Connected", "No connection|True"}, seen)
        ' Connecting and then disconnecting inside the USB window leaves the main window
        ' disconnected, with the network button still disabled.
        Assert.Equal("NO USB connection", main.StatusUSB.Text)
        Assert.False(main.ButtonNetwork.Enabled)
    End Sub

    <Fact>
    Public Sub ConnectWithNoBoardSaysSo()
        Dim main As FormMain = Start(Nothing, connect:=False)
        Dim status As String = Nothing
        Dim d As New Dialogs
        ' With no board the click fails, and Answer dismisses the message it raises; the last
        ' step, whose condition is always true, reads the status only after that message has gone.
        d.Once(Function() Forms.FormUSB.Visible, Sub() Forms.FormUSB.ButtonConnect.PerformClick()) _
         .Answer() _
         .Once(Function() True, Sub()
                                    status = Forms.FormUSB.Status2.Text
                                    Forms.FormUSB.Close()
                                End Sub)
        d.Run(Sub() main.ButtonUSB.PerformClick())

        Assert.StartsWith("Unable to connect to an EVAL-ADIS board.", d.Messages.Single())
        Assert.Equal("No connection", status)
        Assert.Equal("NO USB connection", main.StatusUSB.Text)
    End Sub

    <Fact>
    Public Sub FailedFirmwareUpdateRetriesOrCancels()
        Dim main As FormMain = Start(Board, connect:=False)
        ' Deleting the file named by EVAL_ADIS_BOARD takes the board away, and writing it back
        ' brings the board back for the next connect.
        Dim boardFile As String = Environment.GetEnvironmentVariable("EVAL_ADIS_BOARD")
        ' The board is lost while the firmware message is up, once per lose; it comes back as
        ' version 4, which only a connect made by Retry reads.
        Dim lose As Boolean = True
        ' The handler runs on every visibility change but deletes the file only on the first
        ' showing after lose is set; it clears lose every time, so the cancel half must set it
        ' again.
        AddHandler Forms.FormMessage.VisibleChanged,
            Sub()
                If Forms.FormMessage.Visible AndAlso lose Then File.Delete(boardFile)
                lose = False
            End Sub
        Dim connected As Boolean
        Dim retry As New Dialogs
        ' Once waits until the file is gone and rewrites it as version 4; the message is then
        ' answered with Retry, and the reconnect must report AdisMajorRev 4.
        retry.Once(Function() Not File.Exists(boardFile), Sub() File.WriteAllText(boardFile, Board.Replace("version 3", "version 4"))) _
             .Answer(DialogResult.Retry).Run(Sub() connected = gUtilities.ScanForBlackFin())
        Assert.True(connected)
        Assert.Equal(4, Sdp.GetVersion().AdisMajorRev)

        ' This re-arms the handler, so the board is lost again while the next firmware message is
        ' up.
        lose = True
        Dim cancel As New Dialogs
        ' No Once step restores the file here, so answering Cancel leaves ScanForBlackFin
        ' returning False and the main window disconnected.
        cancel.Answer(DialogResult.Cancel).Run(Sub() connected = gUtilities.ScanForBlackFin())
        Assert.False(connected)
        Assert.Equal("NO USB connection", main.StatusUSB.Text)
        ' Each scan raised exactly one message, and for both it is the firmware-update error.
        For Each d As Dialogs In {retry, cancel}
            Assert.StartsWith("Error encountered while updating EVAL-ADIS Firmware.", d.Messages.Single())
        Next
    End Sub

    <Fact>
    Public Sub NetworkListsScratchDAndScanRebuildsItFromTheSensors()
        ' Without connect:=False the board starts connected, which the network button needs in
        ' order to be enabled.
        Dim main As FormMain = Start(Board)
        Dim seen As New List(Of String)
        Dim d As New Dialogs
        d.Once(Function() Forms.FormNetwork.Visible,
               Sub()
                   seen.Add(GridStatus())
                   Forms.FormNetwork.ButtonDetectAll.PerformClick()
                   seen.Add(GridStatus())
                   Forms.FormNetwork.Close()
               End Sub)
        d.Run(Sub() main.ButtonNetwork.PerformClick())

        ' GridStatus gives one word per row: rows 1, 2 and 4 start Active, and after
        ' ButtonDetectAll rows 1 to 3 are Active.
        Assert.Equal({"Active Active na Active na na", "Active Active Active na na na"}, seen)
    End Sub

    <Fact>
    Public Sub AddAndRemoveSensorFollowTheRowStatus()
        Dim main As FormMain = Start(Board)
        Dim net As FormNetwork = Forms.FormNetwork
        Dim seen As New List(Of String)
        Dim d As New Dialogs
        ' Each Answer dismisses the message raised by the click before it, so d.Messages holds the
        ' five texts in click order; the sensor numbers they report do not follow the row indices
        ' passed to ClickRow.
        d.Once(Function() net.Visible, Sub() net.ButtonAddSensor.PerformClick()).Answer() _
         .Once(Function() True, Sub() ClickRow(0, net.ButtonAddSensor)).Answer() _
         .Once(Function() True, Sub() ClickRow(3, net.ButtonRemoveSensor)).Answer() _
         .Once(Function() True, Sub() ClickRow(3, net.ButtonAddSensor)).Answer() _
         .Once(Function() True, Sub() ClickRow(5, net.ButtonAddSensor)).Answer() _
         .Once(Function() True,
               Sub()
                   seen.Add(GridStatus())
                   ' Removing with PreserveID turns the first row to na and leaves
                   ' COMMAND_DATA_BUF 1 and COMMAND_16K 256; the plain removal then gives 2 and
                   ' 32768.
                   ClickRow(1, net.ButtonRemoveSensorPreserveID)
                   seen.Add(GridStatus() & "|" & Read("COMMAND_DATA_BUF") & "|" & Read("COMMAND_16K"))
                   ClickRow(2, net.ButtonRemoveSensor)
                   seen.Add(GridStatus() & "|" & Read("COMMAND_DATA_BUF") & "|" & Read("COMMAND_16K"))
                   net.Close()
               End Sub)
        d.Run(Sub() main.ButtonNetwork.PerformClick())

        Assert.Equal({"Sensor # ( 2 ) is already active.", "Sensor # ( 1 ) is already active.", "Sensor # ( 3 ) is Not on the Network.",
                      "Sensor # ( 3 ) was added to the network", "Sensor # ( 5 ) was NOT added to the network"}, d.Messages)
        Assert.Equal({"Active Active Active Active na na", "na Active Active Active na na|1|256",
                      "na na Active Active na na|2|32768"}, seen)
    End Sub

    <Fact>
    Public Sub SetChannelWritesEveryActiveSensorThenTheBase()
        Dim main As FormMain = Start(Board)
        Dim ch As FormNetworkChannel = Forms.FormNetworkChannel
        Dim seen As New List(Of String)
        Dim d As New Dialogs
        d.Once(Function() Forms.FormNetwork.Visible, Sub() Forms.FormNetwork.ButtonChangeChannel.PerformClick()) _
         .Once(Function() ch.Visible,
               Sub()
                   seen.Add(ch.TextBoxChannel.Text)
                   ' "1.5" is rejected as not a whole number and "51" as above 50, each with one
                   ' message that the following Answer dismisses.
                   ch.TextBoxChannel.Text = "1.5"
                   ch.ButtonSetChannel.PerformClick()
               End Sub).Answer() _
         .Once(Function() True,
               Sub()
                   ch.TextBoxChannel.Text = "51"
                   ch.ButtonSetChannel.PerformClick()
               End Sub).Answer() _
         .Once(Function() True,
               Sub()
                   ' The upper byte 0x0A matches the channel 10 first shown in the text box; after
                   ' setting 12, sensors 1 and 2 and the base read 0x0C there, while sensor 3
                   ' keeps 0A15 and sensor 4 reads 0C00.
                   seen.Add(Read("TX_POWER_CTRL_16K").ToString("X4"))
                   ch.TextBoxChannel.Text = "12"
                   ch.ButtonSetChannel.PerformClick()
                   For Each s As Integer In {1, 2, 3, 4}
                       ' sensorSelected is set before each read, so every TX_POWER_CTRL_S value is
                       ' recorded against that sensor number.
                       main.DutControl.sensorSelected = s
                       seen.Add(s & ":" & Read("TX_POWER_CTRL_S").ToString("X4"))
                   Next
                   seen.Add(Read("TX_POWER_CTRL_16K").ToString("X4"))
                   seen.Add(GridStatus())
                   ' A board lost partway through the sequence leaves the window usable. Busy is
                   ' cleared here only so that the window closes, and the test ends, either way.
                   Sdp.Disconnect()
                   ' With the board disconnected, the click throws InvalidOperationException out
                   ' of PerformClick, yet the button is still expected to be enabled afterwards.
                   Assert.Throws(Of InvalidOperationException)(Sub() ch.ButtonSetChannel.PerformClick())
                   seen.Add(ch.ButtonSetChannel.Enabled.ToString)
                   ch.Busy = False
                   ch.Close()
                   Forms.FormNetwork.Close()
               End Sub)
        d.Run(Sub() main.ButtonNetwork.PerformClick())

        Assert.Equal({"Channel number must be a unitary integer.", "ERROR, channelNumber > 50; sub writeChannel"}, d.Messages)
        Assert.Equal({"10", "0A1F", "1:0C15", "2:0C15", "3:0A15", "4:0C00", "0C1F", "Active Active Active na na na", "True"}, seen)
    End Sub

    <Fact>
    Public Sub ScanAllChannelsPausesResumesAndSaysWhichChannelIsLeft()
        Dim main As FormMain = Start(Board)
        Dim search As FormNetworkSearch = Forms.FormNetworkSearch
        Dim rows As New List(Of String)
        Dim row As Func(Of Integer, String) =
            Function(r) String.Join(" ", Enumerable.Range(1, 7).Select(Function(c) search.DataGridView1.Item(c, r).Value))
        Dim d As New Dialogs
        ' The chain starts the search and pauses it, resumes by pressing Start again, whose text
        ' reads Resume while paused, then pauses, resumes and waits for the row 2 marker.
        d.Once(Function() Forms.FormNetwork.Visible, Sub() Forms.FormNetwork.ButtonSearchChannels.PerformClick()) _
         .Once(Function() search.Visible, Sub() search.ButtonStart.PerformClick()) _
         .Once(Function() search.ButtonPause.Enabled, Sub() search.ButtonPause.PerformClick()) _
         .Once(Function() search.LabelSearching.Text = "Search paused.",
               Sub()
                   rows.Add(row(0) & "|" & search.ButtonStart.Text)
                   search.ButtonStart.PerformClick()
               End Sub) _
         .Once(Function() search.ButtonPause.Enabled, Sub() search.ButtonPause.PerformClick()) _
         .Once(Function() search.LabelSearching.Text = "Search paused.",
               Sub()
                   ' At the second pause row 1 has filled in, and the base TX_POWER_CTRL_16K reads
                   ' 011F.
                   rows.Add(row(0) & "|" & row(1) & "|" & Read("TX_POWER_CTRL_16K").ToString("X4"))
                   search.ButtonStart.PerformClick()
               End Sub) _
         .Once(Function() Equals("-->", search.DataGridView1.Item(0, 2).Value), Sub() search.Close()).Answer() _
         .Once(Function() True, Sub() Forms.FormNetwork.Close())
        d.Run(Sub() main.ButtonNetwork.PerformClick())

        Assert.Equal({"0 1 2 3 na na na|Resume", "0 1 2 3 na na na|1 1 2 3 na na na|011F"}, rows)
        ' That single message reports that channel 2 was set.
        Assert.StartsWith("The adis16000 channel has been set to ( 2 )", d.Messages.Single())
    End Sub
End Class

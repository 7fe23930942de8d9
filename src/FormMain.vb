Public Class FormMain
    Friend DutControl As iVIBEcontrol

    ''' <summary>
    ''' Creates the board, its SPI port and device, the ADIS16000 register map and commands from
    ''' the files beside the program, and the device control; the status bar shows no connection
    ''' until FormUSB connects.
    ''' </summary>
    Private Sub FormMain_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim dataPath As String = AppDomain.CurrentDomain.BaseDirectory
        Sdp = New AdisApi.AdisBase
        Spi = New AdisApi.iSensorSpi(Sdp)
        Dut = New adisInterface.EVALADIS_SDP.SpiDut(Spi)
        Reg = New RegMapClasses.RegMapCollection(IO.Path.Combine(dataPath, "ADIS16000_RegMap.csv"))
        Dim commands As New RegMapClasses.CommandCollection(IO.Path.Combine(dataPath, "ADIS16000_Commands.csv"))
        DutControl = New adis16000control(Reg, Dut, commands, Spi, Sdp)
        progUt = New gUtilities
        connectStatus = New gUtilities.StatusClass
        connectStatus.RegisterStatusLabels(StatusGeneral, StatusUSB)
        connectStatus.RegisterCommButton(ButtonNetwork)
        connectStatus.BFconnected = False
    End Sub

    Private Sub ButtonUSB_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonUSB.Click
        FormUSB.ShowDialog()
    End Sub

    Private Sub ButtonNetwork_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonNetwork.Click
        DutControl.initializeDUT(16000, Spi)
        FormNetwork.ShowDialog(DutControl)
    End Sub

    Private Sub FormMain_FormClosed(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles MyBase.FormClosed
        ' Disposes Set Channel while its font is alive: a message box it owned is not finalized into its layout at exit.
        My.Forms.FormNetworkChannel = Nothing
    End Sub
End Class

' Shows whether a device can be reached through Sdp, and lets the user connect, disconnect and
' flash its LED. Each action ends with GetBlackFinInfo, which probes the link by asking Sdp for
' its version. Success or failure of that probe sets the labels, the Status2 text and the shared
' connectStatus.BFconnected flag. A change to Status2 then recolors it and toggles the buttons.
Imports AdisApi
Imports Vibration_Evaluation.GlobalDeclarations

Public Class FormUSB

    Private Sub FormUSB_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        GetBlackFinInfo()
    End Sub

    Private Sub ButtonConnect_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonConnect.Click
        progUt.ScanForBlackFin()
        GetBlackFinInfo()
    End Sub

    Private Sub Status2_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Status2.TextChanged
        ' UCase makes the match case-insensitive, so the "Connected" text matches. Any other text,
        ' including "No connection", turns pink and disables the device buttons.
        Select Case UCase(Status2.Text)
            Case "CONNECTED"
                Status2.BackColor = Color.LightGreen
                UpdateButtons(True)
            Case Else
                Status2.BackColor = Color.Pink
                UpdateButtons(False)
        End Select
    End Sub

    Private Sub ButtonLED_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonLED.Click
        Try
            Sdp.FlashLed()
        Catch
            ' A failed flash is taken as a lost link, and re-probing updates the form.
            GetBlackFinInfo()
        End Try
    End Sub

    Private Sub ButtonDisConnect_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonDisConnect.Click
        Sdp.Disconnect()
        GetBlackFinInfo()
    End Sub

    Private Sub GetBlackFinInfo()
        ' An exception from any call in this block goes to the catch, so a partial read still
        ' reports no connection.
        Try
            Dim adiv As AdisVersion
            adiv = Sdp.GetVersion()
            lblCompileTime.Text = adiv.CompileDate + " " + adiv.CompileTime
            lblHostRev.Text = String.Format("{0:D}.{1:D}.{2:D}", adiv.AdisMajorRev, adiv.AdisMinorRev, adiv.AdisBuildRev)
            lblGUID.Text = Sdp.GetUserGuid().ToString
            Status2.Text = "Connected"
            connectStatus.BFconnected = True
            UpdateButtons(True)
        Catch ex As Exception
            lblHostRev.Text = ""
            lblBaseRev.Text = ""
            lblUserRev.Text = ""
            lblCompileTime.Text = ""
            lblGUID.Text = ""
            Status2.Text = "No connection"
            connectStatus.BFconnected = False
            UpdateButtons(False)
        End Try

    End Sub

    Private Sub UpdateButtons(ByVal connected As Boolean)
        ButtonDisConnect.Enabled = connected
        ButtonLED.Enabled = connected
        ButtonConnect.Enabled = Not connected
    End Sub
End Class

' Connects to an EVAL-ADIS evaluation board through the Sdp object and then refreshes its
' firmware. The firmware is an embedded resource that is written to a temporary file, programmed
' into SDRAM, and followed by a reconnect to the board. Connection state is kept in
' connectStatus.BFconnected, and the status labels and buttons are refreshed through
' UpdateStatusBar. StatusClass holds those registered controls and redraws them whenever its flag
' is set. DatalogClass only stores data-logging settings and their defaults.
Option Explicit On
Option Strict On

Imports System
Imports System.IO
Imports System.Threading
Imports System.Threading.Thread  ''Needed for .Sleep and other cool stuff
Imports adisInterface
Imports adisInterface.EVALADIS_SDP


Public Class gUtilities

    ''' <summary>
    ''' Returns False at once if the first connect throws. Otherwise it loops until firmware
    ''' programming and the reconnect both succeed (returns True) or the user presses Cancel on the
    ''' retry prompt (returns False).
    ''' </summary>
    Public Shared Function ScanForBlackFin() As Boolean

        Dim MsgStr As String
        Dim Connection_Sucessfull As Boolean = False
        Dim Connection_Failed As Boolean = False
        ' The same value is passed unchanged to both ConnectWithDialog calls.
        Dim UsbInterfaceBaseAddress As Long = 7279299650606071811

        Do
            ' Each pass starts by assuming a connection. Only the failure branches clear the flag,
            ' so a pass with no exception leaves it True for the final return.
            connectStatus.BFconnected = True
            Connection_Failed = False

            'connecting and scanning for Blackfin USB devices
            Try
                ''''''''' New Code using flash and DLL '''''''''''''''''''''
                Sdp.ConnectWithDialog(UsbInterfaceBaseAddress, 0L) ''New Code
                Connection_Sucessfull = True

            Catch exc As System.Exception
                MsgStr = "Unable to connect to an EVAL-ADIS board."
                MsgStr = MsgStr & vbCrLf & vbCrLf & "Error Message: " & exc.Message
                MsgBox(MsgStr, vbOKOnly, Application.ProductName)

                ' A failed first connect returns without offering a retry and without reaching the
                ' refresh after the loop. The status display is updated only through this setter.
                connectStatus.BFconnected = False
                Return connectStatus.BFconnected

            End Try
            '''''''''''''''''''New Code Ends '''''''''''''''''''''''''''''''

            If Connection_Sucessfull Then ''If a valid USB connection was established then we will update the firmware

                ' The message window stays visible through the retry prompt and is hidden only
                ' after the Try block ends.
                FormMessage.ShowMessage("Updating EVAL-ADIS Firmware", "USB utilities")
                Dim FirmwarePath As String = ""
                Try
                    '''''''''''' New Code with FLASH and usb dll ' '''''''''''''''''''''''
                    ''This are the most current firmware and flash files found in the resources and will be used to update the SD Ram

                    FirmwarePath = Path.GetTempFileName()

                    ' The resource bytes are written in one call with a buffer sized to the whole
                    ' resource, because ProgramSDRAM takes a file path rather than bytes.
                    Dim sdramBuffer As Byte() = My.Resources.SDP_Firmware
                    Dim sdramStream As New System.IO.FileStream(FirmwarePath, System.IO.FileMode.Create, System.IO.FileAccess.Write, System.IO.FileShare.ReadWrite, sdramBuffer.Length, System.IO.FileOptions.None)
                    sdramStream.Write(sdramBuffer, 0, sdramBuffer.Length)
                    sdramStream.Close()
                    ''Download to SDramCH3 (above 8MB)
                    Sdp.ProgramSDRAM(FirmwarePath, True)
                    Sleep(1000) ' Allow the FX2 a moment to reset.

                    'Connect to the Firmware we just downloaded.
                    Sdp.ConnectWithDialog(UsbInterfaceBaseAddress, 0L) ' Find and connect to the USB card if  there is one.
                Catch ex As Exception
                    ' Every failure here raises the prompt. Retry runs the loop again from the
                    ' first connect; Cancel ends it with BFconnected False.
                    Connection_Sucessfull = False
                    MsgStr = "Error encountered while updating EVAL-ADIS Firmware."
                    MsgStr = MsgStr & vbCrLf & vbCrLf & "Error Message: " & ex.Message
                    Dim result As Integer = MessageBox.Show(MsgStr, Application.ProductName, MessageBoxButtons.RetryCancel, MessageBoxIcon.Exclamation)
                    If result = DialogResult.Cancel Then
                        Connection_Failed = True
                        connectStatus.BFconnected = False
                    End If
                Finally
                    ' Runs after success, failure or retry alike, so each pass deletes its own
                    ' temporary file before the next pass creates a new one.
                    If File.Exists(FirmwarePath) Then
                        File.Delete(FirmwarePath)
                    End If
                End Try

                FormMessage.Hide()

            End If

        Loop Until (Connection_Sucessfull Or Connection_Failed)
        ' Refresh after the loop so the final flag value is reflected even if no setter ran since
        ' the last change.
        connectStatus.UpdateStatusBar()
        Return connectStatus.BFconnected
    End Function

    ''' <summary>
    ''' Holds every registered label and button so that one flag change updates all of them. Setting
    ''' BFconnected always triggers a full redraw, even when the value has not changed.
    ''' </summary>
    Public Class StatusClass
        Private _BFconnected As Boolean
        Private StatusGeneralCollection As New Collections.ObjectModel.Collection(Of ToolStripStatusLabel)
        Private StatusUSBCollection As New Collections.ObjectModel.Collection(Of ToolStripStatusLabel)
        Private CommButtonCollection As New Collections.ObjectModel.Collection(Of Button)

        Public Property BFconnected() As Boolean
            Get
                Return _BFconnected
            End Get
            Set(ByVal value As Boolean)
                _BFconnected = value
                UpdateStatusBar()
            End Set
        End Property

        ''' <summary>
        ''' Each call adds one general label and one USB label, so the two lists grow in step.
        ''' Registering the same label twice makes it appear twice and be updated twice.
        ''' </summary>
        Public Sub RegisterStatusLabels(ByRef GeneralStatus As ToolStripStatusLabel, ByRef USBstatus As ToolStripStatusLabel)
            StatusGeneralCollection.Add(GeneralStatus)
            StatusUSBCollection.Add(USBstatus)
        End Sub

        Public Sub RegisterCommButton(ByRef CommButton As Button)
            CommButtonCollection.Add(CommButton)
        End Sub

        ''' <summary>
        ''' When connected, the general labels show Ready, the USB labels are cleared, and the
        ''' buttons are enabled. When disconnected, the USB labels turn pink with a warning, the
        ''' buttons are disabled, and the general labels get only new text, so they keep their
        ''' previous back color.
        ''' </summary>
        Public Sub UpdateStatusBar()

            If _BFconnected Then
                For Each tempLabel As ToolStripStatusLabel In StatusGeneralCollection
                    tempLabel.Text = "Ready"
                    tempLabel.BackColor = Color.FromKnownColor(KnownColor.Control)
                Next

                For Each tempLabel As ToolStripStatusLabel In StatusUSBCollection
                    tempLabel.Text = ""
                    tempLabel.BackColor = Color.FromKnownColor(KnownColor.Control)
                Next

                For Each tempButton As Button In CommButtonCollection
                    tempButton.Enabled = True
                Next
            Else
                For Each tempLabel As ToolStripStatusLabel In StatusGeneralCollection
                    tempLabel.Text = "Error"
                Next

                For Each tempLabel As ToolStripStatusLabel In StatusUSBCollection
                    tempLabel.Text = "NO USB connection"
                    tempLabel.BackColor = Color.Pink
                Next

                For Each tempButton As Button In CommButtonCollection
                    tempButton.Enabled = False
                Next
            End If
        End Sub
    End Class

    ''' <summary>
    ''' A plain container of logging settings. The defaults are Datalog.csv in My Documents, 1000
    ''' samples, no delay, header and scaled data on, and a comma delimiter.
    ''' </summary>
    Public Class DatalogClass
        Private _path As String = Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments)
        Private _FileName As String = "Datalog.csv"
        Private _selectedRegisters As New List(Of String)
        Private _nSamples As UInt64 = 1000
        Private _msecDelay As Int32 = 0
        Private _fileHeader As Boolean = True
        Private _scaledData As Boolean = True
        Private _fileCount As UInt64 = 0
        Private _delimiter As String = ","
        ''' <summary>
        ''' Preselects register "1" so a new settings object starts with a non-empty selection.
        ''' </summary>
        Sub New()
            _selectedRegisters.Add("1")
        End Sub
        Public Property Path() As String
            Get
                Return _path
            End Get
            Set(ByVal value As String)
                _path = value
            End Set
        End Property
        Public Property FileName() As String
            Get
                Return _FileName
            End Get
            Set(ByVal value As String)
                _FileName = value
            End Set
        End Property
        ''' <summary>
        ''' The getter returns the stored list itself, so a caller's Add or Remove changes these
        ''' settings directly.
        ''' </summary>
        Public Property SelectedRegisters() As List(Of String)
            Get
                Return _selectedRegisters
            End Get
            Set(ByVal value As List(Of String))
                _selectedRegisters = value
            End Set
        End Property
        Public Property nSamples() As UInt64
            Get
                Return _nSamples
            End Get
            Set(ByVal value As UInt64)
                _nSamples = value
            End Set
        End Property
        ''' <summary>
        ''' FileCount starts at 0, and nothing in this class changes it except the setter.
        ''' </summary>
        Public Property FileCount() As UInt64
            Get
                Return _fileCount
            End Get
            Set(ByVal value As UInt64)
                _fileCount = value
            End Set
        End Property
        Public Property delimiter() As String
            Get
                Return _delimiter
            End Get
            Set(ByVal value As String)
                _delimiter = value
            End Set
        End Property
        ''' <summary>
        ''' The value is stored as given with no range check, so zero or negative values pass
        ''' through unchanged.
        ''' </summary>
        Public Property msecDelay() As Int32
            Get
                Return _msecDelay
            End Get
            Set(ByVal value As Int32)
                _msecDelay = value
            End Set
        End Property
        Public Property fileHeader() As Boolean
            Get
                Return _fileHeader
            End Get
            Set(ByVal value As Boolean)
                _fileHeader = value
            End Set
        End Property
        Public Property scaledData() As Boolean
            Get
                Return _scaledData
            End Get
            Set(ByVal value As Boolean)
                _scaledData = value
            End Set
        End Property
    End Class

End Class

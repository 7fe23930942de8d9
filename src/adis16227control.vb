#Region "Imports"
Imports RegMapClasses
Imports AdisApi
Imports System.Math
Imports adisInterface
#End Region

''' <summary>
''' This class controls an ADIS16227 vibration sensor.
''' </summary>
''' <remarks></remarks>
#Region "Class Definition"
''' <summary>
''' Single-sensor implementation of iVIBEcontrol; sensor index 1 is the only one it accepts, and
''' every data read writes into Sensor(1).
''' </summary>
Public Class adis16227control : Inherits System.EventArgs
    Implements iVIBEcontrol
    '============================================================================
    '==========================================================================================================================
    Protected Dut As adisInterface.IDutInterface
    ''' <summary>
    ''' Register map shared with the caller; ReadBuffers temporarily changes the IsTwosComp flag on
    ''' its buffer registers, so other users of the same map see that change while a read is
    ''' running.
    ''' </summary>
    Protected Reg As New RegMapCollection
    ''' <summary>
    ''' flashReg, flashWord and flashDelay are used only by UpdateFlash, which writes flashWord to
    ''' flashReg and then sleeps flashDelay milliseconds; being Protected, a subclass can change
    ''' them.
    ''' </summary>
    Protected flashReg As String = "COMMAND"
    Protected flashWord As UInt32 = &H8
    Protected flashDelay As Integer = 1200
    Protected cmdCollection As New CommandCollection

    Protected _recordMode As iVIBEcontrol.CapMode = New iVIBEcontrol.CapMode
    Protected _alarms As New AlarmsClass
    Protected _pollingStop As Boolean = False
    Protected _recinfo As New iVIBEcontrol.RecInfoClass
    '============================================================================
    Public AlarmStatus(3) As iVIBEcontrol.AlarmStatusClass
    '============================================================================
#Region "Implemented Interface iVibe"
    ''' <summary>
    ''' Stores the caller's objects without copying them, creates alarm status entries 1 to 3 (entry
    ''' 0 stays Nothing), and marks sensor 1 active and selected. Any exception is shown in a
    ''' message box instead of being thrown, so the caller can receive a partly set up object.
    ''' </summary>
    Public Sub New(ByVal Reg As RegMapCollection, _
                    ByRef dutCom As adisInterface.IDutInterface, _
                    ByRef cmdCollection As CommandCollection, _
                    ByRef BFspi As AdisApi.iSensorSpi, _
                    ByRef SDP As AdisApi.AdisBase)

        Try

            Me.Dut = dutCom
            Me.Reg = Reg
            Me.cmdCollection = cmdCollection
            Me.BFspi = BFspi
            Me.dConSdp = SDP
            AlarmStatus(1) = New iVIBEcontrol.AlarmStatusClass
            AlarmStatus(2) = New iVIBEcontrol.AlarmStatusClass
            AlarmStatus(3) = New iVIBEcontrol.AlarmStatusClass

            Me.SensorsOnNetwork.setActive(1)
            Me.sensorSelected = 1
            ' _sensor has indices 0 and 1; only index 1 is filled because sensorSelected accepts
            ' nothing but 1.
            Sensor(1) = New iVIBEcontrol.SensorClass
        Catch ex As Exception
            MsgBox(ex.Message & vbCrLf & "16227control.vb")
        End Try

    End Sub
    Public Sub RealTimeStop() Implements iVIBEcontrol.RealTimeStop

    End Sub
    '================================================================================
    '================================================================================
    Public Property AutoModeOne() As Boolean Implements iVIBEcontrol.AutoModeOne
        Get
            Return _AutoModeOne
        End Get
        Set(ByVal value As Boolean)
            _AutoModeOne = value
        End Set
    End Property
    Dim _AutoModeOne As Boolean
    '================================================================================
    Public Property userCancel() As Boolean Implements iVIBEcontrol.userCancel
        Get
            Return _userCancel
        End Get
        Set(ByVal value As Boolean)
            _userCancel = value
        End Set
    End Property
    Dim _userCancel As Boolean
    '================================================================================
    Public Property upDateIntervalSec() As Double Implements iVIBEcontrol.upDateIntervalSec
        Get
            Return _upDateIntervalSec
        End Get
        Set(ByVal value As Double)
            _upDateIntervalSec = value
        End Set
    End Property
    Dim _upDateIntervalSec As Double

    ''' <summary>
    ''' Always returns 1.0 and does not read upDateIntervalSec.
    ''' </summary>
    Public Function UpdateIntervalRead() As Double Implements iVIBEcontrol.UpdateIntervalRead
        Return 1.0
    End Function
    Public Property statusCode() As Integer Implements iVIBEcontrol.statusCode
        Get
            Return _statusCode
        End Get
        Set(ByVal value As Integer)
            _statusCode = value
        End Set
    End Property
    Dim _statusCode As Integer = 0

    Public Property axisSelected() As iVIBEcontrol.axis Implements iVIBEcontrol.axisSelected
        Get
            Return _axisSelected
        End Get
        Set(ByVal value As iVIBEcontrol.axis)
            _axisSelected = value
        End Set
    End Property
    Dim _axisSelected As iVIBEcontrol.axis = Nothing

    Public Property Sensor() As iVIBEcontrol.SensorClass() Implements iVIBEcontrol.Sensor
        Get
            Return _sensor
        End Get
        Set(ByVal value As iVIBEcontrol.SensorClass())
            _sensor = value
        End Set
    End Property
    Dim _sensor(1) As iVIBEcontrol.SensorClass

    Public Property dConSdp() As AdisApi.AdisBase Implements iVIBEcontrol.dConSdp
        Get
            Return _SDP
        End Get
        Set(ByVal value As AdisApi.AdisBase)
            _SDP = value
        End Set
    End Property
    Dim _SDP As AdisApi.AdisBase


    '=====================================================================================================================
    '=====================================================================================================================
    Public Sub PeriodicModeSet(ByVal upDateSec As Integer) Implements iVIBEcontrol.PeriodicModeSet


    End Sub
    '----------------------------------------------------------------------------------------------
    Public Sub Trigger() Implements iVIBEcontrol.Trigger


    End Sub
    '---------------------------------------------------------------------------------------------
    Public Function waitForRealTimeData() As Boolean Implements iVIBEcontrol.waitForRealTimeData
        ' The buffer is read whether or not the wait succeeded; the caller learns the outcome only
        ' from the returned flag.
        Dim ok As Boolean = waitForGPIO()  'waits for sample complete
        ' Resets the buffer pointer to 0 so the 116-sample read below starts at the first buffer
        ' location rather than wherever the previous read stopped.
        Dut.WriteUnsigned(Reg("BUF_PNTR"), &H0) 'set first buffer location to read
        ' x reads X_BUF and z reads Z_BUF; any other axis value, including the default Nothing,
        ' falls through to Y_BUF. In every case the result is stored in dataX.
        If axisSelected = iVIBEcontrol.axis.x Then
            Sensor(sensorSelected).dataX = Dut.ReadScaledValue(Reg("X_BUF"), 116)
        ElseIf axisSelected = iVIBEcontrol.axis.z Then
            Sensor(sensorSelected).dataX = Dut.ReadScaledValue(Reg("Z_BUF"), 116)
        Else
            Sensor(sensorSelected).dataX = Dut.ReadScaledValue(Reg("Y_BUF"), 116)
        End If
        Return ok

    End Function
    Public Property sensorSelected() As Integer Implements iVIBEcontrol.sensorSelected
        Get
            Return _sensorSelected
        End Get
        Set(ByVal value As Integer)
            ' Any value other than 1 is rejected with a message box and leaves the previous
            ' selection unchanged, so Sensor(sensorSelected) always indexes slot 1.
            If value = 1 Then
                _sensorSelected = value
            Else
                MsgBox("ERROR:   16227 Control module" & vbCrLf & _
                "16227 cannot select sensor ( " & value.ToString & " )", MsgBoxStyle.Exclamation)
            End If
        End Set
    End Property
    Dim _sensorSelected As Integer = 1

    Public Property SensorsOnNetwork() As iVIBEcontrol.SensorOnNetworkClass Implements iVIBEcontrol.SensorsOnNetwork
        Get
            Return _SensorsOnNetwork
        End Get
        Set(ByVal value As iVIBEcontrol.SensorOnNetworkClass)
            _SensorsOnNetwork = value
        End Set
    End Property
    Dim _SensorsOnNetwork As New iVIBEcontrol.SensorOnNetworkClass

    Public Property BFspi() As AdisApi.iSensorSpi Implements iVIBEcontrol.BFspi
        Get
            Return _BFspi
        End Get
        Set(ByVal value As AdisApi.iSensorSpi)
            _BFspi = value
        End Set
    End Property
    Dim _BFspi As AdisApi.iSensorSpi
    Public Property Alarms() As AlarmsClass Implements iVIBEcontrol.Alarms
        Get
            Return _alarms
        End Get
        Set(ByVal value As AlarmsClass)
            _alarms = value
        End Set
    End Property
    Public Property recInfo() As iVIBEcontrol.RecInfoClass Implements iVIBEcontrol.recInfo
        Get
            Return _recinfo
        End Get
        Set(ByVal value As iVIBEcontrol.RecInfoClass)
            _recinfo = value
        End Set
    End Property
    '---------------------------------------------------------------------------------------
    '-----------------------------------------------------------------------------------
    Public Function AlarmStatusRead() As List(Of UInt32) Implements iVIBEcontrol.AlarmStatusRead
        Dim status As New List(Of UInt32)

        ' The list is returned in X, Y, Z order (indices 0, 1, 2), one raw status word per axis.
        Dim xStatus As UInt32 = Dut.ReadUnsigned(Reg.Item("ALM_X_STAT"))
        Dim yStatus As UInt32 = Dut.ReadUnsigned(Reg.Item("ALM_Y_STAT"))
        Dim zStatus As UInt32 = Dut.ReadUnsigned(Reg.Item("ALM_Z_STAT"))
        status.Add(xStatus)
        status.Add(yStatus)
        status.Add(zStatus)

        Return status
    End Function
    Public Overridable Function AlarmsReadAll() As AlarmsClass.LsbValuesArray() Implements iVIBEcontrol.AlarmsReadAll
        ' Four entries, one per sample rate option 0 to 3; the objects created below are replaced
        ' by the ones AlarmsReadSRO returns.
        Dim alarmsLocal(3) As AlarmsClass.LsbValuesArray

        alarmsLocal(0) = New AlarmsClass.LsbValuesArray
        alarmsLocal(1) = New AlarmsClass.LsbValuesArray
        alarmsLocal(2) = New AlarmsClass.LsbValuesArray
        alarmsLocal(3) = New AlarmsClass.LsbValuesArray
        For i As Integer = 0 To 3
            alarmsLocal(i) = AlarmsReadSRO(i)
        Next


        Return alarmsLocal
    End Function
    ''' <summary>
    ''' Reads alarm slots 1 to 6 for one sample rate option; index 0 of each Values array is never
    ''' filled.
    ''' </summary>
    Public Function AlarmsReadSRO(ByVal SROpt As Integer) As AlarmsClass.LsbValuesArray
        Dim alarmValuePointerValue As UInt32 = 0
        Dim alarmSlot As UInt32 = 0
        Dim Values As New AlarmsClass.LsbValuesArray

        alarmSlot = 1
        Do Until alarmSlot >= 7

            ' The sample rate option goes in the upper byte and the slot in the low byte. For
            ' example, SROpt 2 and slot 3 give 2*256 Or 3 = &H203.
            alarmValuePointerValue = (CUInt(SROpt * 2 ^ 8) Or alarmSlot)
            ' The pointer must be written, followed by the COMMAND word, before any ALM_* register
            ' is read; otherwise the reads return the values for the previously selected slot.
            Dut.WriteUnsigned(Reg.Item("ALM_PNTR"), alarmValuePointerValue)
            Dut.WriteUnsigned(Reg.Item("COMMAND"), &H4000)
            Values.frequencyLow(alarmSlot) = Dut.ReadUnsigned(Reg.Item("ALM_F_LOW"))
            Values.frequencyHigh(alarmSlot) = Dut.ReadUnsigned(Reg.Item("ALM_F_HIGH"))
            Values.X1(alarmSlot) = Dut.ReadUnsigned(Reg.Item("ALM_X_MAG1"))
            Values.X2(alarmSlot) = Dut.ReadUnsigned(Reg.Item("ALM_X_MAG2"))
            Values.Y1(alarmSlot) = Dut.ReadUnsigned(Reg.Item("ALM_Y_MAG1"))
            Values.Y2(alarmSlot) = Dut.ReadUnsigned(Reg.Item("ALM_Y_MAG2"))
            Values.Z1(alarmSlot) = Dut.ReadUnsigned(Reg.Item("ALM_Z_MAG1"))
            Values.Z2(alarmSlot) = Dut.ReadUnsigned(Reg.Item("ALM_Z_MAG2"))
            alarmSlot = alarmSlot + 1
        Loop
        Return Values
    End Function
    ''' <summary>
    ''' aLsbs must hold four entries (sample rate options 0 to 3), each with slots 1 to 6 filled; a
    ''' shorter array raises IndexOutOfRange partway through, after some slots have already been
    ''' written.
    ''' </summary>
    Public Overridable Sub AlarmsWrite(ByVal aLsbs() As AlarmsClass.LsbValuesArray) Implements iVIBEcontrol.AlarmsWrite
        Dim alarmValuePointerValue As UInt32 = 0
        Dim valueSelect As Integer
        Dim SROptSelect As Integer

        ' Sends a COMMAND word and waits 220 ms before the first pointer write; the loop then
        ' makes 24 passes, each with a 20 ms pause, so the whole call takes at least about 700 ms.
        Dut.WriteUnsigned(Reg.Item("COMMAND"), &H200)
        Threading.Thread.Sleep(220)

        For SROptSelect = 0 To 3
            valueSelect = 1
            Do Until valueSelect >= 7

                ' Same pointer layout as AlarmsReadSRO: option in the upper byte, slot in the low
                ' byte.
                alarmValuePointerValue = (CUInt(SROptSelect * 2 ^ 8) Or valueSelect)
                Dut.WriteUnsigned(Reg.Item("ALM_PNTR"), alarmValuePointerValue)
                'write low frequency bound
                Dut.WriteUnsigned(Reg.Item("ALM_F_LOW"), aLsbs(SROptSelect).frequencyLow(valueSelect))
                'write high frequency bounds
                Dut.WriteUnsigned(Reg.Item("ALM_F_HIGH"), aLsbs(SROptSelect).frequencyHigh(valueSelect))

                Dut.WriteUnsigned(Reg.Item("ALM_X_MAG1"), aLsbs(SROptSelect).X1(valueSelect))
                Dut.WriteUnsigned(Reg.Item("ALM_X_MAG2"), aLsbs(SROptSelect).X2(valueSelect))
                Dut.WriteUnsigned(Reg.Item("ALM_Y_MAG1"), aLsbs(SROptSelect).Y1(valueSelect))
                Dut.WriteUnsigned(Reg.Item("ALM_Y_MAG2"), aLsbs(SROptSelect).Y2(valueSelect))
                Dut.WriteUnsigned(Reg.Item("ALM_Z_MAG1"), aLsbs(SROptSelect).Z1(valueSelect))
                Dut.WriteUnsigned(Reg.Item("ALM_Z_MAG2"), aLsbs(SROptSelect).Z2(valueSelect))
                ' Each slot's values are followed by a COMMAND write and a 20 ms pause before the
                ' pointer moves to the next slot.
                Dut.WriteUnsigned(Reg.Item("COMMAND"), &H1000)
                Threading.Thread.Sleep(20)
                valueSelect = valueSelect + 1
            Loop
        Next

    End Sub
    Public Sub RecInfo_Read()
        Dim Info1 As UInt32 = Dut.ReadUnsigned(Reg.Item("REC_INFO"))
        Dim Info2 As UInt32 = Dut.ReadUnsigned(Reg.Item("FFT_AVG"))
        ' REC_INFO supplies the sample rate and range fields; FFT_AVG is read and passed on but
        ' RecInfo_Decode does not use it.
        RecInfo_Decode(Info1, Info2)
    End Sub
    Public Sub RecInfo_Decode(ByVal Info1 As UInt32, ByVal Info2 As UInt32)
        Dim masker1 As Double = &HC000
        ' Bits 15 and 14 select the sample rate option. For example, Info1 = &H4800 gives (&H4800
        ' And &HC000) / 16384 = 1, so option 1 with Fmax 6262.
        Dim SR As Single = CInt((Info1 And masker1) / 2 ^ 14)
        If SR = 0 Then
            recInfo.sampleRateOpt = 0
            recInfo.Fmax = 26000
        ElseIf SR = 1 Then
            recInfo.sampleRateOpt = 1
            recInfo.Fmax = 6262
        ElseIf SR = 2 Then
            recInfo.sampleRateOpt = 2
            recInfo.Fmax = 783
        ElseIf SR = 3 Then
            recInfo.sampleRateOpt = 3
            recInfo.Fmax = 98
        End If

        'mask to find range
        '------------------------------------------------
        masker1 = &HC00
        ' Bits 11 and 10 select the range. With Info1 = &H4800, (&H800) / 1024 = 2, giving RangeG
        ' 20. ReadBuffers depends on RangeG to choose its divisor.
        Dim range As Double = ((Info1 And masker1) / (2 ^ 10))

        If range = 0.0 Then
            recInfo.RangeG = 1
        ElseIf range = 1.0 Then
            recInfo.RangeG = 5
        ElseIf range = 2 Then
            recInfo.RangeG = 20
        ElseIf range = 3.0 Then
            recInfo.RangeG = 70
        End If
    End Sub


    ''' <summary>
    ''' Maps the same two-bit range code used by RecInfo_Decode to g; any code outside 0 to 3 gives
    ''' 1.
    ''' </summary>
    Private Function decodeCTRL2range(ByVal rcc As Double) As Integer

        Dim range As Integer
        Select Case rcc
            Case 0.0
                range = 1
            Case 1.0
                range = 5
            Case 2.0
                range = 20
            Case 3.0
                range = 70
            Case Else
                range = 1
        End Select

        Return range

    End Function
    Public Overridable Function readSelectedAxis(ByVal reglist As System.Collections.Generic.IEnumerable(Of RegClass), _
                                                   ByVal nSamples As UInt32) As Double() Implements iVIBEcontrol.readSelectedAxis
        ' Passes the register list and count straight to the device interface; no scaling is
        ' applied here, unlike ReadBuffers.
        Return Dut.ReadScaledValue(reglist, nSamples)
    End Function
    Public Sub RecordControl_Read()
        Dim ctrlValue As UInt32
        ctrlValue = Dut.ReadUnsigned(Reg.Item("REC_CTRL"))
        ' Only the low two bits are used. Code 3 matches no case and leaves RecordMode unchanged;
        ' codes 0 to 2 go through the RecordMode setter, which also writes the matching mode
        ' command back to the device.
        Dim IsolatedValue As UInt32 = ctrlValue And &H3

        Select Case IsolatedValue
            Case 0
                RecordMode = iVIBEcontrol.CapMode.manualFFT
            Case 1
                RecordMode = iVIBEcontrol.CapMode.AutomaticFFT
            Case 2
                RecordMode = iVIBEcontrol.CapMode.manualTimeDomain
        End Select


    End Sub
    '---------------------------------------------------------------------------------------------------------
    '==========================================================================================================
    '<summary>
    '   Setting RecordMode to a new value also sets buffer width, correctly, for that new record type.
    '</summary>
    Public Property RecordMode() As iVIBEcontrol.CapMode Implements iVIBEcontrol.RecordMode
        Get
            Return _recordMode
        End Get
        Set(ByVal value As iVIBEcontrol.CapMode)
            ' The stored mode is updated before BufferWidth, and the command is written after
            ' that; a failed command (reported by writeCommand) still leaves the new mode and
            ' width in place.
            _recordMode = value
            Select Case value
                Case iVIBEcontrol.CapMode.realTimeDomain
                    MsgBox("ADIS16227 does not support real time mode.")
                    BufferWidth = 1
                Case iVIBEcontrol.CapMode.manualFFT
                    ' FFT modes use 256-point buffers and time-domain capture uses 512;
                    ' ReadBuffers reads and scales exactly BufferWidth samples per axis.
                    BufferWidth = 256
                    writeCommand("Record Mode Manual FFT")
                Case iVIBEcontrol.CapMode.AutomaticFFT
                    BufferWidth = 256
                    writeCommand("Record Mode Automatic FFT")
                Case iVIBEcontrol.CapMode.manualTimeDomain
                    BufferWidth = 512
                    writeCommand("Record Mode Manual Time")
            End Select
        End Set
    End Property
    Public Property BufferWidth() As Integer Implements iVIBEcontrol.BufferWidth
        Get
            Return _bufferWidth
        End Get
        Set(ByVal value As Integer)
            _bufferWidth = value
        End Set
    End Property
    Protected _bufferWidth As Integer = 256
    '------------------------------------------------------------------------------------------------------------
    '<summary>
    '     (Levler 3) This method is needed because the level (3) order is not same for different
    '     products. Some products (records) perform a set of commands on a escape
    '     while others terminate (without the need to rewrite the END_CMD again.
    '</summary>
    '------------------------------------------------------------------------------------------------------------
    Public Overridable Sub writeEscape() Implements iVIBEcontrol.writeEscape
        ' Writes the same byte pair that CancelOp sends repeatedly in its reset loop; here it is
        ' sent once, with no check of the busy bit.
        Dut.WriteRegByte(&HE8, &HE8)
    End Sub
    '------------------------------------------------------------------------------------------------------------
    Public Sub RealTimeSamplingStart() Implements iVIBEcontrol.RealTimeSamplingStart
        ' Reads a fixed 116 samples of the selected axis into dataX; if axisSelected matches none
        ' of the three axes, no data is read.
        writeCommand("Record Mode Real Time")
        If axisSelected = iVIBEcontrol.axis.x Then
            Sensor(sensorSelected).dataX = Dut.ReadScaledValue(Reg("X_BUF"), 116)
        ElseIf axisSelected = iVIBEcontrol.axis.y Then
            Sensor(sensorSelected).dataX = Dut.ReadScaledValue(Reg("Y_BUF"), 116)
        ElseIf axisSelected = iVIBEcontrol.axis.z Then
            Sensor(sensorSelected).dataX = Dut.ReadScaledValue(Reg("Z_BUF"), 116)

        End If
    End Sub

    Public Function CancelOp() As Boolean Implements iVIBEcontrol.CancelOp
        ' Setting userCancel first ends any waitForGPIO or waitForGPIO2Levels loop running on
        ' another thread.
        userCancel = True
        If RecordMode = iVIBEcontrol.CapMode.manualFFT Or _
            RecordMode = iVIBEcontrol.CapMode.AutomaticFFT Or _
            RecordMode = iVIBEcontrol.CapMode.manualTimeDomain Then
            Dim maxIts As Integer = 0
            Dim busyBit As Integer = 0
            'Try to reset.. ( repeats if device is busy,  
            Do
                ' Sends the reset bytes, waits 1 ms and checks STATUS bit 7, for up to 100
                ' attempts (about 100 ms or more). The result is True only if bit 7 was seen set.
                Dut.WriteRegByte(&HE8, &HE8)
                Threading.Thread.Sleep(1)
                busyBit = (Dut.ReadUnsigned(Reg.Item("STATUS")) And &H80) / &H80
                maxIts += 1
            Loop While (busyBit = 0) And (maxIts < 100)
            ' Modes outside these four branches skip every assignment, so the function returns
            ' False.
            CancelOp = (busyBit = 1)


            ' In automatic FFT mode the record start/stop command is also sent, so that recording
            ' does not restart after the reset.
            If RecordMode = iVIBEcontrol.CapMode.AutomaticFFT Then
                writeCommand("Record start/stop")
            End If
        ElseIf RecordMode = iVIBEcontrol.CapMode.realTimeDomain Then
            writeCommand("Record start/stop")
            CancelOp = True
        End If

    End Function
    Public Overridable Sub AquireBufData() Implements iVIBEcontrol.AquireBufData
        ' Starting a capture is a single record start/stop command; the mode must already be set
        ' through RecordMode.
        writeCommand("Record start/stop")
    End Sub


    ''' <summary>
    ''' Compares the prodID value to the value read from the device and configures the device upon match.
    ''' </summary>
    ''' <param name="prodNumber"></param>
    ''' <param name="Spi">(param name="spi") A sPI object used to communicate with the device.</param>
    ''' <remarks></remarks>
    Public Sub initializeDUT(ByVal prodNumber As Integer, _
                            ByRef Spi As iSensorSpi) _
                            Implements iVIBEcontrol.initializeDUT
        ' A PROD_ID mismatch shows an error and returns early, leaving the SPI settings, DIO_CTRL
        ' and RecordMode untouched.
        Dim value As UInt32 = Dut.ReadUnsigned(Reg.Item("PROD_ID"))
        Dim devNumber As String
        If value <> prodNumber Then
            devNumber = prodNumber.ToString
            Dim errMsg As String = ""
            errMsg &= "The selected device number, " & devNumber & ", does not match" & vbCrLf
            errMsg &= "the PROD_ID register value, " & value.ToString
            errMsg &= ", read from the device."
            errMsg &= vbCrLf & vbCrLf & "Cannot complete DUT initialization."
            errMsg &= vbCrLf & vbCrLf & "Please check your device selection."
            MsgBox(errMsg, MsgBoxStyle.Critical)
            Exit Sub
        End If

        ' SPI clock is set to 1 MHz with 50 stall cycles before any further register access in
        ' this method.
        Spi.SclkFrequency = 1000000
        Spi.StallCycles = 50
        Dim regWord As UInt16 = 13
        Dut.WriteUnsigned(Reg.Item("DIO_CTRL"), regWord) 'configure DIO1-DIO3.
        ' Loads the device's current recording mode, which through the RecordMode setter also sets
        ' BufferWidth and rewrites the mode command.
        RecordControl_Read()
        Me.SensorsOnNetwork.setActive(1)
    End Sub
    '------------------------------------------------------------------------------------------------------------------

    '<summary>
    '   Primarily needed for AdisFC16DUT devices.
    '   TwoLevels is for 220x automatic mode 1 and 2.
    '</summary>
    Public Function waitForCapture(Optional ByVal TwoLevels As Boolean = False) As Boolean Implements iVIBEcontrol.waitForCapture
        Dim ok As Boolean = False
        'Special cases could be don by the conrol type classes (ie: replacing this class
        'before embarking on another product.
        If RecordMode = iVIBEcontrol.CapMode.AutomaticFFT And Not AutoModeOne Then
            ok = waitForGPIO2Levels()
        Else
            ok = waitForGPIO()
            AutoModeOne = False
        End If

        'read buffers
        If Not ok Then
            Return False
        End If

        ' Buffers are read only after a successful wait; a cancelled or failed wait returns False
        ' and leaves the old data in Sensor(1).
        ReadBuffers()
        ok = True
        Return ok
    End Function
    Public Sub ReadBuffers()
        ' create buffers to hold the read data
        Dim deviceRange As Integer
        Dim divisor As Double = 1
        Dim IsTwosComp As Boolean = True
        ' FFT buffers are read as unsigned magnitudes, while time-domain buffers stay two's
        ' complement.
        If RecordMode = iVIBEcontrol.CapMode.manualFFT Or RecordMode = iVIBEcontrol.CapMode.AutomaticFFT Then
            IsTwosComp = False
        End If
        Reg.Item("X_BUF").IsTwosComp = IsTwosComp
        Reg.Item("Y_BUF").IsTwosComp = IsTwosComp
        Reg.Item("Z_BUF").IsTwosComp = IsTwosComp
        Sensor(sensorSelected).dataX = Dut.ReadScaledValue(Reg.Item("X_BUF"), BufferWidth)
        Sensor(sensorSelected).dataY = Dut.ReadScaledValue(Reg.Item("Y_BUF"), BufferWidth)
        Sensor(sensorSelected).dataZ = Dut.ReadScaledValue(Reg.Item("Z_BUF"), BufferWidth)
        ' The range is read after the buffers so that the divisor matches the recording just
        ' captured.
        RecInfo_Read()
        deviceRange = recInfo.RangeG
        ' The divisor makes each range comparable on the 70 g scale. For example, range 20 in an
        ' FFT mode gives 3.5 * 2 = 7, so a scaled value of 70 becomes 10. An unknown range shows a
        ' message and keeps divisor 1.
        Select Case deviceRange
            Case 1
                divisor = 70
            Case 5
                divisor = 14
            Case 20
                divisor = 3.5
            Case 70
                divisor = 1
            Case Else
                MsgBox("unknown Rec_Ctrl1 code")
        End Select
        If RecordMode = iVIBEcontrol.CapMode.manualFFT Or RecordMode = iVIBEcontrol.CapMode.AutomaticFFT Then
            divisor = 2 * divisor
        End If

        ' Assumes each axis array holds at least BufferWidth elements, which holds because all
        ' three were just read with that count.
        For i As Integer = 0 To BufferWidth - 1
            Sensor(sensorSelected).dataX(i) = Sensor(sensorSelected).dataX(i) / divisor
            Sensor(sensorSelected).dataY(i) = Sensor(sensorSelected).dataY(i) / divisor
            Sensor(sensorSelected).dataZ(i) = Sensor(sensorSelected).dataZ(i) / divisor
        Next
        ' Restores two's complement on the shared registers so later reads outside this method,
        ' such as waitForRealTimeData, interpret samples as signed.
        Reg.Item("X_BUF").IsTwosComp = True
        Reg.Item("Y_BUF").IsTwosComp = True
        Reg.Item("Z_BUF").IsTwosComp = True
    End Sub
    '---------------------------------------------------------------------------------------------------
    Public Function GetCalDate() As Integer Implements iVIBEcontrol.GetCalDate
        Dim rx As Integer
        Dim rLst(1) As RegClass
        rLst(0) = Reg.Item("DAY_MONTH")
        rLst(1) = Reg.Item("YEAR")
        ' Both registers are read in one call, and the results come back in the same order as
        ' rLst.
        Dim wlst() As UInt32 = Dut.ReadUnsigned(rLst)
        Dim dm As Integer = Me.bcd2dec(wlst(0))
        Dim yr As Integer = Me.bcd2dec(wlst(1))
        ' Either field containing a nibble above 9 makes bcd2dec return -1, and the whole result
        ' becomes -1.
        If dm < 0 Or yr < 0 Then
            rx = -1
        Else
            ' Packs both decoded fields into one integer. For example, dm 12 and yr 34 give
            ' 10000*12 + 34 = 120034.
            rx = 10000 * dm + yr
        End If

        Return rx

    End Function
    Public Overridable Function SampleRateGet(Optional ByVal externalFrequency As Double = 0.0) As Double Implements iVIBEcontrol.SampleRateGet
        Dim smplPrd As Double
        Dim rxFreq As Double

        ' A positive externalFrequency is returned unchanged and no register is read; zero or a
        ' negative value makes it read SMPL_PRD.
        If externalFrequency > 0.0 Then
            rxFreq = externalFrequency
        Else
            Dim sr As UInt32 = Dut.ReadUnsigned(Reg.Item("SMPL_PRD"))

            Dim selectFilter2 As UInt32 = &HFF00
            ' The upper byte is the exponent. For example, SMPL_PRD = &H0300 gives 3, and 819.2 /
            ' 2^3 = 102.4.
            smplPrd = ((sr And selectFilter2) / 2 ^ 8)
            rxFreq = 819.2 / (2 ^ smplPrd)

        End If

        Return rxFreq
    End Function     'based on current sensor setup
    '=========================================================================================================================
    '=========================================================================================================================
    '=========================================================================================================================
    Public Function GetDataLogText(ByVal delim As String) As List(Of String) Implements iVIBEcontrol.GetDataLogText
        Dim rxLst As New List(Of String)
        Dim regValue As UInt32
        ' Thirteen register values are logged as name/value rows before the sample header. STATUS
        ' is written out under the label DIAG_STAT.
        regValue = Dut.ReadUnsigned(Reg.Item("REC_INFO"))
        rxLst.Add("REC_INFO1" & delim & regValue.ToString)
        regValue = Dut.ReadUnsigned(Reg.Item("STATUS"))
        rxLst.Add("DIAG_STAT" & delim & regValue.ToString)

        regValue = Dut.ReadUnsigned(Reg.Item("ALM_X_STAT"))
        rxLst.Add("ALM_X_STAT" & delim & regValue.ToString)
        regValue = Dut.ReadUnsigned(Reg.Item("ALM_Y_STAT"))
        rxLst.Add("ALM_Y_STAT" & delim & regValue.ToString)
        regValue = Dut.ReadUnsigned(Reg.Item("ALM_Z_STAT"))
        rxLst.Add("ALM_Z_STAT" & delim & regValue.ToString)

        regValue = Dut.ReadUnsigned(Reg.Item("ALM_X_PEAK"))
        rxLst.Add("ALM_X_PEAK" & delim & regValue.ToString)
        regValue = Dut.ReadUnsigned(Reg.Item("ALM_Y_PEAK"))
        rxLst.Add("ALM_Y_PEAK" & delim & regValue.ToString)
        regValue = Dut.ReadUnsigned(Reg.Item("ALM_Z_PEAK"))
        rxLst.Add("ALM_Z_PEAK" & delim & regValue.ToString)

        regValue = Dut.ReadUnsigned(Reg.Item("ALM_X_FREQ"))
        rxLst.Add("ALM_X_FREQ" & delim & regValue.ToString)
        regValue = Dut.ReadUnsigned(Reg.Item("ALM_Y_FREQ"))
        rxLst.Add("ALM_Y_FREQ" & delim & regValue.ToString)
        regValue = Dut.ReadUnsigned(Reg.Item("ALM_Z_FREQ"))
        rxLst.Add("ALM_Z_FREQ" & delim & regValue.ToString)

        regValue = Dut.ReadUnsigned(Reg.Item("TIME_STAMP_H"))
        rxLst.Add("TIME_STAMP_H" & delim & regValue.ToString)
        regValue = Dut.ReadUnsigned(Reg.Item("TIME_STAMP_L"))
        rxLst.Add("TIME_STAMP_L" & delim & regValue.ToString)

        rxLst.Add("Sample #" & delim & "X axis" & delim & "Y axis" & _
                    delim & "Z axis")
        Dim x_dbl As Double
        Dim y_dbl As Double
        Dim z_dbl As Double
        Dim counter As Integer = 0
        Dim arrayIndex As Integer = 0
        ' One row per sample, numbered from 1, with the row count taken from dataX; dataY and
        ' dataZ must be at least as long, or the loop raises IndexOutOfRange.
        For arrayIndex = 0 To Me.Sensor(Me.sensorSelected).dataX.Length - 1
            x_dbl = Sensor(sensorSelected).dataX(arrayIndex)
            y_dbl = Sensor(sensorSelected).dataY(arrayIndex)
            z_dbl = Sensor(sensorSelected).dataZ(arrayIndex)
            counter = arrayIndex + 1
            rxLst.Add(counter.ToString & delim & x_dbl.ToString & delim & _
                        y_dbl.ToString & delim & z_dbl.ToString)
        Next
        Return rxLst
    End Function
    '============================================================================================
    Public Function GetRevision() As Double Implements iVIBEcontrol.GetRevision
        Dim rx As Double
        ' REV is BCD with two decimal places. For example, &H0105 decodes to 105 and is returned
        ' as 1.05; an invalid nibble gives -1.0.
        Dim iRx As Integer = Me.bcd2dec(Dut.ReadUnsigned(Reg.Item("REV")))
        If iRx < 0 Then
            rx = -1.0
        Else
            rx = 1.0 * iRx / 100.0
        End If
        Return rx
    End Function

    Public Overridable Function ProductNumberGet() As Integer Implements iVIBEcontrol.ProductNumberGet
        Return Dut.ReadUnsigned(Reg.Item("PROD_ID"))
    End Function

    Public Sub UpdateFlash() Implements iVIBEcontrol.UpdateFlash
        ' Writes flashWord to flashReg and then blocks for flashDelay ms (1200 by default) so the
        ' device can finish before the next access.
        Dut.WriteUnsigned(Reg.Item(flashReg), flashWord)
        Threading.Thread.Sleep(flashDelay)
    End Sub

    Public Function ReadEndurance() As UInt32 Implements iVIBEcontrol.ReadEndurance
        Dim rLst(1) As RegClass
        rLst(0) = Reg.Item("ENDURANCE_UPR")
        rLst(1) = Reg.Item("ENDURANCE_LWR")
        Dim wLst As UInt32() = Dut.ReadUnsigned(rLst)
        ' The upper word is shifted 16 bits left and the lower word is ORed in. For example, upper
        ' 1 and lower 5 give 65536 + 5 = 65541.
        Dim rx As UInt32 = wLst(0) << 16
        rx = rx Or wLst(1)

        Return rx
    End Function


    Public Overridable Sub SetupDataReady(ByVal dio As Integer, ByVal Enable As Boolean, ByVal Polarity As Boolean) Implements iVIBEcontrol.SetupDataReady
        ' dio outside 1 to 2 throws before any register is touched.
        If dio < 1 Or dio > 2 Then
            Throw New ArgumentException("DIO must be in the range 1 to 2.")
        End If

        ' Clears bits 0 to 2 and keeps the rest. For example, a read of &H1237 becomes &H1230;
        ' enable ORs in 4, polarity ORs in 2 and dio 2 ORs in 1, writing back &H1237.
        Dim regWord As UInt32 = Dut.ReadUnsigned(Reg.Item("MSC_CTRL")) And &HFFF8UI
        If Enable = True Then
            regWord = regWord Or &H4UI
        End If

        If Polarity = True Then
            regWord = regWord Or &H2UI
        End If
        regWord = regWord Or dio - 1
        Dut.WriteUnsigned(Reg.Item("MSC_CTRL"), regWord)

    End Sub
    Public Overridable Sub EnableExternalTrigger(ByVal enable As Boolean)

    End Sub

    Public Sub ResetDut() Implements iVIBEcontrol.ResetDut
        ' Writes a single COMMAND word with no delay or status check afterward; any wait for the
        ' device to come back is left to the caller.
        Dut.WriteUnsigned(Reg.Item("COMMAND"), &H80)
    End Sub
    ''' <summary>
    ''' Writes a command using the REG_NAME value of the command held in the
    ''' cmdCollection using cmdKey to identify which command to write.
    ''' </summary>
    ''' <param name="cmdKey">(param name="cmdKey") Identifies the command 
    ''' in the collection.</param>
    Public Overridable Sub writeCommand(ByVal cmdKey As String) Implements iVIBEcontrol.writeCommand
        Dim cmd As CommandClass = Nothing
        Try
            ' A missing key, or a register label not in Reg, is caught here and reported in a
            ' message box; the exception is not rethrown, so callers carry on as if the command
            ' had been sent.
            cmd = cmdCollection.Item(cmdKey)
            Dim rc As RegClass = Me.Reg.Item(cmd.RegLabel)
            Dut.WriteCommand(rc, cmd)

        Catch ex As Exception
            Dim exIn As String = vbCrLf & "writeCommand (" & cmdKey & ")" & " was not executed."
            MsgBox(ex.Message & exIn, MsgBoxStyle.Critical)
        End Try
    End Sub
    Public Function waitForDR() As Boolean Implements iVIBEcontrol.waitForDR
        Dim tsp As New TimeSpan(0, 0, 0, 0)
        Dim t0 As TimeSpan = Now.TimeOfDay
        Dim tMax As New TimeSpan(0, 0, 5)
        Dim polling As Boolean = True
        ' Polls STATUS bit 7 until it is set or 5 seconds pass, measured with the time of day.
        ' When it times out, the method shows a message and returns False.
        Do While tsp < tMax And polling
            If (Dut.ReadUnsigned(Reg.Item("STATUS")) And &H80) / &H80 = 1.0 Then
                polling = False
            End If
            tsp = Now.TimeOfDay - t0
        Loop
        'If retries have reached max, exit SUB.
        If tsp > tMax Then
            MsgBox("polling Timed Out")
            Return False
        End If
        Return True
    End Function                    'being phased out ...
    Public Function waitForGPIO() As Boolean Implements iVIBEcontrol.waitForGPIO
        Dim gio As New Gpio(dConSdp, 0)
        gio.configOutput(2)
        Dim gpioDio2 As New gpioBit(gio, 2)
        gpioDio2.configInput()

        Dim polling As Boolean = True
        ' Clearing the flag here means only a cancel raised after the wait begins can end it.
        userCancel = False
        Do
            polling = gpioDio2.Read
        Loop While polling And (Not userCancel)
        ' Returns True when the line reads low, and False when a cancel ends the loop while the
        ' line is still high.
        Return Not polling   'active high

    End Function
    Public Function waitForGPIO2Levels() As Boolean Implements iVIBEcontrol.waitForGPIO2Levels
        Dim ok As Boolean = True
        Dim gio As New Gpio(dConSdp, 0)
        gio.configOutput(2)
        Dim gpioDio2 As New gpioBit(gio, 2)
        gpioDio2.configInput()
        Dim polling As Boolean = True
        userCancel = False

        ' The first loop waits for the line to go high and the second waits for it to go low
        ' again, so a capture already finished before the call is not counted.
        Do
            polling = gpioDio2.Read
        Loop While (Not polling) And (Not userCancel)

        Do While polling And (Not userCancel)
            polling = gpioDio2.Read
        Loop
        ok = Not polling                   'active high
        ' A cancel forces False even if the line happened to be low when the loop stopped.
        If userCancel Then
            ok = False
        End If
        Return ok
    End Function
    Public Overridable Sub configGPIOdataReady() Implements iVIBEcontrol.configGPIOdataReady
    End Sub


    ''' <summary>
    ''' Only one sensor is supported, so these network management calls just show an error and
    ''' change nothing.
    ''' </summary>
    Public Sub SensorAdd(ByVal sNum As Integer) Implements iVIBEcontrol.SensorAdd
        MsgBox("adis16228 cannot add sensors", MsgBoxStyle.Critical)
    End Sub

    Public Sub SensorRemovePreserveID(ByVal sNum As Integer) Implements iVIBEcontrol.SensorRemovePreserveID
        MsgBox("adis16228 cannot remove sensors", MsgBoxStyle.Critical)
    End Sub

    Public Sub SensorEraseNetID(ByVal sNum As Integer) Implements iVIBEcontrol.SensorEraseNetID
        MsgBox("adis16228 cannot release sensors", MsgBoxStyle.Critical)
    End Sub

    Public Sub SensorDetectAll() Implements iVIBEcontrol.SensorDetectAll
        MsgBox("adis16228 cannot detect all sensors", MsgBoxStyle.Critical)
    End Sub

    ''' <summary>
    ''' Only the low 16 bits (four nibbles) are decoded, least significant first. For example,
    ''' &amp;H1234 gives 4 + 30 + 200 + 1000 = 1234, while any nibble above 9, as in &amp;H12A4,
    ''' returns -1 at once.
    ''' </summary>
    Public Function bcd2dec(ByVal word As UInt32) As Integer Implements iVIBEcontrol.bcd2dec
        '
        ' Convert word value to concatenated Binary Coded Decimal value
        ' without checking the unused, higher order bits that are suposed
        ' to be 0.
        Dim rx As Integer = 0
        Dim digit As Integer
        Dim dec As Integer
        Dim mask As UInt32 = &HF
        Dim sft As UInt32 = 0
        Dim exp As UInt32 = 0
        ' 4 nibbles in 16 bit word.
        For sft = 0 To 3
            digit = word And mask
            If digit > 9 Then
                rx = -1
                Return rx
            End If
            dec = digit * CInt(10 ^ exp)
            rx = rx + dec
            word = word >> 4
            exp = exp + 1
        Next
        Return rx
    End Function

    ''' <summary>
    ''' Inverse of bcd2dec for values 0 to 9999. For example, 1234 is split into its decimal digits
    ''' from the lowest up, each placed in the next nibble, giving &amp;H1234; values outside that
    ''' range throw.
    ''' </summary>
    Public Function dec2bcd(ByVal dec As Integer) As UInt16 Implements iVIBEcontrol.dec2bcd
        ' convert decimal value 0-9999
        ' into a concatinated Binary Coded Decimal value

        Dim rx As UInt16 = 0
        If dec < 0 Or dec > 9999 Then
            Throw New ArgumentException("Value passed to dec2bcd out of range. Valid range is 0<=dec<=9999")
        End If

        Dim position As UInt16
        Dim bcdDigit As UInt16
        Dim sft As Integer
        For position = 0 To 3
            bcdDigit = Convert.ToUInt16(dec Mod 10)
            sft = position * 4
            bcdDigit = bcdDigit << sft
            rx = rx Or bcdDigit
            dec = dec \ 10
        Next
        Return rx
    End Function
    '=======================================================================================
    '=======================================================================================
    '=======================================================================================
    Protected Sub Delay(ByVal ms As Integer)
        ' Blocks the calling thread, so calling it from the UI thread freezes the interface for
        ' the whole delay.
        Threading.Thread.Sleep(ms)
    End Sub
    '==================================================================================================================   

#End Region

End Class
#End Region

' Drives a single vibration sensor through an SPI register interface, exposing capture, alarm,
' record-info and device-maintenance operations behind the iVIBEcontrol interface. Setting
' RecordMode sends the matching named command and fixes BufferWidth, and ReadBuffers later uses
' that width and mode to read and scale the X, Y and Z buffers into Sensor(1). The wait loops
' (waitForDR, DrWait, waitForGPIO2Levels and others) poll a status bit or the ready pin and stop
' when userCancel becomes true, which is set through DrWaitCancel or CancelOp. Alarm thresholds
' are reached indirectly: each slot is chosen by writing ALM_PNTR before its registers are read or
' written. Register access goes through the shared Dut and Reg objects passed to the constructor,
' so IsTwosComp flags set here on the buffer registers stay in effect for other users of that map.
Option Explicit On 

Imports System.Threading
Imports AdisApi
Imports adisInterface
Imports RegMapClasses

''' <summary>
''' Controller for one sensor; it inherits EventArgs but all its behaviour comes from the
''' iVIBEcontrol members it implements.
''' </summary>
Public Class ADcmXL3021control  'iVIBEcontrol
    Inherits EventArgs
    Implements iVIBEcontrol

    Protected Dut As IDutInterface
    Protected Reg As New RegMapCollection
    ''' <summary>
    ''' Register label, command word and wait time used together by UpdateFlash.
    ''' </summary>
    Protected flashReg As String = "COMMAND"
    Protected flashWord As UInt32 = &H8
    Protected flashDelay As Integer = 1200   'milliseconds; wait for load/restore to complete
    Protected cmdCollection As New CommandCollection

    ''' <summary>
    ''' Nothing here gives the enum's default value, so RecordMode reads as the first CapMode member
    ''' until the setter or RecordControl_Read runs.
    ''' </summary>
    Protected _recordMode As iVIBEcontrol.CapMode = Nothing
    Protected _alarms As New AlarmsClass
    Protected _pollingStop As Boolean = False
    Protected _recinfo As New iVIBEcontrol.RecInfoClass
    ''' <summary>
    ''' Four slots are allocated, but the constructor fills only indices 1 to 3; index 0 stays
    ''' Nothing.
    ''' </summary>
    Public AlarmStatus(3) As iVIBEcontrol.AlarmStatusClass

    Private GPIO As AdisApi.Gpio    'the Gpio controller from the Spi
    Private ioPin As gpioBit        'the iodatareadyline1
    Private sdpFunc As PulseFcnsTimingMeas

    Public Sub New(ByVal Reg As RegMapCollection, ByRef dutCom As IDutInterface, ByRef cmdCollection As CommandCollection, ByRef BFspi As AdisApi.iSensorSpi, ByRef SDP As AdisApi.AdisBase)

        ' Any exception during setup is shown in a message box and construction carries on, so
        ' later members may find GPIO, ioPin or Sensor(1) unset.
        Try
            Dut = dutCom
            Me.Reg = Reg
            Me.cmdCollection = cmdCollection
            GPIO = New AdisApi.Gpio(SDP, 0)

            Me.BFspi = BFspi
            dConSdp = SDP

            ' Only entries 1 to 3 are created, matching the 1-based indexing used elsewhere.
            AlarmStatus(1) = New iVIBEcontrol.AlarmStatusClass
            AlarmStatus(2) = New iVIBEcontrol.AlarmStatusClass
            AlarmStatus(3) = New iVIBEcontrol.AlarmStatusClass

            SensorsOnNetwork.setActive(1)
            ' Goes through the property setter, which accepts only 1.
            sensorSelected = 1      'sensor index starts at 1

            Sensor(1) = New iVIBEcontrol.SensorClass

            Dim drPort = BFspi.ReadyPin.Port
            GPIO.configInput(2)
            ioPin = New gpioBit(GPIO, 2)
            ioPin.configInput()
            ioPin.Read()

        Catch excpt As Exception
            MsgBox(excpt.Message & vbNewLine & "16228control.vb")
        End Try

        ' Created outside the Try, so it exists even when the setup above failed; DrWaitCancel
        ' relies on it to cancel pulse timing.
        sdpFunc = New PulseFcnsTimingMeas(SDP)

    End Sub   'new

    'Capture Methods
    '-----------------------------------------------------

    Private _userCancel As Boolean
    ''' <summary>
    ''' Shared stop flag for every polling loop in this class; the loops clear it on entry (except
    ''' waitForDRstatusLevel) and exit once it becomes true.
    ''' </summary>
    Public Property userCancel() As Boolean Implements iVIBEcontrol.userCancel
        Get
            Return _userCancel
        End Get
        Set(ByVal Value As Boolean)
            _userCancel = Value
        End Set
    End Property


    Private _upDateIntervalSec As Double
    Public Property upDateIntervalSec() As Double Implements iVIBEcontrol.upDateIntervalSec
        Get
            Return _upDateIntervalSec
        End Get
        Set(ByVal Value As Double)
            _upDateIntervalSec = Value
        End Set
    End Property


    ''' <summary>
    ''' Returns the constant 1 no matter what upDateIntervalSec holds.
    ''' </summary>
    Public Function UpdateIntervalRead() As Double Implements iVIBEcontrol.UpdateIntervalRead
        Return 1
    End Function


    'Miscellaneous
    Private _statusCode As Integer = 0
    Public Property statusCode() As Integer Implements iVIBEcontrol.statusCode
        Get
            Return _statusCode
        End Get
        Set(ByVal Value As Integer)
            _statusCode = Value
        End Set
    End Property


    Private _axisSelected As iVIBEcontrol.axis
    Public Property axisSelected() As iVIBEcontrol.axis Implements iVIBEcontrol.axisSelected
        Get
            Return _axisSelected
        End Get
        Set(ByVal Value As iVIBEcontrol.axis)
            _axisSelected = Value
        End Set
    End Property


    ''' <summary>
    ''' Two elements (0 and 1); only index 1 is used, since sensorSelected can only be 1.
    ''' </summary>
    Private _sensor(1) As iVIBEcontrol.SensorClass
    Public Property Sensor() As iVIBEcontrol.SensorClass() Implements iVIBEcontrol.Sensor
        Get
            Return _sensor
        End Get
        Set(ByVal Value As iVIBEcontrol.SensorClass())
            _sensor = Value
        End Set
    End Property

    Private _SDP As AdisApi.AdisBase
    Public Property dConSdp() As AdisApi.AdisBase Implements iVIBEcontrol.dConSdp
        Get
            Return _SDP
        End Get
        Set(ByVal Value As AdisApi.AdisBase)
            _SDP = Value
        End Set
    End Property
    Private _AutoModeOne As Boolean

    Public Property AutoModeOne() As Boolean Implements iVIBEcontrol.AutoModeOne
        Get
            Return _AutoModeOne
        End Get
        Set(ByVal Value As Boolean)
            _AutoModeOne = Value
        End Set
    End Property

    ''' <summary>
    ''' Setting it to True cancels pulse timing, writes the escape byte, toggles recording off in
    ''' automatic FFT mode and raises userCancel so any wait loop returns; setting False only stores
    ''' the value.
    ''' </summary>
    Private _DrWaitCancel As Boolean = False 'this must be initialized to false for loop control 
    Public Property DrWaitCancel() As Boolean Implements iVIBEcontrol.DrWaitCancel
        Get
            Return _DrWaitCancel
        End Get
        Set(ByVal Value As Boolean)
            _DrWaitCancel = Value
            If Value = True Then
                sdpFunc.Cancel = True
                writeEscape()

                ' In automatic FFT mode the device keeps recording by itself, so the start/stop
                ' command is sent to halt it.
                If RecordMode = iVIBEcontrol.CapMode.AutomaticFFT Then
                    writeCommand("Record start/stop")
                End If
                userCancel = True
            End If
        End Set
    End Property


    Public Sub PeriodicModeSet(ByVal upDateSec As Integer) Implements iVIBEcontrol.PeriodicModeSet
        'Periodic capture mode not valid for 16228

    End Sub

    Public Sub Trigger() Implements iVIBEcontrol.Trigger
    End Sub

    ''' <summary>
    ''' Reads 256 single samples from the selected axis buffer register, one call per sample, and
    ''' stores them as that axis's data for the selected sensor.
    ''' </summary>
    Public Function waitForRealTimeData() As Boolean Implements iVIBEcontrol.waitForRealTimeData

        Dim nBufPoints As Integer = 256
        Dim databig(nBufPoints - 1) As Double
        Dim rdTemp(1) As Double

        ' Buffer registers are treated as signed for these reads and reset to unsigned at the end;
        ' ReadBuffers sets the flags again for its own reads.
        Me.Reg("X_BUF").IsTwosComp = True
        Me.Reg("Y_BUF").IsTwosComp = True
        Me.Reg("Z_BUF").IsTwosComp = True


        For k As Integer = 0 To nBufPoints - 1
            ' If axisSelected matches none of the three cases, rdTemp keeps the previous sample,
            ' or zeros on the first pass.
            Select Case axisSelected
                Case iVIBEcontrol.axis.x
                    rdTemp = Dut.ReadScaledValue(Me.Reg("X_BUF"), 1)
                Case iVIBEcontrol.axis.y
                    rdTemp = Dut.ReadScaledValue(Me.Reg("Y_BUF"), 1)
                Case iVIBEcontrol.axis.z
                    rdTemp = Dut.ReadScaledValue(Me.Reg("Z_BUF"), 1)
            End Select

            databig(k) = rdTemp(0)
        Next k

        Select Case axisSelected
            Case iVIBEcontrol.axis.x
                Sensor(sensorSelected).dataX = databig
            Case iVIBEcontrol.axis.y
                Sensor(sensorSelected).dataY = databig
            Case iVIBEcontrol.axis.z
                Sensor(sensorSelected).dataZ = databig
        End Select

        Me.Reg("X_BUF").IsTwosComp = False
        Me.Reg("Y_BUF").IsTwosComp = False
        Me.Reg("Z_BUF").IsTwosComp = False

        Return True
    End Function

    ''' <summary>
    ''' Same 256-sample read as waitForRealTimeData, but with the SPI interface's data-ready
    ''' handling switched on around the reads.
    ''' </summary>
    Public Function waitForRealTimeDataREADYPIN() As Boolean Implements iVIBEcontrol.waitForRealTimeDataREADYPIN

        Dim nBufPoints As Integer = 256
        Dim databig(nBufPoints - 1) As Double
        Dim rdTemp(1) As Double

        ' Existing comment keeps the read; the result itself is not used.
        ioPin.Read()         'this actually does something

        ' Ready pin set to bit 1, not inverted, with active-low polarity and data-ready enabled
        ' for the sample loop.
        Dim drPin As AdisApi.PinObject = BFspi.ReadyPin
        drPin.Bit = 1
        drPin.Invert = False
        BFspi.ReadyPin = drPin
        BFspi.DrPolarity = False
        BFspi.DrActive = True

        Me.Reg("X_BUF").IsTwosComp = True
        Me.Reg("Y_BUF").IsTwosComp = True
        Me.Reg("Z_BUF").IsTwosComp = True


        For k As Integer = 0 To nBufPoints - 1
            Select Case axisSelected
                Case iVIBEcontrol.axis.x
                    rdTemp = Dut.ReadScaledValue(Me.Reg("X_BUF"), 1)
                Case iVIBEcontrol.axis.y
                    rdTemp = Dut.ReadScaledValue(Me.Reg("Y_BUF"), 1)
                Case iVIBEcontrol.axis.z
                    rdTemp = Dut.ReadScaledValue(Me.Reg("Z_BUF"), 1)
            End Select

            databig(k) = rdTemp(0)
        Next k

        ' Data-ready is switched off and the pin left inverted after the loop, so later callers
        ' see this configuration rather than the one before the call.
        BFspi.DrActive = False

        drPin.Bit = 1
        drPin.Invert = True
        BFspi.ReadyPin = drPin

        Select Case axisSelected
            Case iVIBEcontrol.axis.x
                Sensor(sensorSelected).dataX = databig
            Case iVIBEcontrol.axis.y
                Sensor(sensorSelected).dataY = databig
            Case iVIBEcontrol.axis.z
                Sensor(sensorSelected).dataZ = databig
        End Select

        Me.Reg("X_BUF").IsTwosComp = False
        Me.Reg("Y_BUF").IsTwosComp = False
        Me.Reg("Z_BUF").IsTwosComp = False

        Return True
    End Function

    'Sensor Network Management
    '------------------------------------------------------------------------------------

    Private _sensorSelected As Integer = 1
    ''' <summary>
    ''' Only 1 is accepted; any other value shows a warning and leaves the previous selection in
    ''' place.
    ''' </summary>
    Public Property sensorSelected() As Integer Implements iVIBEcontrol.sensorSelected
        Get
            Return _sensorSelected
        End Get
        Set(ByVal Value As Integer)
            If Value = 1 Then
                _sensorSelected = Value
            Else : MsgBox("ERROR:   16228 Control module" & vbNewLine & _
                          "16228 cannot select sensor ( " & Value.ToString & " )", MsgBoxStyle.Exclamation)
            End If

        End Set
    End Property

    Private _SensorsOnNetwork As New iVIBEcontrol.SensorOnNetworkClass
    Public Property SensorsOnNetwork() As iVIBEcontrol.SensorOnNetworkClass Implements iVIBEcontrol.SensorsOnNetwork
        Get
            Return _SensorsOnNetwork
        End Get
        Set(ByVal Value As iVIBEcontrol.SensorOnNetworkClass)
            _SensorsOnNetwork = Value
        End Set
    End Property

    Private _BFspi As AdisApi.iSensorSpi
    Public Property BFspi() As iSensorSpi Implements iVIBEcontrol.BFspi
        Get
            Return _BFspi
        End Get
        Set(ByVal Value As iSensorSpi)
            _BFspi = Value
        End Set
    End Property

    '*******************************************************
    'Alarms Property

    ''' <summary>
    ''' A property for threshold alarms.
    ''' </summary>
    Public Property Alarms() As AlarmsClass Implements iVIBEcontrol.Alarms
        Get
            Return _alarms
        End Get
        Set(ByVal value As AlarmsClass)
            _alarms = value
        End Set
    End Property

    '***********************************************************************************

    ''' <summary>
    ''' Information about the last record: averaging used, sampling rate option and range.
    ''' </summary>
    Public Property recInfo() As iVIBEcontrol.RecInfoClass Implements iVIBEcontrol.recInfo
        Get
            Return _recinfo
        End Get
        Set(ByVal Value As iVIBEcontrol.RecInfoClass)
            _recinfo = Value
        End Set
    End Property

    '******************************************************************************************

    ''' <summary>
    ''' Reads the alarm status registers of the X, Y and Z axes.
    ''' </summary>
    Public Function AlarmStatusRead() As List(Of UInt32) Implements iVIBEcontrol.AlarmStatusRead
        ' Returns three values in X, Y, Z order, one read per register.
        Dim temp As New List(Of UInt32)

        Dim rdX As UInt32 = Dut.ReadUnsigned(Me.Reg("ALM_X_STAT"))
        Dim rdY As UInt32 = Dut.ReadUnsigned(Me.Reg("ALM_Y_STAT"))
        Dim rdZ As UInt32 = Dut.ReadUnsigned(Me.Reg("ALM_Z_STAT"))

        temp.Add(rdX)
        temp.Add(rdY)
        temp.Add(rdZ)

        Return temp
    End Function

    ''' <summary>
    ''' Collects alarm settings for sample-rate options 0 to 3; the objects created first are
    ''' replaced by those AlarmsReadSRO returns.
    ''' </summary>
    Public Overridable Function AlarmsReadAll() As AlarmsClass.LsbValuesArray() Implements iVIBEcontrol.AlarmsReadAll
        Dim lsbs(3) As AlarmsClass.LsbValuesArray

        lsbs(0) = New AlarmsClass.LsbValuesArray
        lsbs(1) = New AlarmsClass.LsbValuesArray
        lsbs(2) = New AlarmsClass.LsbValuesArray
        lsbs(3) = New AlarmsClass.LsbValuesArray

        For sro As Integer = 0 To 3
            lsbs(sro) = AlarmsReadSRO(sro)
        Next

        Return lsbs

    End Function

    ''' <summary>
    ''' For one sample-rate option, reads alarm slots 1 to 6 into a new LsbValuesArray; index 0 of
    ''' each array is left untouched.
    ''' </summary>
    Public Function AlarmsReadSRO(ByVal SROpt As Integer) As AlarmsClass.LsbValuesArray Implements iVIBEcontrol.AlarmsReadSRO

        Dim pntr As UInt32 = 0
        Dim alarmSlot As UInt32 = 0

        AlarmsReadSRO = New AlarmsClass.LsbValuesArray

        For alarmSlot = 1 To 6
            ' Option in the high byte, slot in the low byte: option 2, slot 3 gives 2*256 Or 3 =
            ' 515 (0x203).
            pntr = (SROpt * 256) Or alarmSlot
            Dut.WriteUnsigned(Me.Reg("ALM_PNTR"), pntr)
            ' The command value is written after the pointer and before the reads; the slot
            ' registers are read only after that write.
            Dut.WriteUnsigned(Me.Reg("COMMAND"), 16384UI)
            AlarmsReadSRO.frequencyLow(alarmSlot) = Dut.ReadUnsigned(Me.Reg("ALM_F_LOW"))      'force a wait for write to complete
            AlarmsReadSRO.frequencyHigh(alarmSlot) = Dut.ReadUnsigned(Me.Reg("ALM_F_HIGH"))
            AlarmsReadSRO.X1(alarmSlot) = Dut.ReadUnsigned(Me.Reg("ALM_X_MAG1"))
            AlarmsReadSRO.X2(alarmSlot) = Dut.ReadUnsigned(Me.Reg("ALM_X_MAG2"))
            AlarmsReadSRO.Y1(alarmSlot) = Dut.ReadUnsigned(Me.Reg("ALM_Y_MAG1"))
            AlarmsReadSRO.Y2(alarmSlot) = Dut.ReadUnsigned(Me.Reg("ALM_Y_MAG2"))
            AlarmsReadSRO.Z1(alarmSlot) = Dut.ReadUnsigned(Me.Reg("ALM_Z_MAG1"))
            AlarmsReadSRO.Z2(alarmSlot) = Dut.ReadUnsigned(Me.Reg("ALM_Z_MAG2"))

        Next

    End Function

    ''' <summary>
    ''' Writes every alarm slot for all four sample-rate options; aLsbs must have elements 0 to 3,
    ''' each with slots 1 to 6 filled.
    ''' </summary>
    Public Overridable Sub AlarmsWrite(ByVal aLsbs() As AlarmsClass.LsbValuesArray) Implements iVIBEcontrol.AlarmsWrite

        Dim pntr As UInt32 = 0
        Dim alarmSlot As Integer = 0


        'Disable

        Dut.WriteUnsigned(Me.Reg("COMMAND"), 512UI)
        ' Pause after the first command write before the slot loop starts.
        Threading.Thread.Sleep(220)

        For sro As Integer = 0 To 3
            For alarmSlot = 1 To 6
                ' And and Or share precedence here only after the multiplication, so this is
                ' (sro*256) Or alarmSlot, the same pointer layout as AlarmsReadSRO.
                pntr = sro * 256 Or alarmSlot

                Dut.WriteUnsigned(Me.Reg("ALM_PNTR"), pntr) 'before frequencies
                Dut.WriteUnsigned(Me.Reg("ALM_F_LOW"), aLsbs(sro).frequencyLow(alarmSlot))
                Dut.WriteUnsigned(Me.Reg("ALM_F_HIGH"), aLsbs(sro).frequencyHigh(alarmSlot))
                Dut.WriteUnsigned(Me.Reg("ALM_X_MAG1"), aLsbs(sro).X1(alarmSlot))
                Dut.WriteUnsigned(Me.Reg("ALM_X_MAG2"), aLsbs(sro).X2(alarmSlot))
                Dut.WriteUnsigned(Me.Reg("ALM_Y_MAG1"), aLsbs(sro).Y1(alarmSlot))
                Dut.WriteUnsigned(Me.Reg("ALM_Y_MAG2"), aLsbs(sro).Y2(alarmSlot))
                Dut.WriteUnsigned(Me.Reg("ALM_Z_MAG1"), aLsbs(sro).Z1(alarmSlot))
                Dut.WriteUnsigned(Me.Reg("ALM_Z_MAG2"), aLsbs(sro).Z2(alarmSlot))
                ' Sent after each slot's eight values, followed by a 20 ms pause; with 24 slots
                ' the method spends at least 700 ms sleeping in all.
                Dut.WriteUnsigned(Me.Reg("COMMAND"), 4096UI)
                Threading.Thread.Sleep(20)

            Next
        Next

    End Sub

    ''' <summary>
    ''' Reads REC_INFO1 and REC_INFO2 and lets RecInfo_Decode fill recInfo; ReadBuffers depends on
    ''' the RangeG it sets.
    ''' </summary>
    Public Sub RecInfo_Read() Implements iVIBEcontrol.RecInfo_Read
        'read the recinfo regs and assign values to all properties of recInfo in the control module

        Dim info1 As UInt32 = Dut.ReadUnsigned(Me.Reg("REC_INFO1"))
        Dim info2 As UInt32 = Dut.ReadUnsigned(Me.Reg("REC_INFO2"))
        RecInfo_Decode(info1, info2)

    End Sub

    ''' <summary>
    ''' Splits the two record-info words into sample-rate option, range and averaging count, and
    ''' derives Fmax.
    ''' </summary>
    Public Sub RecInfo_Decode(ByVal Info1 As UInt32, ByVal Info2 As UInt32)

        Dim masked As Double = &HC000  'b14:15 only
        ' Bits 14 and 15 shifted down: Info1 = 0x4800 gives 0x4000 / 0x4000 = 1.
        recInfo.sampleRateOpt = ((Info1 And masked) / &H4000)   '[0..3]

        masked = &HC00  'b10:11, [0..3] cases for scale  
        ' Bits 10 and 11 shifted down: for Info1 = 0x4800 this is 0x800 / 0x400 = 2, which maps to
        ' RangeG 10.
        Dim rangeCode As Double = (CLng(Info1) And masked) / &H400

        If rangeCode = 0 Then
            recInfo.RangeG = 1

        ElseIf rangeCode = 1 Then
            recInfo.RangeG = 5

        ElseIf rangeCode = 2 Then
            recInfo.RangeG = 10

        ElseIf rangeCode = 3 Then
            recInfo.RangeG = 20
        End If

        ' fmax = 10240 / (2^AVG_CNT)
        masked = &HF
        ' Low four bits of Info2, so AvgCnt is 0 to 15.
        recInfo.AvgCnt = (CLng(Info2) And masked) / 1
        Dim divisor_f As Single = &H2800
        ' 0x2800 is 10240; with AvgCnt = 3, Fmax = 10240 / 8 = 1280.
        recInfo.Fmax = divisor_f / (2 ^ recInfo.AvgCnt)

    End Sub

    ''' <summary>
    ''' Same code-to-range mapping as RecInfo_Decode, except that any code outside 0 to 3 gives 1.
    ''' </summary>
    Private Function decodeCTRL2range(ByVal rcc As Double) As Integer

        Select Case rcc

            Case 0
                decodeCTRL2range = 1

            Case 1
                decodeCTRL2range = 5

            Case 2
                decodeCTRL2range = 10

            Case 3
                decodeCTRL2range = 20

            Case Else
                decodeCTRL2range = 1

        End Select

    End Function


    ''' <summary>
    ''' Passes straight through to the Dut, reading nSamples scaled values from the given registers.
    ''' </summary>
    Public Overridable Function readSelectedAxis(ByVal reglist As IEnumerable(Of RegClass), ByVal nSamples As UInt32) As Double() Implements iVIBEcontrol.readSelectedAxis
        Return Dut.ReadScaledValue(reglist, nSamples)

    End Function

    ''' <summary>
    ''' Only the low two bits of REC_CTRL1 select the mode; the assignment runs the RecordMode
    ''' setter, which also sends the mode command back and resets BufferWidth.
    ''' </summary>
    Public Sub RecordControl_Read() Implements iVIBEcontrol.RecordControl_Read

        Select Case Dut.ReadUnsigned(Me.Reg("REC_CTRL1")) And 3   'clear upper bits

            Case 0
                RecordMode = iVIBEcontrol.CapMode.manualFFT

            Case 1
                RecordMode = iVIBEcontrol.CapMode.AutomaticFFT

            Case 2
                RecordMode = iVIBEcontrol.CapMode.manualTimeDomain

            Case 3
                RecordMode = iVIBEcontrol.CapMode.realTimeDomain

        End Select

    End Sub

    'RecordMode is accessed within functions to configure and control capture
    Public Property RecordMode() As iVIBEcontrol.CapMode Implements iVIBEcontrol.RecordMode

        Get
            ' Each setter case fixes the buffer width that ReadBuffers will read and sends the
            ' matching named command; a value outside the four cases only stores the mode.
            Return _recordMode

        End Get
        Set(ByVal value As iVIBEcontrol.CapMode)
            _recordMode = value

            Select Case value

                Case iVIBEcontrol.CapMode.realTimeDomain
                    ' One sample per buffer read in real-time mode, 256 for both FFT modes, 4096
                    ' for manual time-domain.
                    BufferWidth = 1
                    Me.writeCommand("Record Mode Real Time")

                Case iVIBEcontrol.CapMode.manualFFT
                    BufferWidth = 256
                    Me.writeCommand("Record Mode Manual FFT")

                Case iVIBEcontrol.CapMode.AutomaticFFT
                    BufferWidth = 256
                    Me.writeCommand("Record Mode Automatic FFT")

                Case iVIBEcontrol.CapMode.manualTimeDomain
                    BufferWidth = 4096
                    Me.writeCommand("Record Mode Manual Time")

            End Select

        End Set

    End Property


    Protected _bufferWidth As Integer = 256
    Public Property BufferWidth() As Integer Implements iVIBEcontrol.BufferWidth
        Get
            Return _bufferWidth
        End Get
        Set(ByVal Value As Integer)
            _bufferWidth = Value
        End Set
    End Property


    ''' <summary>
    ''' Writes 0xE8 to register address 0xE8 through the byte-write path; DrWaitCancel calls this on
    ''' cancel.
    ''' </summary>
    Public Overridable Sub writeEscape() Implements iVIBEcontrol.writeEscape
        Dim tempWord As UInt16
        tempWord = &HE8
        Dut.WriteRegByte(tempWord, tempWord)    'write 0xE8 to escape register

    End Sub
    ''' <summary>
    ''' Sends the real-time command without changing RecordMode or BufferWidth, then reads 116
    ''' scaled samples from the selected axis only.
    ''' </summary>
    Public Sub RealTimeSamplingStart() Implements iVIBEcontrol.RealTimeSamplingStart

        Me.writeCommand("Record Mode Real Time")
        Select Case axisSelected
            Case iVIBEcontrol.axis.x
                ' Each axis is stored in its own array, as waitForRealTimeData does.
                Sensor(sensorSelected).dataX = Dut.ReadScaledValue(Me.Reg("X_BUF"), 116)
            Case iVIBEcontrol.axis.y
                Sensor(sensorSelected).dataY = Dut.ReadScaledValue(Me.Reg("Y_BUF"), 116)
            Case iVIBEcontrol.axis.z
                Sensor(sensorSelected).dataZ = Dut.ReadScaledValue(Me.Reg("Z_BUF"), 116)
        End Select

    End Sub

    ''' <summary>
    ''' Goes through DrWaitCancel, so cancelling also stops the wait loops, then writes 0xE8 twice
    ''' to address 0xE8 through a register object built on the spot.
    ''' </summary>
    Public Function CancelOp() As Boolean Implements iVIBEcontrol.CancelOp
        DrWaitCancel = True
        Dim cancelOpRegister As New RegClass
        cancelOpRegister.Address = &HE8
        Dut.WriteUnsigned(cancelOpRegister, &HE8US)
        Dut.WriteUnsigned(cancelOpRegister, &HE8US)
        Return True
    End Function

    Public Sub RealTimeStop() Implements iVIBEcontrol.RealTimeStop

    End Sub


    Public Overridable Sub AquireBufData()

        ' Writes the fixed value 0x800 to COMMAND.
        Dut.WriteUnsigned(Me.Reg("COMMAND"), &H800US)

    End Sub


    ''' <summary>
    ''' Checks PROD_ID, then sets SPI mode, clock and stall cycles and writes DIO_CTRL.
    ''' </summary>
    Public Sub initializeDUT(ByVal prodNumber As Integer, ByRef Spi As iSensorSpi) Implements iVIBEcontrol.initializeDUT
        'Initializes all Spi parameters according to the DUT part number

        Dim actualProd As UInt32 = Dut.ReadUnsigned(Me.Reg("PROD_ID"))

        'check for device selection gone awry
        If actualProd <> prodNumber Then
            ' The mismatch is only reported; the SPI and DIO_CTRL settings below are applied
            ' anyway.
            MsgBox("" & _
            "The selected device number, " & prodNumber.ToString & ", does not match" & vbNewLine & _
            "the PROD_ID register value, " & actualProd.ToString & ", read from the device." & vbNewLine & _
            vbNewLine & _
            "Cannot complete DUT initialization." & _
            vbNewLine & vbNewLine & _
            "Please check your device selection.", MsgBoxStyle.Critical)

        End If

        'Spi parameters.  Ref: UG-209 (ADcmXL-3021) page 6
        Spi.Cpha = True
        ' Clock phase and polarity both true, 2 MHz clock and 50 stall cycles between words.
        Spi.Cpol = True
        Spi.DrPolarity = True
        Spi.SclkFrequency = 2000000
        Spi.StallCycles = 50

        Dim regWord As UInt16    '13

        'DIO1 on (b0), DCMrdy on (b2), DIO2 active-low (b3)

        regWord = 13US

        ' Value 13 is binary 1101, matching the bits listed in the comment above.
        Dut.WriteUnsigned(Me.Reg("DIO_CTRL"), regWord)

        Me.SensorsOnNetwork.setActive(1)

    End Sub


    ''' <summary>
    ''' TwoLevels is accepted but not read; DrWait always decides, and a cancel returns False
    ''' without reading the buffers.
    ''' </summary>
    Public Function waitForCapture(Optional ByVal TwoLevels As Boolean = False) As Boolean Implements iVIBEcontrol.waitForCapture
        'Waits for the record-completed signal, then reads the captured buffers

        If Not DrWait() Then
            waitForCapture = False

        Else

            ReadBuffers()
            waitForCapture = True
        End If

    End Function

    ''' <summary>
    ''' Reads BufferWidth samples from each axis buffer, decodes the record range, and divides every
    ''' sample by a gain chosen from that range.
    ''' </summary>
    Public Sub ReadBuffers() Implements iVIBEcontrol.ReadBuffers

        Dim gain As Double = 1
        Dim twosComp As Boolean = True

        ' FFT results are read as unsigned, time-domain results as signed.
        If RecordMode = iVIBEcontrol.CapMode.manualFFT Or RecordMode = iVIBEcontrol.CapMode.AutomaticFFT Then
            twosComp = False
        End If

        Me.Reg("X_BUF").IsTwosComp = twosComp
        Me.Reg("Y_BUF").IsTwosComp = twosComp
        Me.Reg("Z_BUF").IsTwosComp = twosComp


        Sensor(sensorSelected).dataX = Dut.ReadScaledValue(Me.Reg("X_BUF"), BufferWidth)
        Sensor(sensorSelected).dataY = Dut.ReadScaledValue(Me.Reg("Y_BUF"), BufferWidth)
        Sensor(sensorSelected).dataZ = Dut.ReadScaledValue(Me.Reg("Z_BUF"), BufferWidth)

        ' Must come after the buffer reads and before the gain choice, since the gain depends on
        ' the RangeG it sets.
        RecInfo_Read()

        ' Example: RangeG 5 gives gain 4; in an FFT mode it doubles to 8, so a raw value of 800
        ' becomes 100.
        Select Case recInfo.RangeG

            Case 1

                gain = 20

            Case 5

                gain = 4

            Case 10

                gain = 2

            Case 20

                gain = 1

            Case Else

                ' An unmatched range keeps gain 1 after the message, so samples are divided only
                ' by the FFT factor, if any.
                MsgBox("unknown Rec_Ctrl1 code")
        End Select

        If Not twosComp Then
            gain *= 2
        End If


        'scaled in counts
        For k As Integer = 0 To BufferWidth - 1
            Sensor(sensorSelected).dataX(k) = Sensor(sensorSelected).dataX(k) / gain
            Sensor(sensorSelected).dataY(k) = Sensor(sensorSelected).dataY(k) / gain
            Sensor(sensorSelected).dataZ(k) = Sensor(sensorSelected).dataZ(k) / gain
        Next k

        'restore two's comp flag
        Me.Reg("X_BUF").IsTwosComp = True
        Me.Reg("Y_BUF").IsTwosComp = True
        Me.Reg("Z_BUF").IsTwosComp = True

    End Sub

    ''' <summary>
    ''' Decodes the BCD words of DAY_MONTH and YEAR and joins them as DAY_MONTH * 10000 + YEAR, or
    ''' -1 if either word has a nibble above 9.
    ''' </summary>
    Public Function GetCalDate() As Integer Implements iVIBEcontrol.GetCalDate

        Dim calDateReg(1) As RegClass
        calDateReg(0) = Reg("DAY_MONTH")
        calDateReg(1) = Reg("YEAR")
        '
        Dim lsb As Integer
        Dim msb As Integer

        ' Both registers are read in one call and returned in the same order as calDateReg.
        Dim rd() As UInt32 = Dut.ReadUnsigned(calDateReg)
        '
        msb = bcd2dec(rd(0))
        lsb = bcd2dec(rd(1))
        '
        If msb < 0 Or lsb < 0 Then
            GetCalDate = -1
        Else
            ' Example: decoded values 1234 and 5678 give 12345678.
            GetCalDate = (10000 * msb) + lsb
        End If

    End Function

    ''' <summary>
    ''' A positive externalFrequency is returned unchanged; otherwise the rate comes from the high
    ''' byte of SMPL_PRD.
    ''' </summary>
    Public Overridable Function SampleRateGet(Optional ByVal externalFrequency As Double = 0) As Double Implements iVIBEcontrol.SampleRateGet
        Dim retval, exp As Double

        If externalFrequency > 0 Then
            retval = externalFrequency
        Else
            exp = (Dut.ReadUnsigned(Reg("SMPL_PRD")) And &HFF00US) / 256
            ' Each step of the high byte halves the rate: a value of 2 gives 819.2 / 4 = 204.8.
            retval = 819.2 / (2 ^ exp)
        End If

        SampleRateGet = retval

    End Function

    ''' <summary>
    ''' Builds delimited text rows for a log file from the data already held for the selected
    ''' sensor.
    ''' </summary>
    Public Function GetDataLogText(ByVal delim As String) As List(Of String) Implements iVIBEcontrol.GetDataLogText
        'col 1 is the reg label, the other cols contain the values converted to string

        Dim retList As New List(Of String)
        Dim dTempUnsigned As UInt32
        Dim xdata, ydata, zdata As Double
        Dim indx As Integer

        Dim nSamples As Integer = 0


        ' Real-time logging writes one row for each sample of the selected axis: 116 after
        ' RealTimeSamplingStart, 256 after waitForRealTimeData.
        If RecordMode = iVIBEcontrol.CapMode.realTimeDomain Then
            xdata = 0
            ydata = 0
            zdata = 0
            nSamples = 0
            Dim rtData() As Double = Nothing
            Select Case axisSelected
                Case iVIBEcontrol.axis.x
                    rtData = Sensor(sensorSelected).dataX
                Case iVIBEcontrol.axis.y
                    rtData = Sensor(sensorSelected).dataY
                Case iVIBEcontrol.axis.z
                    rtData = Sensor(sensorSelected).dataZ
            End Select
            ' The selected axis array must have been filled earlier; if axisSelected matches no
            ' case, rtData stays Nothing.
            While nSamples < rtData.Length
                xdata = rtData(nSamples)
                indx = nSamples + 1
                retList.Add(indx.ToString & delim & xdata.ToString)
                nSamples += 1
            End While


        Else 'for FFT and mTD modes
            ' These 14 register rows are read at the time of logging, not at capture time; STATUS
            ' is written under the label DIAG_STAT.
            dTempUnsigned = Dut.ReadUnsigned(Reg("REC_INFO1"))
            retList.Add("REC_INFO1" & delim & dTempUnsigned.ToString)

            dTempUnsigned = Dut.ReadUnsigned(Reg("REC_INFO2"))
            retList.Add("REC_INFO2" & delim & dTempUnsigned.ToString)

            dTempUnsigned = Dut.ReadUnsigned(Reg("STATUS"))
            retList.Add("DIAG_STAT" & delim & dTempUnsigned.ToString)

            dTempUnsigned = Dut.ReadUnsigned(Reg("ALM_X_STAT"))
            retList.Add("ALM_X_STAT" & delim & dTempUnsigned.ToString)

            dTempUnsigned = Dut.ReadUnsigned(Reg("ALM_Y_STAT"))
            retList.Add("ALM_Y_STAT" & delim & dTempUnsigned.ToString)

            dTempUnsigned = Dut.ReadUnsigned(Reg("ALM_Z_STAT"))
            retList.Add("ALM_Z_STAT" & delim & dTempUnsigned.ToString)

            dTempUnsigned = Dut.ReadUnsigned(Reg("ALM_X_PEAK"))
            retList.Add("ALM_X_PEAK" & delim & dTempUnsigned.ToString)

            dTempUnsigned = Dut.ReadUnsigned(Reg("ALM_Y_PEAK"))
            retList.Add("ALM_Y_PEAK" & delim & dTempUnsigned.ToString)

            dTempUnsigned = Dut.ReadUnsigned(Reg("ALM_Z_PEAK"))
            retList.Add("ALM_Z_PEAK" & delim & dTempUnsigned.ToString)

            dTempUnsigned = Dut.ReadUnsigned(Reg("ALM_X_FREQ"))
            retList.Add("ALM_X_FREQ" & delim & dTempUnsigned.ToString)

            dTempUnsigned = Dut.ReadUnsigned(Reg("ALM_Y_FREQ"))
            retList.Add("ALM_Y_FREQ" & delim & dTempUnsigned.ToString)

            dTempUnsigned = Dut.ReadUnsigned(Reg("ALM_Z_FREQ"))
            retList.Add("ALM_Z_FREQ" & delim & dTempUnsigned.ToString)

            dTempUnsigned = Dut.ReadUnsigned(Reg("TIME_STAMP_H"))
            retList.Add("TIME_STAMP_H" & delim & dTempUnsigned.ToString)

            dTempUnsigned = Dut.ReadUnsigned(Reg("TIME_STAMP_L"))
            retList.Add("TIME_STAMP_L" & delim & dTempUnsigned.ToString)

            ' Header row, then one row per sample with a 1-based number; the Y and Z arrays must
            ' be at least as long as X.
            retList.Add("Sample #" & delim & "X axis" & delim & "Y axis" & delim & "Z axis")

            For indx = 0 To Sensor(sensorSelected).dataX.Length - 1
                xdata = Sensor(sensorSelected).dataX(indx)
                ydata = Sensor(sensorSelected).dataY(indx)
                zdata = Sensor(sensorSelected).dataZ(indx)
                nSamples = indx + 1
                retList.Add(nSamples.ToString & delim & xdata.ToString & delim & _
                            ydata.ToString & delim & zdata.ToString)
            Next

        End If

        GetDataLogText = retList
    End Function

    ''' <summary>
    ''' Decodes REV as BCD and divides by 100, so 0x0123 gives 123 and then 1.23; a nibble above 9
    ''' gives -1.
    ''' </summary>
    Public Function GetRevision() As Double Implements iVIBEcontrol.GetRevision
        Dim retval As Integer

        retval = bcd2dec(Dut.ReadUnsigned(Reg("REV")))

        If retval < 0 Then
            GetRevision = -1
        Else
            GetRevision = retval / 100
        End If

    End Function

    Public Overridable Function ProductNumberGet() As Integer Implements iVIBEcontrol.ProductNumberGet
        ' PROD_ID as an integer; initializeDUT compares the same register with the requested part
        ' number.
        Return CInt(Dut.ReadUnsigned(Reg("PROD_ID")))
    End Function

    Public Sub UpdateFlash() Implements iVIBEcontrol.UpdateFlash

        ' The write is followed by a fixed 1200 ms sleep before returning.
        Dut.WriteUnsigned(Reg(flashReg), flashWord)
        '
        Thread.Sleep(flashDelay)
    End Sub

    ''' <summary>
    ''' Both words are read in one call; upper 0x0001 and lower 0x0002 give 65538.
    ''' </summary>
    Public Function ReadEndurance() As UInt32 Implements iVIBEcontrol.ReadEndurance
        'combines ENDURANCE_UPR and ENDURANCE_LWR

        Dim eReg(1) As RegClass
        eReg(0) = Me.Reg("ENDURANCE_UPR")
        eReg(1) = Me.Reg("ENDURANCE_LWR")

        Dim twowd As UInt32() = Dut.ReadUnsigned(eReg)

        ReadEndurance = twowd(0) << 16 Or twowd(1)
    End Function

    ''' <summary>
    ''' Rewrites the low three bits of MSC_CTRL and keeps the rest: bit 2 enables, bit 1 sets
    ''' polarity, bit 0 holds dio - 1.
    ''' </summary>
    Public Overridable Sub SetupDataReady(ByVal dio As Integer, ByVal Enable As Boolean, ByVal Polarity As Boolean) Implements iVIBEcontrol.SetupDataReady
        'Configures the DUT to assert data ready on the desired i/o pin (dio)
        'based on the Enable and Polarity inputs

        If dio < 1 Or dio > 2 Then
            ' Only DIO 1 or 2 fit in the single select bit.
            Throw New System.ArgumentException("DIO must be in the range 1 to 2.")
        End If

        Dim ctrlReg As UInt32 = Me.Dut.ReadUnsigned(Me.Reg("MSC_CTRL")) And Not &H7US

        If (Enable) Then
            ctrlReg = ctrlReg Or &H4US
        End If

        If (Polarity) Then
            ctrlReg = ctrlReg Or &H2US
        End If

        ' Example: dio 2, enabled, polarity False gives low bits 101.
        ctrlReg = ctrlReg Or CType((dio - 1), UInt32)
        Me.Dut.WriteUnsigned(Me.Reg("MSC_CTRL"), ctrlReg)

    End Sub

    Public Overridable Sub EnableExternalTrigger(ByVal enable As Boolean) Implements iVIBEcontrol.EnableExternalTrigger
    End Sub

    Public Sub ResetDut() Implements iVIBEcontrol.ResetDut
        ' Writes 0x80 to COMMAND and returns at once, with no wait for the device afterwards.
        Dut.WriteUnsigned(Reg("COMMAND"), &H80US)
    End Sub

    ''' <summary>
    ''' Looks up the named command and its target register, then lets the Dut send it; an unknown
    ''' key, unknown register label or write error is shown in a message box and not rethrown.
    ''' </summary>
    Public Overridable Sub writeCommand(ByVal cmdKey As String) Implements iVIBEcontrol.writeCommand

        Dim userCommand As CommandClass = Nothing
        '
        Try
            userCommand = cmdCollection(cmdKey)
            '
            Dim cmdReg As RegClass = Me.Reg(userCommand.RegLabel)
            '
            Dut.WriteCommand(cmdReg, userCommand)
            '
        Catch ex As Exception
            Dim msg As String = vbNewLine & "writeCommand (" & cmdKey & ") was not executed."
            MsgBox(ex.Message & msg, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Polls bit 7 of STATUS every millisecond, first until it reads clear and then until it reads
    ''' set, so a bit already set must drop before a new rise counts.
    ''' </summary>
    Public Function waitForDR() As Boolean Implements iVIBEcontrol.waitForDR
        'Waits until the Status register read contains bit 7 clear and then set
        Dim flagDR As Boolean

        flagDR = True
        userCancel = False

        'first loop waits for bit 7 to clear
        While Not userCancel And flagDR

            ' And masks bit 7 and the division moves it to 0 or 1.
            If (Dut.ReadUnsigned(Reg("STATUS")) And &H80US) / &H80 = 0 Then
                flagDR = False
            End If
            Thread.Sleep(1)
        End While

        flagDR = True
        'Second loop persists until bit 7 (0x80) is set
        While Not userCancel And flagDR
            If (Dut.ReadUnsigned(Reg("STATUS")) And &H80US) / &H80 = 1 Then
                flagDR = False
            End If

            Thread.Sleep(1)
        End While

        ' Returns True even when userCancel ended the loops, so callers cannot tell a cancel from
        ' a detected edge.
        Return True
    End Function
    ''' <summary>
    ''' Waits only for bit 7 to read set, with no sleep between reads.
    ''' </summary>
    Public Function waitForDRstatusLevel() As Boolean Implements iVIBEcontrol.waitForDRstatusLevel
        'Waits until the Status register read contains bit 7 set

        Dim flagDR As Boolean

        flagDR = True
        ' userCancel is not cleared here, so a cancel left over from an earlier call makes it
        ' return at once.
        While Not userCancel And flagDR
            If (Dut.ReadUnsigned(Reg("STATUS")) And &H80US) / &H80 = 1 Then
                flagDR = False
            End If
        End While
        Return True
    End Function

    ''' <summary>
    ''' Uses a one-element list holding PROD_ID as a throwaway read with data-ready enabled; the
    ''' read result is discarded.
    ''' </summary>
    Public Function waitForSDP() As Boolean Implements iVIBEcontrol.waitForSDP

        Dim retval As Boolean = True
        Dim datai As New RegMapCollection

        'read prod_id into sacrificial list
        datai.Add(Reg("PROD_ID"))

        BFspi.DrPolarity = True
        BFspi.DrActive = True

        Try
            ' Any exception from the read makes the method return False.
            Dut.ReadUnsigned(datai, 1)
        Catch e As Exception

            retval = False
            Threading.Thread.Sleep(1)
        End Try

        ' Data-ready is switched off again on both the success and the exception path.
        BFspi.DrActive = False

        Return retval

    End Function

    Public Function waitForGPIO() As Boolean Implements iVIBEcontrol.waitForGPIO

        MsgBox("waitForGpio is no longer implemented by 228control", MsgBoxStyle.Critical)
        waitForGPIO = False

    End Function

    ''' <summary>
    ''' Bound to waitForGPIO3 and called by waitForCapture; polls the global SPI ready pin every 10
    ''' ms until it reads low.
    ''' </summary>
    Public Function DrWait() As Boolean Implements iVIBEcontrol.waitForGPIO3
        Dim flagRead As Boolean = True
        userCancel = False

        While flagRead = True And userCancel = False

            flagRead = GlobalDeclarations.Spi.ReadPin(GlobalDeclarations.Spi.ReadyPin)
            Thread.Sleep(10)

        End While

        ' False only when userCancel ended the wait.
        Return Not userCancel

    End Function


    ''' <summary>
    ''' Waits for the ready pin to go high and then low again.
    ''' </summary>
    Public Function waitForGPIO2Levels() As Boolean Implements iVIBEcontrol.waitForGPIO2Levels
        ' Same 10 ms polling as DrWait, but first waits for the pin to read high, then for it to
        ' read low.
        Dim flagRead As Boolean = False
        userCancel = False

        While flagRead = False And userCancel = False

            flagRead = GlobalDeclarations.Spi.ReadPin(GlobalDeclarations.Spi.ReadyPin)
            Thread.Sleep(10)
        End While

        While flagRead = True And userCancel = False

            flagRead = GlobalDeclarations.Spi.ReadPin(GlobalDeclarations.Spi.ReadyPin)
            Thread.Sleep(10)
        End While

        Return Not userCancel

    End Function

    Public Overridable Sub configGPIOdataReady() Implements iVIBEcontrol.configGPIOdataReady
    End Sub

    ''' <summary>
    ''' The four sensor-network operations only show a message; there is always exactly one sensor.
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

    '*********************************************************************

    Public Function bcd2dec(ByVal word As UInt32) As Integer
        Dim retVal As Integer = 0
        Dim unityPart As Integer
        Dim i As UInteger = 0
        '
        Do
            unityPart = word And &HFUS
            '
            If unityPart > 9 Then
                Return -1
            Else
                ' Digit weight grows with each nibble: units first, thousands last.
                retVal += unityPart * (10 ^ i)
            End If
            '
            word >>= 4
            '
            i += 1UI
            '
        Loop While i <= 3UI
        '
        Return retVal
        '
    End Function

    ''' <summary>
    ''' Inverse of bcd2dec for 0 to 9999: 1234 becomes 0x1234.
    ''' </summary>
    Public Function dec2bcd(ByVal dec As Integer) As UShort
        Dim retVal As UShort = 0
        Dim unityPart As UShort
        Dim i As Integer
        '
        If (dec < 0) Or (dec > 9999) Then
            Throw New ArgumentException("Value passed to dec2bcd out of range. Valid range is 0<=dec<=9999")
        End If
        '
        For i = 0 To 3
            unityPart = CType((dec Mod 10), UShort)
            ' Each decimal digit goes into its own nibble, lowest digit first.
            retVal = CType(retVal Or (unityPart << (i * 4)), UShort)
            dec = dec \ 10
        Next
        '
        Return retVal
        '
    End Function

    ''' <summary>
    ''' Blocks the calling thread for ms milliseconds.
    ''' </summary>
    Protected Sub Delay(ByVal ms As Integer)
        Thread.Sleep(ms)
    End Sub

End Class

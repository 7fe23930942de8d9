''' <summary>
''' Controls one vibration sensor through the Dut register interface, the named registers in Reg and
''' the named commands in cmdCollection, and implements iVIBEcontrol. Setting RecordMode sends the
''' matching mode command and decides how many samples ReadBuffers reads and whether the buffers are
''' signed. waitForCapture waits on the ready pin, then ReadBuffers reads X, Y and Z into
''' Sensor(sensorSelected) and scales them by the range that RecInfo_Decode takes from REC_INFO1. In
''' real-time mode one axis is read sample by sample into the same Sensor slot. Setting DrWaitCancel
''' or userCancel to True writes to the device as well as ending the wait loops. Alarm settings are
''' read and written slot by slot through ALM_PNTR.
''' </summary>
Public Class adis16228control
    Inherits System.EventArgs
    Implements iVIBEcontrol
    ''' <summary>
    ''' Every register read and write below goes through Dut, so the constructor has to set it
    ''' before any other member is used.
    ''' </summary>
    Protected Dut As adisInterface.IDutInterface
    ''' <summary>
    ''' Lookups such as Reg("X_BUF") return shared register objects. Several methods change their
    ''' IsTwosComp flag in place, so the flag's state depends on which method ran last.
    ''' </summary>
    Protected Reg As New RegMapClasses.RegMapCollection
    ''' <summary>
    ''' flashReg, flashWord and flashDelay are the register name, value and wait used by
    ''' UpdateFlash. They are Protected, so a subclass can replace them.
    ''' </summary>
    Protected flashReg As String = "COMMAND"
    Protected flashWord As UInt32 = &H8S
    Protected flashDelay As Integer = 1200
    ''' <summary>
    ''' Maps command names such as "Record Mode Real Time" to command objects. writeCommand resolves
    ''' a name here and then finds that command's register in Reg.
    ''' </summary>
    Protected cmdCollection As New RegMapClasses.CommandCollection
    Protected _recordMode As New iVIBEcontrol.CapMode
    Protected _alarms As New AlarmsClass
    Protected _pollingStop As Boolean = False
    Protected _recinfo As New iVIBEcontrol.RecInfoClass
    ''' <summary>
    ''' Four slots, indices 0 to 3. The constructor creates objects only for indices 1 to 3.
    ''' </summary>
    Public AlarmStatus(3) As iVIBEcontrol.AlarmStatusClass
    Private GPIO As AdisApi.Gpio
    Private ioPin As adisInterface.gpioBit
    ''' <summary>
    ''' Kept so that DrWaitCancel can set its Cancel flag.
    ''' </summary>
    Dim sdpFunc As AdisApi.PulseFcnsTimingMeas

    ''' <summary>
    ''' Any exception inside the Try is shown in a message box and then swallowed, so the object can
    ''' be left partly set up. sdpFunc is created after the Try and is therefore set even in that
    ''' case.
    ''' </summary>
    Public Sub New(ByVal Reg As RegMapClasses.RegMapCollection, ByRef dutCom As adisInterface.IDutInterface, ByRef cmdCollection As RegMapClasses.CommandCollection, ByRef BFspi As AdisApi.iSensorSpi, ByRef SDP As AdisApi.AdisBase)
        MyBase.New()
        Try
            Dut = dutCom
            Me.Reg = Reg
            Me.cmdCollection = cmdCollection
            GPIO = New AdisApi.Gpio(SDP, 0)
            Me.BFspi = BFspi
            dConSdp = SDP
            AlarmStatus(1) = New iVIBEcontrol.AlarmStatusClass
            AlarmStatus(2) = New iVIBEcontrol.AlarmStatusClass
            AlarmStatus(3) = New iVIBEcontrol.AlarmStatusClass
            ' Sensor 1 is marked active because it is the only value the sensorSelected setter
            ' accepts.
            SensorsOnNetwork.setActive(1)
            sensorSelected = 1

            ' The Sensor array has two slots, and only slot 1 gets an object. This matches the
            ' only index sensorSelected can hold.
            Sensor(1) = New iVIBEcontrol.SensorClass
            '228/229
            Dim dataReadySPI As Byte = BFspi.ReadyPin.Port       '18
            'configure DIO2 as input and make device assign it as DR
            GPIO.configInput(2)
            ioPin = New adisInterface.gpioBit(GPIO, 2)
            ioPin.configInput()
            'turn it on
            ioPin.Read()

        Catch ex As Exception
            MsgBox(ex.Message & vbCrLf & "16228control.vb")
        End Try
        sdpFunc = New AdisApi.PulseFcnsTimingMeas(SDP)

    End Sub

    Private _userCancel As Boolean
    ''' <summary>
    ''' Setting True also writes 232 to address 232, using a RegClass built on the spot rather than
    ''' one looked up in Reg. Setting False only clears the flag. The wait loops rely on this to
    ''' reset it at their start without touching the device.
    ''' </summary>
    Public Property userCancel() As Boolean Implements iVIBEcontrol.userCancel
        Get
            Return _userCancel
        End Get
        Set(ByVal value As Boolean)
            _userCancel = value
            If userCancel Then
                Dim cmdReg As New RegMapClasses.RegClass
                cmdReg.Address = 232
                Dut.WriteUnsigned(cmdReg, 232)
            End If
        End Set
    End Property

    Private _upDateIntervalSec As Double
    Public Property upDateIntervalSec() As Double Implements iVIBEcontrol.upDateIntervalSec
        Get
            Return _upDateIntervalSec
        End Get
        Set(ByVal value As Double)
            _upDateIntervalSec = value
        End Set
    End Property
    ''' <summary>
    ''' Returns 1 whatever upDateIntervalSec holds; the stored value is not read here.
    ''' </summary>
    Public Function UpdateIntervalRead() As Double Implements iVIBEcontrol.UpdateIntervalRead
        Return 1
    End Function
    Private _statusCode As Int32 = 0
    Public Property statusCode() As Integer Implements iVIBEcontrol.statusCode
        Get
            Return _statusCode
        End Get
        Set(ByVal value As Integer)
            _statusCode = value
        End Set
    End Property
    Private _axisSelected As New iVIBEcontrol.axis
    Public Property axisSelected() As iVIBEcontrol.axis Implements iVIBEcontrol.axisSelected
        Get
            Return _axisSelected
        End Get
        Set(ByVal value As iVIBEcontrol.axis)
            _axisSelected = value
        End Set
    End Property
    Private _sensor() As iVIBEcontrol.SensorClass = New iVIBEcontrol.SensorClass(1) {}
    Public Property Sensor() As iVIBEcontrol.SensorClass() Implements iVIBEcontrol.Sensor
        Get
            Return _sensor
        End Get
        Set(ByVal value As iVIBEcontrol.SensorClass())
            _sensor = value
        End Set
    End Property
    Private _SDP As AdisApi.AdisBase
    Public Property dConSdp() As AdisApi.AdisBase Implements iVIBEcontrol.dConSdp
        Get
            Return _SDP
        End Get
        Set(ByVal value As AdisApi.AdisBase)
            _SDP = value
        End Set
    End Property
    Private _AutoModeOne As Boolean
    Public Property AutoModeOne() As Boolean Implements iVIBEcontrol.AutoModeOne
        Get
            Return _AutoModeOne
        End Get
        Set(ByVal value As Boolean)
            _AutoModeOne = value
        End Set
    End Property
    Private _DrWaitCancel As Boolean = False
    ''' <summary>
    ''' Setting True cancels in this order: the pulse-measurement helper, an escape write, a "Record
    ''' start/stop" command when in AutomaticFFT mode, and finally userCancel = True. That last
    ''' setter writes 232 to address 232 and ends the polling loops. Setting False only stores the
    ''' flag.
    ''' </summary>
    Public Property DrWaitCancel() As Boolean Implements iVIBEcontrol.DrWaitCancel
        Get
            Return _DrWaitCancel
        End Get
        Set(ByVal value As Boolean)
            _DrWaitCancel = value
            If value Then
                sdpFunc.Cancel = True
                Me.writeEscape()
                ' RecordMode returns the cached _recordMode rather than reading the device. It
                ' therefore reflects the last value set directly or through RecordControl_Read.
                If RecordMode = iVIBEcontrol.CapMode.AutomaticFFT Then
                    Me.writeCommand("Record start/stop")
                End If
                userCancel = True
            End If
        End Set
    End Property
    Public Sub PeriodicModeSet(ByVal upDateSec As Integer) Implements iVIBEcontrol.PeriodicModeSet

    End Sub
    Public Sub Trigger() Implements iVIBEcontrol.Trigger

    End Sub
    ''' <summary>
    ''' Reads 256 single samples from the selected axis buffer, one ReadScaledValue call per sample,
    ''' with Spi.DrActive set during the loop. The samples replace that axis's array in the selected
    ''' sensor. If axisSelected is not x, y or z, data keeps its initial zeros, tmp fills with zeros
    ''' and no sensor array is replaced.
    ''' </summary>
    Public Function waitForRealTimeData() As Boolean Implements iVIBEcontrol.waitForRealTimeData
        Dim NumberOfSamples As Integer = 256
        Dim tmp(NumberOfSamples - 1) As Double
        Dim data(1) As Double
        Spi.DrActive = True
        ' The buffers are read as signed here and set to unsigned afterwards, whatever RecordMode
        ' had set.
        Reg("X_BUF").IsTwosComp = True
        Reg("Y_BUF").IsTwosComp = True
        Reg("Z_BUF").IsTwosComp = True
        For i = 0 To NumberOfSamples - 1
            Select Case axisSelected
                Case iVIBEcontrol.axis.x
                    data = Dut.ReadScaledValue(Reg("X_BUF"), 1)
                Case iVIBEcontrol.axis.y
                    data = Dut.ReadScaledValue(Reg("Y_BUF"), 1)
                Case iVIBEcontrol.axis.z
                    data = Dut.ReadScaledValue(Reg("Z_BUF"), 1)
            End Select
            ' Only the first value of each returned array is kept.
            tmp(i) = data(0)
        Next
        Select Case axisSelected
            Case iVIBEcontrol.axis.x
                Sensor(sensorSelected).dataX = tmp
            Case iVIBEcontrol.axis.y
                Sensor(sensorSelected).dataY = tmp
            Case iVIBEcontrol.axis.z
                Sensor(sensorSelected).dataZ = tmp
        End Select

        Reg("X_BUF").IsTwosComp = False
        Reg("Y_BUF").IsTwosComp = False
        Reg("Z_BUF").IsTwosComp = False

        Spi.DrActive = False
        Return True
    End Function
    ''' <summary>
    ''' Does the same 256-sample read as waitForRealTimeData, but through BFspi. Before the loop the
    ''' ready pin is set to bit 1, not inverted, with DrPolarity False. Afterwards DrActive is off
    ''' and the pin is left inverted. DrPolarity is not set back, so it stays False for later BFspi
    ''' use.
    ''' </summary>
    Public Function waitForRealTimeDataREADYPIN() As Boolean
        Dim NumberOfSamples As Integer = 256
        Dim tmp(NumberOfSamples - 1) As Double
        Dim data(1) As Double
        Dim i% = 0
        ' The value read here is not used.
        ioPin.Read()
        Dim drPin As AdisApi.PinObject = BFspi.ReadyPin

        drPin.Bit = 1
        drPin.Invert = False
        BFspi.ReadyPin = drPin
        BFspi.DrPolarity = False
        BFspi.DrActive = True
        Reg("X_BUF").IsTwosComp = True
        Reg("Y_BUF").IsTwosComp = True
        Reg("Z_BUF").IsTwosComp = True
        For i = 0 To NumberOfSamples - 1
            Select Case axisSelected
                Case iVIBEcontrol.axis.x
                    data = Dut.ReadScaledValue(Reg("X_BUF"), 1)
                Case iVIBEcontrol.axis.y
                    data = Dut.ReadScaledValue(Reg("Y_BUF"), 1)
                Case iVIBEcontrol.axis.z
                    data = Dut.ReadScaledValue(Reg("Z_BUF"), 1)
            End Select
            tmp(i) = data(0)
        Next
        BFspi.DrActive = False
        drPin.Bit = 1
        drPin.Invert = True
        BFspi.ReadyPin = drPin

        Select Case axisSelected
            Case iVIBEcontrol.axis.x
                Sensor(sensorSelected).dataX = tmp
            Case iVIBEcontrol.axis.y
                Sensor(sensorSelected).dataY = tmp
            Case iVIBEcontrol.axis.z
                Sensor(sensorSelected).dataZ = tmp
        End Select

        Reg("X_BUF").IsTwosComp = False
        Reg("Y_BUF").IsTwosComp = False
        Reg("Z_BUF").IsTwosComp = False
        Return True
    End Function
    ''' <summary>
    ''' Only 1 is accepted. Any other value shows a warning and leaves the selection unchanged, so
    ''' Sensor(sensorSelected) always refers to slot 1.
    ''' </summary>
    Private _sensorSelected% = 1
    Public Property sensorSelected() As Integer Implements iVIBEcontrol.sensorSelected
        Get
            Return _sensorSelected
        End Get
        Set(ByVal value As Integer)
            If value = 1 Then _sensorSelected = value Else MsgBox("ERROR:   16228 Control module" & vbCrLf & _
                                            "16228 cannot select sensor ( " & value.ToString & " )", MsgBoxStyle.Exclamation)
        End Set
    End Property
    Private _SensorsOnNetwork As New iVIBEcontrol.SensorOnNetworkClass
    Public Property SensorsOnNetwork() As iVIBEcontrol.SensorOnNetworkClass Implements iVIBEcontrol.SensorsOnNetwork
        Get
            Return _SensorsOnNetwork
        End Get
        Set(ByVal value As iVIBEcontrol.SensorOnNetworkClass)
            _SensorsOnNetwork = value
        End Set
    End Property
    Private _BFspi As AdisApi.iSensorSpi
    Public Property BFspi() As AdisApi.iSensorSpi Implements iVIBEcontrol.BFspi
        Get
            Return _BFspi
        End Get
        Set(ByVal value As AdisApi.iSensorSpi)
            _BFspi = value
        End Set
    End Property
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
    ''' <summary>
    ''' Returns three values, one register read each, in X, Y, Z order.
    ''' </summary>
    Public Function AlarmStatusRead() As List(Of UInt32) Implements iVIBEcontrol.AlarmStatusRead
        Dim statList As New List(Of UInt32)
        Dim stat As UInt32
        With Me
            stat = Dut.ReadUnsigned(.Reg("ALM_X_STAT"))
            statList.Add(stat)
            stat = Dut.ReadUnsigned(.Reg("ALM_Y_STAT"))
            statList.Add(stat)
            stat = Dut.ReadUnsigned(.Reg("ALM_Z_STAT"))
            statList.Add(stat)
        End With
        Return statList
    End Function
    ''' <summary>
    ''' Reads all four SRO groups, 0 to 3. Each pre-created object is replaced by the one
    ''' AlarmsReadSRO returns.
    ''' </summary>
    Public Overridable Function AlarmsReadAll() As AlarmsClass.LsbValuesArray()
        Dim a(3) As AlarmsClass.LsbValuesArray
        a(0) = New AlarmsClass.LsbValuesArray
        a(1) = New AlarmsClass.LsbValuesArray
        a(2) = New AlarmsClass.LsbValuesArray
        a(3) = New AlarmsClass.LsbValuesArray
        For i = 0 To 3
            a(i) = AlarmsReadSRO(i)
        Next
        Return a
    End Function
    ''' <summary>
    ''' For each alarm slot from 1 to 6, writes the pointer, writes &amp;H4000 to COMMAND, then
    ''' reads eight alarm registers into index alarmSlot of each array. The pointer holds SROpt in
    ''' the high byte and the slot in the low byte: SROpt 2 with slot 3 gives 2*256 Or 3 = &amp;H203
    ''' = 515. Index 0 of the arrays is not written here.
    ''' </summary>
    Public Function AlarmsReadSRO(ByVal SROpt As Integer) As AlarmsClass.LsbValuesArray
        Dim pntr As UInt32 = 0
        Dim alarmSlot As UInt32 = 0
        Dim a As New AlarmsClass.LsbValuesArray
        alarmSlot = 1
        ' The test follows the increment, so the body runs for slots 1 through 6 and the loop
        ' exits when alarmSlot reaches 7.
        Do
            pntr = (SROpt * 256) Or alarmSlot
            Dut.WriteUnsigned(Reg("ALM_PNTR"), pntr)
            Dut.WriteUnsigned(Reg("COMMAND"), &H4000)
            a.frequencyLow(alarmSlot) = Dut.ReadUnsigned(Reg("ALM_F_LOW"))
            a.frequencyHigh(alarmSlot) = Dut.ReadUnsigned(Reg("ALM_F_HIGH"))
            a.X1(alarmSlot) = Dut.ReadUnsigned(Reg("ALM_X_MAG1"))
            a.X2(alarmSlot) = Dut.ReadUnsigned(Reg("ALM_X_MAG2"))
            a.Y1(alarmSlot) = Dut.ReadUnsigned(Reg("ALM_Y_MAG1"))
            a.Y2(alarmSlot) = Dut.ReadUnsigned(Reg("ALM_Y_MAG2"))
            a.Z1(alarmSlot) = Dut.ReadUnsigned(Reg("ALM_Z_MAG1"))
            a.Z2(alarmSlot) = Dut.ReadUnsigned(Reg("ALM_Z_MAG2"))
            alarmSlot = alarmSlot + 1S
        Loop While alarmSlot <= 6
        Return a
    End Function
    ''' <summary>
    ''' Writes all four SRO groups, slots 1 to 6 each, so aLsbs needs at least four entries whose
    ''' arrays reach index 6. First it writes 512 to COMMAND and pauses 220 ms. Each of the 24 slots
    ''' then gets its pointer, eight values, a &amp;H1000 COMMAND write and a 20 ms pause. The call
    ''' therefore sleeps at least 220 + 24*20 = 700 ms.
    ''' </summary>
    Public Overridable Sub AlarmsWrite(ByVal aLsbs() As AlarmsClass.LsbValuesArray)
        Dim pntr As UInt32
        Dim alarmSlot As Integer = 0
        Dim sro As Integer = 0
        Dut.WriteUnsigned(Reg("COMMAND"), 512)
        System.Threading.Thread.Sleep(220)
        For sro = 0 To 3
            For alarmSlot = 1 To 6
                ' Uses the same pointer layout as AlarmsReadSRO: sro in the high byte, slot in the
                ' low byte.
                pntr = (sro * 256) Or alarmSlot
                Dut.WriteUnsigned(Reg("ALM_PNTR"), pntr)
                Dut.WriteUnsigned(Reg("ALM_F_LOW"), aLsbs(sro).frequencyLow(alarmSlot))
                Dut.WriteUnsigned(Reg("ALM_F_HIGH"), aLsbs(sro).frequencyHigh(alarmSlot))
                Dut.WriteUnsigned(Reg("ALM_X_MAG1"), aLsbs(sro).X1(alarmSlot))
                Dut.WriteUnsigned(Reg("ALM_X_MAG2"), aLsbs(sro).X2(alarmSlot))
                Dut.WriteUnsigned(Reg("ALM_Y_MAG1"), aLsbs(sro).Y1(alarmSlot))
                Dut.WriteUnsigned(Reg("ALM_Y_MAG2"), aLsbs(sro).Y2(alarmSlot))
                Dut.WriteUnsigned(Reg("ALM_Z_MAG1"), aLsbs(sro).Z1(alarmSlot))
                Dut.WriteUnsigned(Reg("ALM_Z_MAG2"), aLsbs(sro).Z2(alarmSlot))
                Dut.WriteUnsigned(Reg("COMMAND"), &H1000)
                System.Threading.Thread.Sleep(20)
            Next
        Next
    End Sub
    ''' <summary>
    ''' ReadBuffers calls this to refresh recInfo.RangeG before choosing its scaling divisor.
    ''' </summary>
    Public Sub RecInfo_Read()
        Dim info1 As UInt32
        Dim info2 As UInt32
        info1 = Dut.ReadUnsigned(Reg("REC_INFO1"))
        info2 = Dut.ReadUnsigned(Reg("REC_INFO2"))
        RecInfo_Decode(info1, info2)
    End Sub
    ''' <summary>
    ''' Bits 15-14 of Info1 give sampleRateOpt, and bits 11-10 give a range code mapped to RangeG 1,
    ''' 5, 10 or 20. Bits 3-0 of Info2 give AvgCnt, and Fmax = &amp;H2800 / 2^AvgCnt. Example: Info1
    ''' = &amp;H4800 gives sampleRateOpt 1 and range code 2, so RangeG 10; Info2 = 3 gives AvgCnt 3
    ''' and Fmax 10240 / 8 = 1280.
    ''' </summary>
    Public Sub RecInfo_Decode(ByVal Info1 As UInt32, ByVal Info2 As UInt32)
        Dim mask As Double = &HC000
        Dim rangeCode As Double
        With Me
            recInfo.sampleRateOpt = (Info1 And mask) / (2 ^ (14))
            mask = &HC00
            rangeCode = (Info1 And mask) / (2 ^ (10))
            ' The two-bit mask keeps rangeCode between 0 and 3, so one of the four cases always
            ' matches.
            Select Case rangeCode
                Case 0
                    recInfo.RangeG = 1
                Case 1
                    recInfo.RangeG = 5
                Case 2
                    recInfo.RangeG = 10
                Case 3
                    recInfo.RangeG = 20
            End Select
            mask = &HF
            recInfo.AvgCnt = (Info2 And mask) / (2 ^ (0))
            Dim divisor_f As Single = &H2800
            recInfo.Fmax = CSng(divisor_f / (2 ^ .recInfo.AvgCnt))
        End With

    End Sub
    ''' <summary>
    ''' Uses the same code-to-range mapping as RecInfo_Decode, except that any other code yields 1.
    ''' </summary>
    Private Function decodeCTRL2range(ByVal rcc As Double) As Integer
        Dim range As Integer
        Select Case rcc
            Case 0
                range = 1
            Case 1
                range = 5
            Case 2
                range = 10
            Case 3
                range = 20
            Case Else
                range = 1
        End Select
        Return range
    End Function

    ''' <summary>
    ''' Returns whatever ReadScaledValue returns.
    ''' </summary>
    Public Overridable Function readSelectedAxis(ByVal reglist As System.Collections.Generic.IEnumerable(Of RegMapClasses.RegClass), ByVal nSamples As UInteger) As Double() Implements iVIBEcontrol.readSelectedAxis
        ' The registers read come only from reglist; axisSelected is not consulted.
        Return Dut.ReadScaledValue(reglist, nSamples)
    End Function

    ''' <summary>
    ''' Keeps only the low two bits of REC_CTRL1: &amp;H106 And 3 = 2 gives manualTimeDomain.
    ''' Assigning RecordMode runs its setter, so reading the mode also sends the matching mode
    ''' command to the device and resets BufferWidth and the buffer sign flags.
    ''' </summary>
    Public Sub RecordControl_Read()
        Dim value As UInt32 = Dut.ReadUnsigned(Reg("REC_CTRL1"))
        value = value And &H3S
        Select Case value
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
    ''' <summary>
    ''' Setting the mode sends the named mode command and sets BufferWidth, the sample count
    ''' ReadBuffers uses: 256 for both FFT modes, 512 for manual time domain and 1 for real time.
    ''' FFT modes mark the buffers unsigned; time modes mark them signed.
    ''' </summary>
    Public Property RecordMode() As iVIBEcontrol.CapMode
        Get
            Return _recordMode
        End Get
        Set(ByVal value As iVIBEcontrol.CapMode)
            _recordMode = value
            Select Case value
                Case iVIBEcontrol.CapMode.manualFFT
                    BufferWidth = 256
                    Me.writeCommand("Record Mode Manual FFT")
                    Reg("X_BUF").IsTwosComp = False
                    Reg("Y_BUF").IsTwosComp = False
                    Reg("Z_BUF").IsTwosComp = False
                Case iVIBEcontrol.CapMode.AutomaticFFT
                    BufferWidth = 256
                    Me.writeCommand("Record Mode Automatic FFT")
                    Reg("X_BUF").IsTwosComp = False
                    Reg("Y_BUF").IsTwosComp = False
                    Reg("Z_BUF").IsTwosComp = False
                Case iVIBEcontrol.CapMode.manualTimeDomain
                    BufferWidth = 512
                    Me.writeCommand("Record Mode Manual Time")
                    Reg("X_BUF").IsTwosComp = True
                    Reg("Y_BUF").IsTwosComp = True
                    Reg("Z_BUF").IsTwosComp = True
                Case iVIBEcontrol.CapMode.realTimeDomain
                    BufferWidth = 1
                    Me.writeCommand("Record Mode Real Time")
                    Reg("X_BUF").IsTwosComp = True
                    Reg("Y_BUF").IsTwosComp = True
                    Reg("Z_BUF").IsTwosComp = True
            End Select
        End Set
    End Property
    ''' <summary>
    ''' The default of 256 matches the FFT modes and applies until RecordMode is first set.
    ''' </summary>
    Protected _bufferWidth As Int32 = 256
    Public Property BufferWidth() As Int32
        Get
            Return _bufferWidth
        End Get
        Set(ByVal value As Int32)
            _bufferWidth = value
        End Set
    End Property
    ''' <summary>
    ''' Writes byte 232 to address 232 with WriteRegByte. The userCancel setter and CancelOp write
    ''' the same values with WriteUnsigned.
    ''' </summary>
    Public Overridable Sub writeEscape() Implements iVIBEcontrol.writeEscape
        Dut.WriteRegByte(232, 232)
    End Sub
    ''' <summary>
    ''' Sends the real-time command directly instead of through RecordMode, so BufferWidth and the
    ''' IsTwosComp flags keep their current values. It then reads 255 samples of the selected axis
    ''' into that axis's array.
    ''' </summary>
    Public Sub RealTimeSamplingStart() Implements iVIBEcontrol.RealTimeSamplingStart
        Me.writeCommand("Record Mode Real Time")
        If axisSelected = iVIBEcontrol.axis.x Then
            Sensor(sensorSelected).dataX = Dut.ReadScaledValue(Reg("X_BUF"), 255S)
        ElseIf axisSelected = iVIBEcontrol.axis.y Then
            Sensor(sensorSelected).dataY = Dut.ReadScaledValue(Reg("Y_BUF"), 255S)
        ElseIf axisSelected = iVIBEcontrol.axis.z Then
            Sensor(sensorSelected).dataZ = Dut.ReadScaledValue(Reg("Z_BUF"), 255S)
        End If
    End Sub
    ''' <summary>
    ''' Assigning DrWaitCancel runs its full cancel sequence, including the userCancel write. 232 is
    ''' then written to address 232 twice more. The result is always True.
    ''' </summary>
    Public Function CancelOp() As Boolean
        DrWaitCancel = True
        Dim cmdReg As New RegMapClasses.RegClass
        cmdReg.Address = 232
        Dut.WriteUnsigned(cmdReg, 232)
        Dut.WriteUnsigned(cmdReg, 232)
        Return True
    End Function
    Public Sub RealTimeStop() Implements iVIBEcontrol.RealTimeStop
    End Sub
    ''' <summary>
    ''' Writes 2048 to COMMAND and returns at once; it neither waits for nor reads the data.
    ''' </summary>
    Public Overridable Sub AquireBufData()
        Dut.WriteUnsigned(Reg("COMMAND"), 2048)
    End Sub
    ''' <summary>
    ''' Shows a message if PROD_ID does not match prodNumber, but continues either way. It sets the
    ''' SPI clock to 2.4 MHz with 50 stall cycles, writes &amp;HD to DIO_CTRL and marks sensor 1
    ''' active.
    ''' </summary>
    Public Sub initializeDUT(ByVal prodNumber As Integer, ByRef Spi As AdisApi.iSensorSpi)
        Dim regWord As UInt16 = 0
        Dim DUTpNo As UInt32 = 0          'This variable holds the response recieved for the product number
        DUTpNo = Dut.ReadUnsigned(Reg("PROD_ID"))
        If DUTpNo <> prodNumber Then
            MsgBox("" & _
                    "The selected device number, " & prodNumber.ToString & ", does not match" & vbCrLf & _
                    "the PROD_ID register value, " & DUTpNo.ToString & _
                    ", read from the device." & _
                     vbCrLf & vbCrLf & _
                    "Cannot complete DUT initialization." & _
                    vbCrLf & vbCrLf & _
                    "Please check your device selection.", _
                    MsgBoxStyle.Critical)

        End If
        Spi.SclkFrequency = 2400000
        Spi.StallCycles = 50

        regWord = &HD
        Dut.WriteUnsigned(Reg("DIO_CTRL"), regWord)

        SensorsOnNetwork.setActive(1)

    End Sub

    ''' <summary>
    ''' TwoLevels selects waitForGPIO2Levels, which waits for the ready pin to go high and then low,
    ''' instead of DrWait, which only waits for a low reading. ReadBuffers runs only after a wait
    ''' that was not cancelled. A cancel returns False and leaves the sensor arrays untouched.
    ''' </summary>
    Public Function waitForCapture(Optional ByVal TwoLevels As Boolean = False) As Boolean Implements iVIBEcontrol.waitForCapture
        Dim rtval As Boolean = False
        If TwoLevels Then
            rtval = waitForGPIO2Levels()
        Else
            rtval = DrWait()
        End If
        If rtval Then
            'Read the buffer contents and convert to g's
            ReadBuffers()
            rtval = True
            Return rtval
        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' Reads BufferWidth samples for all three axes and divides each by a divisor chosen from
    ''' recInfo.RangeG. The divisor is 20, 4, 2 or 1 for ranges 1, 5, 10 and 20, doubled in the
    ''' unsigned FFT modes. Example: FFT mode with RangeG 5 gives divisor 8, so a raw 80 becomes 10.
    ''' An unknown range shows a message and leaves the divisor at 1.
    ''' </summary>
    Public Sub ReadBuffers() Implements iVIBEcontrol.ReadBuffers
        Dim divisor As Double = 1
        Dim twosComp As Boolean = True
        If RecordMode = iVIBEcontrol.CapMode.manualFFT Or RecordMode = iVIBEcontrol.CapMode.AutomaticFFT Then twosComp = False
        Reg("X_BUF").IsTwosComp = twosComp
        Reg("Y_BUF").IsTwosComp = twosComp
        Reg("Z_BUF").IsTwosComp = twosComp
        Sensor(sensorSelected).dataX = Dut.ReadScaledValue(Reg("X_BUF"), BufferWidth)
        Sensor(sensorSelected).dataY = Dut.ReadScaledValue(Reg("Y_BUF"), BufferWidth)
        Sensor(sensorSelected).dataZ = Dut.ReadScaledValue(Reg("Z_BUF"), BufferWidth)
        ' The range is refreshed from the device here, so the divisor follows the current
        ' REC_INFO1 rather than an earlier decode.
        RecInfo_Read()
        Select Case recInfo.RangeG
            Case 1
                divisor = 20
            Case 5
                divisor = 4
            Case 10
                divisor = 2
            Case 20
                divisor = 1
            Case Else
                MsgBox("unknown Rec_Ctrl1 code")
        End Select
        If twosComp = False Then
            divisor = 2 * divisor
        End If
        ' The loop indexes all three arrays up to BufferWidth - 1, so each ReadScaledValue call
        ' must have returned at least BufferWidth values.
        For i = 0 To BufferWidth - 1
            Sensor(sensorSelected).dataX(i) = Sensor(sensorSelected).dataX(i) / divisor
            Sensor(sensorSelected).dataY(i) = Sensor(sensorSelected).dataY(i) / divisor
            Sensor(sensorSelected).dataZ(i) = Sensor(sensorSelected).dataZ(i) / divisor
        Next
        ' Leaves the buffers marked signed in every mode. A later read that does not set the flag
        ' itself will treat them as two's complement.
        Reg("X_BUF").IsTwosComp = True
        Reg("Y_BUF").IsTwosComp = True
        Reg("Z_BUF").IsTwosComp = True

    End Sub
    ''' <summary>
    ''' Reads DAY_MONTH and YEAR in one call, converts each four-digit BCD word, and packs them as d
    ''' * 10000 + y. For example, d 1234 and y 5678 give 12345678. A non-decimal nibble makes
    ''' bcd2dec return -1, and then this returns -1.
    ''' </summary>
    Public Function GetCalDate() As Integer
        Dim d As Integer = Nothing
        Dim y As Integer = Nothing
        Dim date_items(1) As RegMapClasses.RegClass
        date_items(0) = Reg("DAY_MONTH")
        date_items(1) = Reg("YEAR")
        Dim date_read() As UInteger = Dut.ReadUnsigned(date_items)
        d = bcd2dec(date_read(0))
        y = bcd2dec(date_read(1))
        If d < 0 Or y < 0 Then
            Return -1
        End If
        Return d * 10000 + y
    End Function
    ''' <summary>
    ''' A positive externalFrequency is returned unchanged. Otherwise the high byte of SMPL_PRD is
    ''' an exponent n and the rate is 819.2 / 2^n: SMPL_PRD = &amp;H0300 gives n = 3 and 819.2 / 8 =
    ''' 102.4. Omitting the argument passes 0, which takes the register path.
    ''' </summary>
    Public Overridable Function SampleRateGet(Optional ByVal externalFrequency As Double = Nothing) As Double Implements iVIBEcontrol.SampleRateGet
        Dim srt As Double
        Dim sampleRate As Double
        If externalFrequency > 0 Then 'The external frequency is non zero, use it
            sampleRate = externalFrequency
            Return sampleRate
        End If
        srt = (Dut.ReadUnsigned(Reg("SMPL_PRD"))) And &HFF00
        srt = srt / (2 ^ 8)
        sampleRate = (0.8192 * 1000.0) / (2 ^ srt)
        Return sampleRate
    End Function
    ''' <summary>
    ''' In real-time mode, writes a numbered row for each sample of the selected axis: 255 after
    ''' RealTimeSamplingStart, 256 after waitForRealTimeData.
    ''' </summary>
    Public Function GetDataLogText(ByVal delim As String) As List(Of String) Implements iVIBEcontrol.GetDataLogText
        Dim value As UInt32 = &H0S
        Dim outString As List(Of String) = New List(Of String)
        Dim cnt As Integer = 0
        Dim data As Integer = 0
        With Me
            ' In real-time mode only the selected axis is logged and no registers are read. If
            ' axisSelected is none of x, y or z, dataval stays Nothing and the Length call throws.
            If .RecordMode = iVIBEcontrol.CapMode.realTimeDomain Then
                Dim dataval() As Double = Nothing
                Select Case .axisSelected
                    Case iVIBEcontrol.axis.x
                        dataval = .Sensor(.sensorSelected).dataX
                    Case iVIBEcontrol.axis.y
                        dataval = .Sensor(.sensorSelected).dataY
                    Case iVIBEcontrol.axis.z
                        dataval = .Sensor(.sensorSelected).dataZ
                End Select
                For data = 0 To dataval.Length - 1
                    cnt = data + 1
                    outString.Add(cnt.ToString & delim & dataval(data).ToString)
                Next
            Else
                ' Outside real-time mode the text starts with fourteen register rows, with STATUS
                ' labelled DIAG_STAT. A header and one row per sample with X, Y and Z follow. The
                ' row count comes from dataX, so dataY and dataZ must be at least as long.
                value = Dut.ReadUnsigned(Reg("REC_INFO1"))
                outString.Add("REC_INFO1" & delim & value.ToString)
                value = Dut.ReadUnsigned(Reg("REC_INFO2"))
                outString.Add("REC_INFO2" & delim & value.ToString)
                value = Dut.ReadUnsigned(Reg("STATUS"))
                outString.Add("DIAG_STAT" & delim & value.ToString)
                value = Dut.ReadUnsigned(Reg("ALM_X_STAT"))
                outString.Add("ALM_X_STAT" & delim & value.ToString)
                value = Dut.ReadUnsigned(Reg("ALM_Y_STAT"))
                outString.Add("ALM_Y_STAT" & delim & value.ToString)
                value = Dut.ReadUnsigned(Reg("ALM_Z_STAT"))
                outString.Add("ALM_Z_STAT" & delim & value.ToString)
                value = Dut.ReadUnsigned(Reg("ALM_X_PEAK"))
                outString.Add("ALM_X_PEAK" & delim & value.ToString)
                value = Dut.ReadUnsigned(Reg("ALM_Y_PEAK"))
                outString.Add("ALM_Y_PEAK" & delim & value.ToString)
                value = Dut.ReadUnsigned(Reg("ALM_Z_PEAK"))
                outString.Add("ALM_Z_PEAK" & delim & value.ToString)
                value = Dut.ReadUnsigned(Reg("ALM_X_FREQ"))
                outString.Add("ALM_X_FREQ" & delim & value.ToString)
                value = Dut.ReadUnsigned(Reg("ALM_Y_FREQ"))
                outString.Add("ALM_Y_FREQ" & delim & value.ToString)
                value = Dut.ReadUnsigned(Reg("ALM_Z_FREQ"))
                outString.Add("ALM_Z_FREQ" & delim & value.ToString)
                value = Dut.ReadUnsigned(Reg("TIME_STAMP_H"))
                outString.Add("TIME_STAMP_H" & delim & value.ToString)
                value = Dut.ReadUnsigned(Reg("TIME_STAMP_L"))
                outString.Add("TIME_STAMP_L" & delim & value.ToString)
                outString.Add("Sample #" & delim & "X axis" & delim & "Y axis" & delim & "Z axis")
                For data = 0 To .Sensor(.sensorSelected).dataX.Length - 1
                    Dim x As Double = .Sensor(.sensorSelected).dataX(data)
                    Dim y As Double = .Sensor(.sensorSelected).dataY(data)
                    Dim z As Double = .Sensor(.sensorSelected).dataZ(data)
                    cnt = data + 1
                    outString.Add(cnt.ToString & delim & x.ToString & delim & y.ToString & delim & z.ToString)
                Next
            End If
        End With
        Return outString
    End Function
    ''' <summary>
    ''' REV is decoded as BCD and divided by 100: &amp;H0102 gives 102, so revision 1.02. Invalid
    ''' BCD gives -1.
    ''' </summary>
    Public Function GetRevision() As Double
        Dim v As Integer = bcd2dec(Dut.ReadUnsigned(Reg("REV")))
        If v < 0 Then
            Return -1
        End If
        Return v / 100.0
    End Function
    Public Overridable Function ProductNumberGet() As Integer
        Return CInt(Dut.ReadUnsigned(Reg("PROD_ID")))
    End Function
    ''' <summary>
    ''' Writes flashWord to the register named by flashReg, by default &amp;H8 to COMMAND. It then
    ''' blocks the calling thread for flashDelay ms, 1200 by default.
    ''' </summary>
    Public Sub UpdateFlash()
        Dut.WriteUnsigned(Reg(flashReg), flashWord)
        Threading.Thread.Sleep(flashDelay)
    End Sub
    ''' <summary>
    ''' ENDURANCE_UPR becomes the upper 16 bits and ENDURANCE_LWR the lower 16: &amp;H0001 and
    ''' &amp;H0002 combine to &amp;H00010002 = 65538.
    ''' </summary>
    Public Function ReadEndurance() As UInt32
        Dim readItems(1) As RegMapClasses.RegClass
        readItems(0) = Reg("ENDURANCE_UPR")
        readItems(1) = Reg("ENDURANCE_LWR")
        Dim readValues() As UInteger = Dut.ReadUnsigned(readItems)
        'combine values into a 32 bit word
        Return (readValues(0) << 16) Or readValues(1)
    End Function
    ''' <summary>
    ''' Rewrites only the low three bits of MSC_CTRL: bit 2 is Enable, bit 1 is Polarity and bit 0
    ''' is dio - 1. Example: a read of &amp;HC7 with dio 2, Enable True and Polarity False gives
    ''' &amp;HC0 Or &amp;H4 Or &amp;H1 = &amp;HC5. A dio outside 1 to 2 throws before any register
    ''' is touched.
    ''' </summary>
    Public Overridable Sub SetupDataReady(ByVal dio As Integer, ByVal Enable As Boolean, ByVal Polarity As Boolean)
        If (dio < 1) Or (dio > 2) Then
            Throw New ArgumentException("DIO must be in the range 1 to 2.")
        End If
        Dim ctrlReg As UInt32 = Dut.ReadUnsigned(Reg("MSC_CTRL"))
        ctrlReg = ctrlReg And &HFFF8
        If Enable = True Then ctrlReg = ctrlReg Or &H4  'Set the enable bit
        If Polarity = True Then ctrlReg = ctrlReg Or &H2 'Set the polarity bit
        ctrlReg = ctrlReg Or CUInt(dio - 1S)
        Dut.WriteUnsigned(Reg("MSC_CTRL"), ctrlReg)
    End Sub
    Public Overridable Sub EnableExternalTrigger(ByVal enable As Boolean) Implements iVIBEcontrol.EnableExternalTrigger
    End Sub
    ''' <summary>
    ''' Writes &amp;H80 to COMMAND and returns without waiting.
    ''' </summary>
    Public Sub ResetDut() Implements iVIBEcontrol.ResetDut
        Dut.WriteUnsigned(Reg("COMMAND"), &H80S)
    End Sub
    ''' <summary>
    ''' Looks up the command by name, then its register by the command's RegLabel, and passes both
    ''' to Dut.WriteCommand. Any failure, such as an unknown name, is shown in a message box and not
    ''' rethrown, so callers carry on as if the command had been sent.
    ''' </summary>
    Public Overridable Sub writeCommand(ByVal cmdKey As String) Implements iVIBEcontrol.writeCommand
        Dim cmd As RegMapClasses.CommandClass = Nothing
        Try
            cmd = cmdCollection(cmdKey)
            Dim cmdReg As RegMapClasses.RegClass = Reg(cmd.RegLabel)
            Dut.WriteCommand(cmdReg, cmd)
        Catch ex As Exception
            Dim s As String = vbCrLf & "writeCommand (" & cmdKey & ") was not executed."
            MsgBox(ex.Message & s, MsgBoxStyle.Critical)
        End Try
    End Sub
    ''' <summary>
    ''' Polls bit 7 (&amp;H80) of STATUS every 1 ms, first until it reads 0 and then until it reads
    ''' 1. It therefore returns on a rising transition, not on a bit that was already high. There is
    ''' no DoEvents, so only another thread can set userCancel to end the wait. The result is True
    ''' even after a cancel.
    ''' </summary>
    Public Function waitForDR() As Boolean Implements iVIBEcontrol.waitForDR
        Dim DrStatus As Boolean = True
        userCancel = False
        'First wait for the status bit to go low
        While Not userCancel And DrStatus
            Dim v As Integer = Dut.ReadUnsigned(Reg("STATUS")) And &H80S
            ' &H80 / &H80 = 1; the Double quotient is converted back to Integer, so v is 0 or 1.
            v = v / (&H80)
            If v = 0 Then DrStatus = False

            System.Threading.Thread.Sleep(1)
        End While
        'Now wait for the status bit to go high
        DrStatus = True
        While Not userCancel And DrStatus
            Dim v As Integer = Dut.ReadUnsigned(Reg("STATUS")) And &H80S
            v = v / (&H80)
            If v = 1 Then DrStatus = False
            System.Threading.Thread.Sleep(1)
        End While
        Return True
    End Function
    ''' <summary>
    ''' Waits only for bit 7 of STATUS to read 1, with no pause between reads. It does not clear
    ''' userCancel first, so a cancel left set from an earlier call makes it return at once.
    ''' </summary>
    Public Function waitForDRstatusLevel() As Boolean
        Dim DrStatus As Boolean = True
        While Not userCancel And DrStatus
            Dim v As Integer = Dut.ReadUnsigned(Reg("STATUS")) And &H80S
            v = v / (&H80)
            If v = 1 Then DrStatus = False
        End While
        Return True
    End Function
    ''' <summary>
    ''' Reads PROD_ID once with BFspi.DrPolarity and DrActive set True. An exception from that read
    ''' yields False. DrActive is turned off afterwards, but DrPolarity stays True.
    ''' </summary>
    Public Function waitForSDP() As Boolean
        Dim rtval As Boolean = True
        Dim tmpRegs As New RegMapClasses.RegMapCollection
        tmpRegs.Add(Reg("PROD_ID"))
        BFspi.DrPolarity = True
        BFspi.DrActive = True
        Try
            Dut.ReadUnsigned(tmpRegs, 1)
        Catch ex As Exception
            rtval = False
            System.Threading.Thread.Sleep(1)
        End Try
        BFspi.DrActive = False
        Return rtval
    End Function
    Public Function waitForGPIO() As Boolean '040510 'use wait for DR to make edge sensitive
        MsgBox("waitForGpio is no longer implemented by 228control", MsgBoxStyle.Critical)
        Return False
    End Function
    ''' <summary>
    ''' Polls Spi.ReadPin on the ready pin every 10 ms until it reads False or userCancel is set.
    ''' Application.DoEvents lets the UI thread handle a cancel during the wait. Returns True unless
    ''' the wait was cancelled.
    ''' </summary>
    Public Function DrWait() As Boolean
        Dim rtval As Boolean = True
        userCancel = False
        While rtval And (Not userCancel)
            rtval = Spi.ReadPin(Spi.ReadyPin)
            Threading.Thread.Sleep(10)
            Application.DoEvents()
        End While
        rtval = Not userCancel
        Return rtval
    End Function
    ''' <summary>
    ''' Waits in two phases, polling every 10 ms: first for the ready pin to read True, then for it
    ''' to read False. A pin that is already low at the start is therefore not taken as ready.
    ''' DoEvents lets userCancel end either phase, and the result is False only on a cancel.
    ''' </summary>
    Public Function waitForGPIO2Levels() As Boolean   'use wait for DR to make edge sensitive
        Dim rtval As Boolean = True
        Dim DrStatus As Boolean = False
        userCancel = False
        Do
            DrStatus = Spi.ReadPin(Spi.ReadyPin)
            Threading.Thread.Sleep(10)
            Application.DoEvents()
        Loop Until DrStatus Or userCancel
        While DrStatus And Not userCancel
            'Check the sensor again
            DrStatus = Spi.ReadPin(Spi.ReadyPin)
            Threading.Thread.Sleep(10)
            Application.DoEvents()
        End While
        rtval = Not userCancel
        Return rtval

    End Function
    Public Overridable Sub configGPIOdataReady() Implements iVIBEcontrol.configGPIOdataReady
    End Sub
    ''' <summary>
    ''' These network-management members only show a message, so the class always works with sensor
    ''' 1 alone.
    ''' </summary>
    Public Sub SensorAdd(ByVal sNum As Integer)
        MsgBox("adis16228 cannot add sensors", MsgBoxStyle.Critical)
    End Sub
    Public Sub SensorRemovePreserveID(ByVal sNum As Integer)
        MsgBox("adis16228 cannot remove sensors", MsgBoxStyle.Critical)
    End Sub
    Public Sub SensorEraseNetID(ByVal sNum As Integer)
        MsgBox("adis16228 cannot release sensors", MsgBoxStyle.Critical)
    End Sub
    Public Sub SensorDetectAll()
        MsgBox("adis16228 cannot detect all sensors", MsgBoxStyle.Critical)
    End Sub

    ''' <summary>
    ''' Converts the low four nibbles, least significant first: &amp;H1234 gives 4 + 30 + 200 + 1000
    ''' = 1234. Any nibble above 9 returns -1 at once. Bits above the lowest 16 are ignored.
    ''' </summary>
    Public Function bcd2dec(ByVal word As UInt32) As Integer
        Dim dec As UInt32 = 0
        Dim digit As Integer
        For i = 0 To 3US
            digit = word And &HF
            If digit > 9 Then
                bcd2dec = -1
                Exit Function 'invalid BCD digit
            End If
            dec = dec + digit * 10 ^ (i)
            word = word >> 4
        Next
        bcd2dec = dec
    End Function
    ''' <summary>
    ''' Does the reverse of bcd2dec for 0 to 9999, filling one nibble per decimal digit from the
    ''' lowest up, so 1234 becomes &amp;H1234. Values outside that range throw before any digit is
    ''' packed.
    ''' </summary>
    Public Function dec2bcd(ByVal dec As Int32) As UInt16
        dec2bcd = 0
        If dec < 0 Or dec > 9999 Then
            Throw New ArgumentException("Value passed to dec2bcd out of range. Valid range is 0<=dec<=9999")
        End If
        For i As Integer = 0 To 3
            Dim digit As UInt16 = CType(dec Mod 10, UInt16)
            ' i * 4 is at most 12, so the And &HF mask never changes the shift amount.
            dec2bcd = dec2bcd Or (digit << ((i * 4) And &HF))
            dec = dec \ 10
        Next
    End Function
    ''' <summary>
    ''' Blocks the calling thread for ms milliseconds; nothing else runs on that thread meanwhile.
    ''' </summary>
    Protected Sub Delay(ByVal ms As Integer)
        Threading.Thread.Sleep(ms)
    End Sub
End Class

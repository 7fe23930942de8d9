''' <summary>
''' Drives a three-axis vibration sensor by reading and writing named registers from Reg through
''' Dut, and it implements the shared vibration-control interface. Named commands go through
''' writeCommand, which finds the command's register label in the same map. A capture starts by
''' setting RecordMode, which sets BufferWidth and sends the mode command. waitForCapture then waits
''' on the data-ready line, reads BufferWidth samples per axis into the Sensor entry at
''' sensorSelected, and scales them by the range that RecInfo_Read decodes. Alarm entries are
''' reached one at a time by writing ALM_PNTR before the alarm registers are read or written, and
''' the network, trigger and multi-sensor members only show messages or return fixed results.
''' </summary>
Public Class adis16223control : Inherits System.EventArgs : Implements iVIBEcontrol

    Protected Dut As adisInterface.IDutInterface
    Protected Reg As New RegMapClasses.RegMapCollection
    ''' <summary>
    ''' UpdateFlash writes flashWord to the register named by flashReg and then sleeps flashDelay
    ''' milliseconds; these fields are Protected so a subclass can change the word, register or
    ''' wait.
    ''' </summary>
    Protected flashReg As String = "COMMAND"
    Protected flashWord As UInt32 = 8                       'memory update
    Protected flashDelay As Integer = 1200
    Protected cmdCollection As New RegMapClasses.CommandCollection
    ''' <summary>
    ''' Nothing on an enum gives its zero value, so the mode starts as that value until RecordMode
    ''' is set or RecordControl_Read runs.
    ''' </summary>
    Protected _recordMode As iVIBEcontrol.CapMode = Nothing

    'Implementation of the Pibe Interface
    Protected _alarms As New AlarmsClass
    Protected _pollingStop As Boolean = False
    Protected _recinfo As New iVIBEcontrol.RecInfoClass()
    ''' <summary>
    ''' Only elements 1 to 3 are created in the constructor, so element 0 stays Nothing.
    ''' </summary>
    Public AlarmStatus(3) As iVIBEcontrol.AlarmStatusClass

    Public Sub New(ByVal Reg As RegMapClasses.RegMapCollection, _
                   ByVal dutCom As adisInterface.IDutInterface, _
                   ByVal cmdCollection As RegMapClasses.CommandCollection, _
                   ByVal BFspi As AdisApi.iSensorSpi, _
                   ByRef SDP As AdisApi.AdisBase)
        ' Any exception during setup is shown in a message box and swallowed, so construction
        ' always returns, possibly with some fields unset.
        Try
            Dut = dutCom
            Me.Reg = Reg
            Me.cmdCollection = cmdCollection
            Me.BFspi = BFspi
            AlarmStatus(1) = New iVIBEcontrol.AlarmStatusClass
            AlarmStatus(2) = New iVIBEcontrol.AlarmStatusClass
            AlarmStatus(3) = New iVIBEcontrol.AlarmStatusClass
            SensorsOnNetwork.setActive(1)
            ' Assigned through the property setter, which accepts only 1, so sensor index 1 is the
            ' only slot this class fills and reads.
            sensorSelected = 1
            ' The backing array has two slots, and the setter-selected index 1 is filled here so
            ' later captures can write dataX, dataY and dataZ into it.
            Sensor(1) = New iVIBEcontrol.SensorClass
        Catch ex As Exception
            MsgBox(ex.Message & vbCrLf & "16228control.vb")
        End Try
    End Sub

    Public Property AutoModeOne As Boolean Implements iVIBEcontrol.AutoModeOne
        Get
            Return _AutoModeOne
        End Get
        Set(ByVal value As Boolean)
            _AutoModeOne = value
        End Set
    End Property
    Private _AutoModeOne As Boolean

    Public Property userCancel As Boolean Implements iVIBEcontrol.userCancel
        Get
            Return _userCancel
        End Get
        Set(ByVal value As Boolean)
            _userCancel = value
        End Set
    End Property
    Private _userCancel As Boolean

    Public Property upDateIntervalSec As Double Implements iVIBEcontrol.upDateIntervalSec
        Get
            Return _upDateIntervalSec
        End Get
        Set(ByVal value As Double)
            _upDateIntervalSec = value
        End Set
    End Property
    Private _upDateIntervalSec As Double

    ''' <summary>
    ''' No register is read; the fixed 1.0 second interval is stored in the backing field and
    ''' returned.
    ''' </summary>
    Public Function UpdateIntervalRead() As Double Implements iVIBEcontrol.UpdateIntervalRead
        Dim interval As Double = 1.0
        _upDateIntervalSec = interval
        Return interval
    End Function

    Public Property statusCode As Integer Implements iVIBEcontrol.statusCode
        Get
            Return _statusCode
        End Get
        Set(ByVal value As Integer)
            _statusCode = value
        End Set
    End Property
    Private _statusCode As Integer = 0

    Public Property axisSelected As iVIBEcontrol.axis Implements iVIBEcontrol.axisSelected
        Get
            Return _axisSelected
        End Get
        Set(ByVal value As iVIBEcontrol.axis)
            _axisSelected = value
        End Set
    End Property
    Private _axisSelected As iVIBEcontrol.axis = Nothing

    Public Property Sensor As iVIBEcontrol.SensorClass() Implements iVIBEcontrol.Sensor
        Get
            Return _sensor
        End Get
        Set(ByVal value As iVIBEcontrol.SensorClass())
            _sensor = value
        End Set
    End Property
    Private _sensor(1) As iVIBEcontrol.SensorClass

    Public Property dConSdp As AdisApi.AdisBase Implements iVIBEcontrol.dConSdp
        Get
            Return _SDP
        End Get
        Set(ByVal value As AdisApi.AdisBase)
            _SDP = value
        End Set
    End Property
    Private _SDP As AdisApi.AdisBase

    ''' <summary>
    ''' This has no body, so the requested value is ignored and no register changes.
    ''' </summary>
    Public Sub PeriodicModeSet(ByVal upDateValue As Integer) Implements iVIBEcontrol.PeriodicModeSet
        '16223 cannot set periodic mode
    End Sub

    Public Sub Trigger() Implements iVIBEcontrol.Trigger
        '16223 cannot trigger from PC
    End Sub

    Public Function waitForNetCapture() As Boolean Implements iVIBEcontrol.waitForNetCapture
        'Not implemented
        '16223 does not work on the network
        Dim msg As String = "ERROR:   16228 Control module" & vbCrLf
        msg = msg & "16228 cannot WaitForNetCapture."
        Return False
    End Function

    ''' <summary>
    ''' Always reports success without touching the device.
    ''' </summary>
    Public Function waitForRealTimeData() As Boolean Implements iVIBEcontrol.waitForRealTimeData
        Return True
    End Function

    Public Sub RealTimeStop() Implements iVIBEcontrol.RealTimeStop
        'stops real time data
        writeCommand("Record start/stop")
    End Sub


    Public Property sensorSelected As Integer Implements iVIBEcontrol.sensorSelected
        Get
            Return _sensorSelected
        End Get
        Set(ByVal value As Integer)
            Dim msg As String
            ' Any value other than 1 leaves the previous selection in place and only shows a
            ' warning.
            If value = 1 Then
                _sensorSelected = value
            Else
                msg = "ERROR:   16228 Control module" & vbCrLf
                msg = msg & "16228 cannot select sensor ( " & value.ToString & " )"
                MsgBox(msg, MsgBoxStyle.Exclamation)
            End If
        End Set
    End Property
    Private _sensorSelected As Integer = 1

    Public Property SensorsOnNetwork As iVIBEcontrol.SensorOnNetworkClass Implements iVIBEcontrol.SensorsOnNetwork
        Get
            Return _SensorsOnNetwork
        End Get
        Set(ByVal value As iVIBEcontrol.SensorOnNetworkClass)
            _SensorsOnNetwork = value
        End Set
    End Property
    Private _SensorsOnNetwork As New iVIBEcontrol.SensorOnNetworkClass

    Public Property BFspi As AdisApi.iSensorSpi Implements iVIBEcontrol.BFspi
        Get
            Return _BFspi
        End Get
        Set(ByVal value As AdisApi.iSensorSpi)
            _BFspi = value
        End Set
    End Property
    Private _BFspi As AdisApi.iSensorSpi

    Public Property Alarms As AlarmsClass Implements iVIBEcontrol.Alarms
        Get
            Return _alarms
        End Get
        Set(ByVal value As AlarmsClass)
            _alarms = value
        End Set
    End Property

    Public Property recInfo As iVIBEcontrol.RecInfoClass Implements iVIBEcontrol.recInfo
        Get
            Return _recinfo
        End Get
        Set(ByVal value As iVIBEcontrol.RecInfoClass)
            _recinfo = value
        End Set
    End Property

    ''' <summary>
    ''' Reads the three alarm status registers in X, Y, Z order, so index 0, 1 and 2 of the result
    ''' hold X, Y and Z.
    ''' </summary>
    Public Function AlarmStatusRead() As System.Collections.Generic.List(Of UInt32) Implements iVIBEcontrol.AlarmStatusRead
        Dim Retlist As New System.Collections.Generic.List(Of UInt32)
        Dim XStatus As UInt32 = 0
        Dim YStatus As UInt32 = 0
        Dim ZStatus As UInt32 = 0

        XStatus = Dut.ReadUnsigned(Reg.Item("ALM_X_STAT"))
        YStatus = Dut.ReadUnsigned(Reg.Item("ALM_Y_STAT"))
        ZStatus = Dut.ReadUnsigned(Reg.Item("ALM_Z_STAT"))
        Retlist.Add(XStatus)
        Retlist.Add(YStatus)
        Retlist.Add(ZStatus)

        Return Retlist
    End Function

    ''' <summary>
    ''' Fills four tables, one per option 0 to 3, by calling AlarmsReadSRO; the objects made before
    ''' the loop are replaced by the ones it returns.
    ''' </summary>
    Public Overridable Function AlarmsReadAll() As AlarmsClass.LsbValuesArray() Implements iVIBEcontrol.AlarmsReadAll
        Dim SRO As Integer
        Dim sros(3) As AlarmsClass.LsbValuesArray
        sros(0) = New AlarmsClass.LsbValuesArray
        sros(1) = New AlarmsClass.LsbValuesArray
        sros(2) = New AlarmsClass.LsbValuesArray
        sros(3) = New AlarmsClass.LsbValuesArray

        For SRO = 0 To 3
            sros(SRO) = AlarmsReadSRO(SRO)
        Next
        Return sros
    End Function

    ''' <summary>
    ''' For slots 1 to 6 of the given option, it selects the alarm entry through the pointer
    ''' register and then copies eight alarm registers into index alarmSlot of each array, so index
    ''' 0 of every array is left untouched.
    ''' </summary>
    Public Function AlarmsReadSRO(ByVal SROpt As Integer) As AlarmsClass.LsbValuesArray Implements iVIBEcontrol.AlarmsReadSRO
        Dim pntr As UInt32 = 0
        Dim alarmSlot As UInt32 = 0
        Dim almsro As New AlarmsClass.LsbValuesArray

        ' The pointer is SROpt times 256 combined with the slot number; for example option 2 and
        ' slot 3 give 512 Or 3 = 515.
        alarmSlot = 1
        Do Until alarmSlot > 6

            'Alarm Table Pointer, page 22
            'bits 7:0 register address 
            'bits 9: sro selection choice, SROpt
            'bit 8: 16 eleemnt window A
            'bits 2:0 window B selection
            'Base address is 0x40.
            'index increments by k*80.
            'k is allowed to range from 0 to 3.
            'k corresponds to four SROpt's
            pntr = (SROpt * 256) Or alarmSlot
            ' The pointer must be written before the command word and the reads, or the registers
            ' would show whichever entry was selected before.
            Dut.WriteUnsigned(Reg.Item("ALM_PNTR"), pntr)

            ' Writes a word with only bit 14 set (16384) to COMMAND after the pointer and before
            ' the eight reads.
            Dut.WriteUnsigned(Reg.Item("COMMAND"), (2 ^ 14))

            'read alarm settings
            almsro.frequencyLow(alarmSlot) = Dut.ReadUnsigned(Reg.Item("ALM_F_LOW"))
            almsro.frequencyHigh(alarmSlot) = Dut.ReadUnsigned(Reg.Item("ALM_F_HIGH"))
            almsro.X1(alarmSlot) = Dut.ReadUnsigned(Reg.Item("ALM_X_MAG1"))
            almsro.X2(alarmSlot) = Dut.ReadUnsigned(Reg.Item("ALM_X_MAG2"))
            almsro.Y1(alarmSlot) = Dut.ReadUnsigned(Reg.Item("ALM_Y_MAG1"))
            almsro.Y2(alarmSlot) = Dut.ReadUnsigned(Reg.Item("ALM_Y_MAG2"))
            almsro.Z1(alarmSlot) = Dut.ReadUnsigned(Reg.Item("ALM_Z_MAG1"))
            almsro.Z2(alarmSlot) = Dut.ReadUnsigned(Reg.Item("ALM_Z_MAG2"))
            alarmSlot += 1
        Loop
        Return almsro
    End Function

    ''' <summary>
    ''' Expects four tables, indexed 0 to 3 by option, whose arrays hold slots 1 to 6; all 24
    ''' entries are written, so the whole alarm table is replaced.
    ''' </summary>
    Public Overridable Sub AlarmsWrite(ByVal aLsbs As AlarmsClass.LsbValuesArray()) Implements iVIBEcontrol.AlarmsWrite
        Dim pntr As UInt32 = 0
        Dim sroStep As Integer = 0
        Dim almStep As Integer = 0

        'change to alarm setup mode
        Dut.WriteUnsigned(Reg.Item("COMMAND"), 512)
        'wait for Flash
        System.Threading.Thread.Sleep(220)
        ' Sleeps total about 220 ms for setup plus 24 times 20 ms per entry, roughly 700 ms for a
        ' full write.
        For sroStep = 0 To 3
            For almStep = 1 To 6
                'Alarm Table Pointer, page 22
                'bits 7:0 register address 
                'bits 9: sro selection choice, SROpt
                'bit 8: 16 eleemnt window A
                'bits 2:0 window B selection
                'Base address is 0x40.
                'index increments by k*80.
                'k is allowed to range from 0 to 3.
                'k corresponds to four SROpt's
                pntr = ((sroStep * 256)) Or almStep
                ' Each entry is selected with the same option and slot pointer that AlarmsReadSRO
                ' uses, so a table read there can be written back here unchanged.
                Dut.WriteUnsigned(Reg.Item("ALM_PNTR"), pntr)

                'write alarm settings
                Dut.WriteUnsigned(Reg.Item("ALM_F_LOW"), aLsbs(sroStep).frequencyLow(almStep))
                Dut.WriteUnsigned(Reg.Item("ALM_F_HIGH"), aLsbs(sroStep).frequencyHigh(almStep))
                Dut.WriteUnsigned(Reg.Item("ALM_X_MAG1"), aLsbs(sroStep).X1(almStep))
                Dut.WriteUnsigned(Reg.Item("ALM_X_MAG2"), aLsbs(sroStep).X2(almStep))
                Dut.WriteUnsigned(Reg.Item("ALM_Y_MAG1"), aLsbs(sroStep).Y1(almStep))
                Dut.WriteUnsigned(Reg.Item("ALM_Y_MAG2"), aLsbs(sroStep).Y2(almStep))
                Dut.WriteUnsigned(Reg.Item("ALM_Z_MAG1"), aLsbs(sroStep).Z1(almStep))
                Dut.WriteUnsigned(Reg.Item("ALM_Z_MAG2"), aLsbs(sroStep).Z2(almStep))
                'Flash Test B should take 2.00msec to complete.  It requires 11 steps.
                '11*2msec = 22 msec
                'Each step is 2msec.
                Dut.WriteUnsigned(Reg.Item("COMMAND"), (2 ^ 12))
                ' After the eight values of an entry, COMMAND gets bit 12 (4096), followed by a 20
                ' ms pause before the next pointer is written.
                System.Threading.Thread.Sleep(20)
            Next
        Next
    End Sub

    ''' <summary>
    ''' Both registers are read first and then decoded together, so recInfo is updated only from
    ''' this pair of reads.
    ''' </summary>
    Public Sub RecInfo_Read() Implements iVIBEcontrol.RecInfo_Read
        Dim recinfo1 As UInt32 = 0
        Dim recinfo2 As UInt32 = 0

        'Record status bits (Page 14, datasheet)
        recinfo1 = Dut.ReadUnsigned(Reg.Item("REC_INFO1"))

        'Data capture information
        recinfo2 = Dut.ReadUnsigned(Reg.Item("REC_INFO2"))

        RecInfo_Decode(recinfo1, recinfo2)
    End Sub

    Public Sub RecInfo_Decode(ByVal Info1 As UInt32, ByVal Info2 As UInt32) Implements iVIBEcontrol.RecInfo_Decode
        Dim Bits As Double = 49152
        ' The mask 49152 keeps bits 15 and 14, and dividing by 16384 shifts them down; for example
        ' Info1 = 0x4C00 gives 0x4000 / 16384 = 1.
        recInfo.sampleRateOpt = ((Info1 And Bits) / 16384)

        Bits = 3072
        ' The mask 3072 keeps bits 11 and 10, so the code can only be 0 to 3 and one of the four
        ' range branches always runs; 0x4C00 gives 0x0C00 / 1024 = 3, which is 20 g.
        Dim rangeCode As Double = ((Info1 And Bits) / 1024)

        If rangeCode = 0 Then
            recInfo.RangeG = 1
        ElseIf rangeCode = 1 Then
            recInfo.RangeG = 5
        ElseIf rangeCode = 2 Then
            recInfo.RangeG = 10
        ElseIf rangeCode = 3 Then
            recInfo.RangeG = 20
        End If

        Bits = 15
        ' The low four bits of Info2 become AvgCnt, from 0 to 15.
        recInfo.AvgCnt = ((Info2 And Bits) / 1)

        Dim Fmax As Single = 10240
        ' Fmax halves for each step of AvgCnt; for example AvgCnt 2 gives 10240 / 4 = 2560.
        recInfo.Fmax = Fmax / (2 ^ recInfo.AvgCnt)

    End Sub


    ''' <summary>
    ''' Maps codes 0 to 3 to 1, 5, 10 and 20 as RecInfo_Decode does, and maps any other code to 1.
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
    ''' Passes the caller's register list and sample count straight to the interface, so the caller
    ''' chooses the axis registers.
    ''' </summary>
    Public Overridable Function readSelectedAxis(ByVal reglist As IEnumerable(Of RegMapClasses.RegClass), _
                                       ByVal nSamples As UInt32) As Double() Implements iVIBEcontrol.readSelectedAxis
        'Reading data
        Return Dut.ReadScaledValue(reglist, nSamples)
    End Function

    Public Sub RecordControl_Read() Implements iVIBEcontrol.RecordControl_Read
        Dim readval As UInt32 = Dut.ReadUnsigned(Reg.Item("REC_CTRL1"))
        Dim bitMsk As Double = 3

        ' Only the low two bits of REC_CTRL1 choose the mode; for example 0x0102 gives 2, which is
        ' manual time domain.
        Select Case readval And bitMsk

            Case 0
                ' Assigning through RecordMode runs its setter, so reading the mode also shows the
                ' setter's message, sets BufferWidth and sends the mode command again.
                RecordMode = iVIBEcontrol.CapMode.manualFFT
            Case 1
                RecordMode = iVIBEcontrol.CapMode.AutomaticFFT
            Case 2
                RecordMode = iVIBEcontrol.CapMode.manualTimeDomain
            Case 3
                RecordMode = iVIBEcontrol.CapMode.realTimeDomain
        End Select
    End Sub

    Public Property RecordMode As iVIBEcontrol.CapMode Implements iVIBEcontrol.RecordMode
        Get
            Return _recordMode
        End Get
        Set(ByVal value As iVIBEcontrol.CapMode)
            ' This message box appears on every assignment, including those made by
            ' RecordControl_Read.
            MsgBox("Refer to data sheet to define 223 capture modes")
            _recordMode = value
            ' BufferWidth is set before the command is sent; waitForCapture later uses it as both
            ' the samples read per axis and the loop bound for scaling.
            Select Case value
                Case iVIBEcontrol.CapMode.realTimeDomain
                    Me.BufferWidth = 1
                    writeCommand("Record Mode Real Time")
                Case iVIBEcontrol.CapMode.manualFFT
                    Me.BufferWidth = 511
                    writeCommand("Record Mode Manual FFT")

                Case iVIBEcontrol.CapMode.AutomaticFFT
                    Me.BufferWidth = 511
                    writeCommand("Record Mode Automatic FFT")

                Case iVIBEcontrol.CapMode.manualTimeDomain
                    Me.BufferWidth = 256
                    writeCommand("Record Mode Manual Time")
            End Select
        End Set
    End Property

    ''' <summary>
    ''' Not part of the interface; the default of 256 matches the manual time-domain setting in
    ''' RecordMode.
    ''' </summary>
    Public Property BufferWidth As Integer
        Get
            Return _bufferWidth
        End Get
        Set(ByVal value As Integer)
            _bufferWidth = value
        End Set
    End Property
    Protected _bufferWidth As Integer = 256

    Public Overridable Sub writeEscape() Implements iVIBEcontrol.writeEscape
        Dut.WriteRegByte(&HE8, &HE8)
    End Sub

    ''' <summary>
    ''' Sends the real-time mode command and then reads 116 samples of only the selected axis.
    ''' </summary>
    Public Sub RealTimeSamplingStart() Implements iVIBEcontrol.RealTimeSamplingStart
        writeCommand("Record Mode Real Time")

        ' Whichever axis is selected, its samples are stored in dataX, and if no listed axis is
        ' selected nothing is read.
        If axisSelected = iVIBEcontrol.axis.x Then
            Sensor(sensorSelected).dataX = _
            Dut.ReadScaledValue(Reg.Item("X_BUF"), CUInt(116))
        ElseIf axisSelected = iVIBEcontrol.axis.y Then
            Sensor(sensorSelected).dataX = _
            Dut.ReadScaledValue(Reg.Item("Y_BUF"), CUInt(116))
        ElseIf axisSelected = iVIBEcontrol.axis.z Then
            Sensor(sensorSelected).dataX = _
            Dut.ReadScaledValue(Reg.Item("Z_BUF"), CUInt(116))
        End If
    End Sub

    ''' <summary>
    ''' Sends the same start/stop command as RealTimeStop and AquireBufData.
    ''' </summary>
    Public Function CancelOp() As Boolean Implements iVIBEcontrol.CancelOp
        writeCommand("Record start/stop")
        '16223 cannot wait for a dr signal
    End Function

    Public Overridable Sub AquireBufData() Implements iVIBEcontrol.AquireBufData
        writeCommand("Record start/stop")
        '16223 cannot wait for a dr signal
    End Sub

    ''' <summary>
    ''' The notice is always shown first; the product check then runs, and the SPI is set up only if
    ''' PROD_ID matches.
    ''' </summary>
    Public Sub initializeDUT(ByVal prodNumber As Integer, ByRef Spi As AdisApi.iSensorSpi) Implements iVIBEcontrol.initializeDUT
        Dim msg As String = ""
        msg = "223 returns time domain data only." & vbCrLf
        msg = msg & "Buffer size is configurable 64, 128, 265, 512" & vbCrLf
        msg = msg & "see table 15 in the data sheet." & vbCrLf
        msg = msg & "No 223 functionality has been programed." & vbCrLf
        msg = msg & "223 CMD file will need to be edited."
        MsgBox(msg, MsgBoxStyle.Exclamation)
        'do not include the bulk upload commands

        'check that the right product is selected
        Dim actualProd As UInt32 = Dut.ReadUnsigned(Reg.Item("PROD_ID"))
        ' On a mismatch the text is added to the earlier notice, so the critical message repeats
        ' it, and the sub exits before the SPI clock, stall cycles or active sensor are set.
        If actualProd <> prodNumber Then
            msg = msg & "The selected device number, " & prodNumber.ToString & _
                           ", does not match" & vbCrLf
            msg = msg & "the PROD_ID register value, " & actualProd.ToString & _
                           ", read from the device."
            msg = msg & vbCrLf & vbCrLf & "Cannot complete DUT initialization."
            msg = msg & vbCrLf & vbCrLf & "Please check your device selection."
            MsgBox(msg, MsgBoxStyle.Critical)
            Exit Sub
        End If

        'configure the spi
        Spi.SclkFrequency = 1000000
        ' The SPI clock is set to 1 MHz with 50 stall cycles before sensor 1 is marked active on
        ' the network object.
        Spi.StallCycles = 50
        SensorsOnNetwork.setActive(1)
    End Sub

    ''' <summary>
    ''' TwoLevels is not used; the result is False only when waitForDR fails, and otherwise all
    ''' three axes are read, scaled and True is returned.
    ''' </summary>
    Public Function waitForCapture(Optional ByVal TwoLevels As Boolean = False) As Boolean Implements iVIBEcontrol.waitForCapture
        Dim DivConst As Double = 1     'range constant for normalizing

        Dim dr As Boolean = False
        dr = waitForDR()
        ' When no data-ready edge is seen, it returns at once, so the buffers and the two's
        ' complement flags stay as they were.
        If dr = False Then
            Return False
        End If

        ' FFT modes are read as unsigned values and time-domain modes as two's complement, so the
        ' flags must be set before the buffer reads below.
        Dim twosComp As Boolean = True
        If RecordMode = iVIBEcontrol.CapMode.manualFFT Or
            RecordMode = iVIBEcontrol.CapMode.AutomaticFFT Then
            twosComp = False
        End If
        ' The flags are set on the shared register objects, so any other read of these buffers
        ' sees them until they are restored at the end.
        Reg.Item("X_BUF").IsTwosComp = twosComp
        Reg.Item("Y_BUF").IsTwosComp = twosComp
        Reg.Item("Z_BUF").IsTwosComp = twosComp

        'Reading data
        Sensor(sensorSelected).dataX = Dut.ReadScaledValue(Reg.Item("X_BUF"), CUInt(BufferWidth))
        ' Each axis is read with BufferWidth samples, the count that the RecordMode setter last
        ' chose.
        Sensor(sensorSelected).dataY = Dut.ReadScaledValue(Reg.Item("Y_BUF"), CUInt(BufferWidth))
        Sensor(sensorSelected).dataZ = Dut.ReadScaledValue(Reg.Item("Z_BUF"), CUInt(BufferWidth))

        ' RecInfo_Read refreshes recInfo.RangeG from the device so that the divisor below matches
        ' the range used for this capture.
        RecInfo_Read()
        Dim deviceRange As Integer = recInfo.RangeG
        ' Lower ranges get larger divisors; for example 5 g gives 4, and an unknown value leaves
        ' the divisor at 1 after the message.
        Select Case deviceRange
            Case 1
                DivConst = 20
            Case 5
                DivConst = 4
            Case 10
                DivConst = 2
            Case 20
                DivConst = 1
            Case Else
                MsgBox("unknown Rec_Ctrl1 code")
        End Select
        ' FFT modes double the divisor; for example 5 g in manual FFT gives 8, so a scaled sample
        ' of 16 becomes 2.
        If RecordMode = iVIBEcontrol.CapMode.manualFFT _
        Or RecordMode = iVIBEcontrol.CapMode.AutomaticFFT Then
            DivConst *= 2
        End If

        Dim i As Integer
        ' The loop uses BufferWidth, so it expects each array to hold at least that many samples.
        For i = 0 To BufferWidth - 1
            Sensor(sensorSelected).dataX(i) = Sensor(sensorSelected).dataX(i) / DivConst
            Sensor(sensorSelected).dataY(i) = Sensor(sensorSelected).dataY(i) / DivConst
            Sensor(sensorSelected).dataZ(i) = Sensor(sensorSelected).dataZ(i) / DivConst
        Next

        'restore two's complement decoding
        Reg.Item("X_BUF").IsTwosComp = True
        ' The flags go back to two's complement so that later reads of these registers use the
        ' default decoding.
        Reg.Item("Y_BUF").IsTwosComp = True
        Reg.Item("Z_BUF").IsTwosComp = True

        Return dr
    End Function

    ''' <summary>
    ''' Returns 10000 times the decoded DAY_MONTH plus the decoded YEAR, or -1 if either register
    ''' holds a nibble above 9.
    ''' </summary>
    Public Function GetCalDate() As Integer Implements iVIBEcontrol.GetCalDate
        Dim calDateRegs(1) As RegMapClasses.RegClass
        calDateRegs(0) = Reg.Item("DAY_MONTH")
        calDateRegs(1) = Reg.Item("YEAR")
        ' Both registers are read in one call, and results come back in list order, DAY_MONTH then
        ' YEAR.
        Dim calDateBcd() As UInt32 = Dut.ReadUnsigned(calDateRegs)

        'decode register BCD
        Dim md As Integer = bcd2dec(calDateBcd(0))
        Dim y As Integer = bcd2dec(calDateBcd(1))

        'put together 8-digit decimal number in the form MMDDYYYY
        If (md < 0) Or (y < 0) Then
            ' bcd2dec returns -1 for an invalid digit, so a bad value in either register makes the
            ' whole result -1.
            Return -1
        Else
            Return (10000 * md) + y
        End If

    End Function

    ''' <summary>
    ''' The rate is 819.2 Hz divided by 2 to the power of the high byte of SMPL_PRD, unless a
    ''' positive external frequency is passed.
    ''' </summary>
    Public Overridable Function SampleRateGet(Optional ByVal externalFrequency As Double = 0) As Double Implements iVIBEcontrol.SampleRateGet
        Dim sro As Double
        Dim sr As Double 'sample rate in Hz

        ' Zero or a negative value falls through to the register calculation.
        If externalFrequency > 0 Then
            sr = externalFrequency
        Else 'use internal calculation
            ' Masking with 0xFF00 and dividing by 256 gives the high byte; for example 0x0200
            ' gives 2 and 819.2 / 4 = 204.8 Hz.
            sro = ((Dut.ReadUnsigned(Reg.Item("SMPL_PRD")) And 65280UI) / 256)
            sr = 819.2 / (2 ^ sro)
        End If
        Return sr
    End Function

    ''' <summary>
    ''' The four header registers are read fresh from the device, while the sample rows come from
    ''' the arrays filled by the last capture.
    ''' </summary>
    Public Function GetDataLogText(ByVal delim As String) As System.Collections.Generic.List(Of String) Implements iVIBEcontrol.GetDataLogText
        Dim outtext As New System.Collections.Generic.List(Of String)
        Dim readval As UInt32
        readval = Dut.ReadUnsigned(Reg.Item("REC_INFO1"))
        outtext.Add("REC_INFO1" & delim & readval.ToString)
        readval = Dut.ReadUnsigned(Reg.Item("REC_INFO2"))
        outtext.Add("REC_INFO2" & delim & readval.ToString)
        readval = Dut.ReadUnsigned(Reg.Item("TIME_STAMP_H"))
        outtext.Add("TIME_STAMP_H" & delim & readval.ToString)
        readval = Dut.ReadUnsigned(Reg.Item("TIME_STAMP_L"))
        outtext.Add("TIME_STAMP_L" & delim & readval.ToString)

        ' One column-header line follows the four register lines, then one line per sample.
        outtext.Add("Sample #" & delim & _
                    "X axis" & delim & _
                    "Y axis" & delim & _
                    "Z axis")
        Dim n As Integer = 0
        Dim kcount As Integer = 0
        ' The row count comes from dataX, so dataY and dataZ must be at least as long; with a
        ' comma delimiter the first row looks like "1,0.5,-0.25,0.1".
        For kcount = 0 To (Me.Sensor(sensorSelected).dataX.Length - 1)
            Dim xVal As Double = Me.Sensor(sensorSelected).dataX(kcount)
            Dim yVal As Double = Me.Sensor(sensorSelected).dataY(kcount)
            Dim zVal As Double = Me.Sensor(sensorSelected).dataZ(kcount)
            n = kcount + 1
            outtext.Add(n.ToString & delim & xVal.ToString & delim & yVal.ToString & delim & zVal.ToString)
        Next
        Return outtext
    End Function

    ''' <summary>
    ''' REV is decoded from BCD and divided by 100; for example 0x0105 gives 105 and then 1.05, and
    ''' an invalid digit gives -1.
    ''' </summary>
    Public Function GetRevision() As Double Implements iVIBEcontrol.GetRevision
        Dim rev As Integer
        rev = bcd2dec(Dut.ReadUnsigned(Reg.Item("REV")))
        If rev < 0 Then
            Return -1
        Else
            Return (rev / 100)
        End If

    End Function

    Public Overridable Function ProductNumberGet() As Integer Implements iVIBEcontrol.ProductNumberGet
        Return CInt(Dut.ReadUnsigned(Reg.Item("PROD_ID")))
    End Function

    ''' <summary>
    ''' The fixed wait after the write is flashDelay, 1200 ms unless a subclass changes it.
    ''' </summary>
    Public Sub UpdateFlash() Implements iVIBEcontrol.UpdateFlash
        'write flash memory update command
        Dut.WriteUnsigned(Reg.Item(flashReg), flashWord)
        System.Threading.Thread.Sleep(flashDelay)
    End Sub

    ''' <summary>
    ''' The two 16-bit registers are read in one call, upper first.
    ''' </summary>
    Public Function ReadEndurance() As UInt32 Implements iVIBEcontrol.ReadEndurance
        Dim upperLowerReg(1) As RegMapClasses.RegClass
        upperLowerReg(0) = Reg.Item("ENDURANCE_UPR")
        upperLowerReg(1) = Reg.Item("ENDURANCE_LWR")
        Dim u16() As UInt32 = Dut.ReadUnsigned(upperLowerReg)
        ' The upper word is shifted into the high half; for example upper 1 and lower 5 give 65536
        ' + 5 = 65541.
        Return (u16(0) << 16) Or u16(1)
    End Function

    ''' <summary>
    ''' Only the low three bits of MSC_CTRL change, with bit 2 for enable, bit 1 for polarity and
    ''' bit 0 for DIO minus 1; for example DIO 2, enabled and high polarity give low bits 7.
    ''' </summary>
    Public Overridable Sub SetupDataReady(ByVal dio As Integer, ByVal Enable As Boolean, ByVal Polarity As Boolean) Implements iVIBEcontrol.SetupDataReady

        'verify dio in range
        If Not ((1 <= dio) And (dio <= 2)) Then
            ' The range is checked before any register access, so a bad dio leaves MSC_CTRL
            ' unchanged.
            Throw New ArgumentException("DIO must be in the range 1 to 2.")
        End If

        'preserve the register with 0's in the configuration bits
        Dim MSC_CTRLwrite As UInt32 = (Dut.ReadUnsigned(Reg.Item("MSC_CTRL")) And &HFFF8UI)

        'set enable
        If Enable Then
            MSC_CTRLwrite = MSC_CTRLwrite Or &H4UI
        End If

        'set polarity
        If Polarity Then
            MSC_CTRLwrite = MSC_CTRLwrite Or &H2UI
        End If

        'set DIO
        MSC_CTRLwrite = MSC_CTRLwrite Or CUInt(dio - 1)

        'Write the control register
        Dut.WriteUnsigned(Reg.Item("MSC_CTRL"), MSC_CTRLwrite)

    End Sub

    ''' <summary>
    ''' This has no body, so calls have no effect on the device.
    ''' </summary>
    Public Overridable Sub EnableExternalTrigger(ByVal enable As Boolean) Implements iVIBEcontrol.EnableExternalTrigger
        'Not implemented for this device
    End Sub

    Public Sub ResetDut() Implements iVIBEcontrol.ResetDut
        ' Writes 128 (bit 7) to COMMAND and returns without waiting.
        Dut.WriteUnsigned(Reg.Item("COMMAND"), 128)
    End Sub

    ''' <summary>
    ''' The key is looked up in the command collection, and the command's RegLabel is then looked up
    ''' in Reg; a missing key, missing label or failed write is shown in a message box and not
    ''' rethrown.
    ''' </summary>
    Public Overridable Sub writeCommand(ByVal cmdKey As String) Implements iVIBEcontrol.writeCommand
        Dim cmd As RegMapClasses.CommandClass = Nothing
        Try
            cmd = cmdCollection.Item(cmdKey)
            Dim cmdReg As RegMapClasses.RegClass = Reg.Item(cmd.RegLabel)
            Dut.WriteCommand(cmdReg, cmd)
        Catch ex As Exception
            Dim msg As String = vbCrLf & "writeCommand (" & cmdKey & ") was not executed."
            MsgBox(ex.Message & msg, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Data-ready gating is turned on for one ordinary register read; if that read throws, the
    ''' result is False, and otherwise it is True.
    ''' </summary>
    Public Function waitForDR() As Boolean Implements iVIBEcontrol.waitForDR
        Dim WaitDR As Boolean = True
        ' The polarity and enable are set before the read so that the read is gated on the
        ' data-ready line.
        BFspi.DrPolarity = False
        BFspi.DrActive = True

        Dim regColl As New RegMapClasses.RegMapCollection
        'should be any normal register
        regColl.Add(Reg.Item("PROD_ID"))
        ' The exception is swallowed, so gating is always turned off below whichever way the read
        ' ends.
        Try
            Dut.ReadUnsigned(regColl, 1)
        Catch ex As Exception
            WaitDR = False
        End Try

        ' Gating is cleared so that later reads through BFspi are not held by the data-ready line.
        BFspi.DrActive = False
        Return WaitDR
    End Function

    ''' <summary>
    ''' Reads pin 2 of the GPIO port on dConSdp, so dConSdp must be set before this is called.
    ''' </summary>
    Public Function waitForGPIO() As Boolean
        Dim gp As New AdisApi.Gpio(dConSdp, 0)
        gp.configOutput(2)
        Dim gpioDataReady As New adisInterface.gpioBit(gp, 2)
        gpioDataReady.configInput()

        Dim drValue As Boolean = True
        ' userCancel is cleared first, so an earlier cancel does not end this wait; the loop stops
        ' on cancel only if userCancel is set elsewhere while it spins.
        userCancel = False
        ' The loop busy-polls until the line reads low or userCancel becomes true.
        Do
            drValue = gpioDataReady.Read()
        Loop While drValue And Not userCancel
        ' True means the line went low, and False means the wait was cancelled while the line was
        ' still high.
        Return Not drValue
    End Function

    Public Overridable Sub configGPIOdataReady()
    End Sub

    ''' <summary>
    ''' Only one sensor is supported, so the sensor-network members here only show a message.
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
    ''' Decodes the low four BCD nibbles, least significant first; for example 0x1234 gives 4 + 30 +
    ''' 200 + 1000 = 1234, and any higher bits are ignored.
    ''' </summary>
    Public Function bcd2dec(ByVal word As UInt32) As Integer
        Dim s As Integer = 0
        Dim d As Integer
        Dim sh As UInt32 = 0
        For sh = 0 To 3
            d = CInt(word And &HFUI)
            ' A nibble above 9 is not a valid BCD digit, so -1 is returned at once.
            If d > 9 Then
                Return -1
            Else
                s += d * CInt(10 ^ sh)
                word = word >> 4
            End If
        Next sh
        Return s
    End Function

    ''' <summary>
    ''' Encodes 0 to 9999 as four BCD nibbles; for example 1234 gives 0x1234, and any value outside
    ''' that range throws before encoding.
    ''' </summary>
    Public Function dec2bcd(ByVal dec As Integer) As UInt16
        Dim retval As UInt16 = 0

        If (dec < 0) Or (9999 < dec) Then
            Throw New ArgumentException("Value passed to dec2bcd out of range. Valid range is 0<=dec<=9999")
        Else
            Dim d As UInt16
            For sh = 0 To 3
                d = Convert.ToUInt16(dec Mod 10)
                ' Each decimal digit, taken least significant first, is shifted into its own
                ' nibble at 0, 4, 8 and 12 bits.
                retval = retval Or (d << ((sh * 4) And 15))
                dec = dec \ 10
            Next sh
        End If
        Return retval
    End Function

    ''' <summary>
    ''' Blocks the calling thread for the given number of milliseconds.
    ''' </summary>
    Protected Sub Delay(ByVal ms As Integer)
        System.Threading.Thread.Sleep(ms)
    End Sub

End Class

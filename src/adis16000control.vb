Public Class adis16000control
    Inherits EventArgs
    Implements iVIBEcontrol

    ''' <summary>
    ''' flashReg identifies the register used to flash the FLASH locations.
    ''' </summary>
    ''' <remarks></remarks>
    Protected flashReg As String = "COMMAND_16K"
    ''' <summary>
    ''' Together these give the flash sequence used by UpdateFlash: write 8 to COMMAND_16K, then
    ''' wait 1200 ms.
    ''' </summary>
    Protected flashWord As UInt32 = 8
    Protected flashDelay As Integer = 1200
    Public AlarmStatus(3) As iVIBEcontrol.AlarmStatusClass

#Region "constructor"
    Sub New(ByRef Reg As RegMapClasses.RegMapCollection, _
     ByRef dutCom As adisInterface.IDutInterface, _
     ByRef cmdCollection As RegMapClasses.CommandCollection, _
     ByRef BFspi As AdisApi.iSensorSpi, _
     ByRef SDP As AdisApi.AdisBase)
        Try
            Me.DUT = dutCom
            Me.Reg = Reg
            Me.cmdCollection = cmdCollection
            Me.BFspi = BFspi
            Me.dConSdp = SDP
            ' Only entries 1 to 3 are created; entry 0 stays Nothing.
            AlarmStatus(1) = New iVIBEcontrol.AlarmStatusClass
            AlarmStatus(2) = New iVIBEcontrol.AlarmStatusClass
            AlarmStatus(3) = New iVIBEcontrol.AlarmStatusClass
            ' Sensor entries 0 to 6 are created; the rest of the class reads only 1 to 6.
            For i As Integer = 0 To 6
                Sensor(i) = New iVIBEcontrol.SensorClass
            Next
        Catch ex As Exception
            ' Construction errors are shown but not rethrown, so a partly set up object can be
            ' returned.
            MsgBox(ex.Message & vbCrLf & "16000control.vb")
        End Try
    End Sub
#End Region

#Region "Properties//"
    'Primary property
    Public Property cmdCollection() As RegMapClasses.CommandCollection Implements iVIBEcontrol.cmdCollection

    Public Property Reg() As RegMapClasses.RegMapCollection Implements iVIBEcontrol.Reg
    Public Property DUT() As adisInterface.IDutInterface Implements iVIBEcontrol.DUT
    Public Property dConSdp() As AdisApi.AdisBase Implements iVIBEcontrol.dConSdp
    Public Property BFspi() As AdisApi.iSensorSpi = New AdisApi.iSensorSpi() Implements iVIBEcontrol.BFspi
    Public Property AutoModeOne() As Boolean Implements iVIBEcontrol.AutoModeOne
    Public Property userCancel() As Boolean Implements iVIBEcontrol.userCancel
    Public Property upDateIntervalSec() As Double Implements iVIBEcontrol.upDateIntervalSec

#End Region

#Region "UpdateInterval//"

#Region "Function UpdateIntervalRead() As Double"
    Public Function UpdateIntervalRead() As Double Implements iVIBEcontrol.UpdateIntervalRead
        Dim IntervalSec As Double
        Dim upDate As UInt32 = 0
        Dim scale As Long = 0
        Dim sclMx As Double = 0
        upDate = DUT.ReadUnsigned(Reg("UPDT_INTERVAL"))
        scale = DUT.ReadUnsigned(Reg("INTERVAL_SCL")) And 3
        ' Scale codes give seconds per count: 30.52 µs, 488 µs, 7.8125 ms and 1 s. For example,
        ' UPDT_INTERVAL 100 with scale 1 is 0.0488 s.
        Select Case scale
            Case 0
                sclMx = 30.52 / 1000000
            Case 1
                sclMx = 488 / 1000000
            Case 2
                sclMx = 7812.5 / 1000000
            Case 3
                sclMx = 1
            Case Else
                MsgBox("INTERVAL_SCL = " & scale.ToString & " Unexpected value", MsgBoxStyle.Exclamation)
        End Select
        IntervalSec = upDate * sclMx
        ' The result is also kept in upDateIntervalSec for callers that read the property.
        upDateIntervalSec = IntervalSec
        Return IntervalSec
    End Function
#End Region

#End Region

#Region " Axis selected"
    Public Property axisSelected() As iVIBEcontrol.axis Implements iVIBEcontrol.axisSelected
#End Region

#Region "Vibration Sensor Data by sensor and axis"
    ''' <summary>
    ''' Indexed by sensor address 1 to 6.
    ''' </summary>
    Protected _sensor(6) As iVIBEcontrol.SensorClass
    Public Property Sensor() As iVIBEcontrol.SensorClass() Implements iVIBEcontrol.Sensor
        Get
            Return _sensor
        End Get
        Set(ByVal value As iVIBEcontrol.SensorClass())
            _sensor = value
        End Set
    End Property

    'Alarm levels
    Public Property Alarms() As AlarmsClass Implements iVIBEcontrol.Alarms
        Get
            Return _alarms
        End Get
        Set(ByVal value As AlarmsClass)
            _alarms = value
        End Set
    End Property
    Protected _alarms As New AlarmsClass


    Public Property statusCode() As Integer Implements iVIBEcontrol.statusCode
        Get
            Return _statusCode
        End Get
        Set(ByVal value As Integer)
            _statusCode = value
        End Set
    End Property
    Private _statusCode As Integer = 0


#End Region

#Region "sensor selection"
    Private _sensorSelected As Integer = 1
    Public Property sensorSelected() As Integer Implements iVIBEcontrol.sensorSelected
        Get
            Return _sensorSelected
        End Get
        Set(ByVal value As Integer)
            ' Only addresses 1 to 6 are accepted; other values and a repeat of the current value
            ' return without touching the register map.
            If value <= 0 Then Exit Property
            If value >= 7 Then Exit Property
            If value = _sensorSelected Then Exit Property
            _sensorSelected = value
            ' Every register with a nonzero page is moved to the selected sensor's page, so later
            ' reads and writes by name reach that sensor. Page 0 registers stay with the gateway.
            For Each r As RegMapClasses.RegClass In Reg
                If r.Page = 0 Then Continue For
                r.Page = sensorSelected
            Next
        End Set
    End Property
    'Sensors on a daisy chained network.
    Private _SensorsOnNetwork As New iVIBEcontrol.SensorOnNetworkClass
    Public Property SensorsOnNetwork() As iVIBEcontrol.SensorOnNetworkClass Implements iVIBEcontrol.SensorsOnNetwork
        Get
            Return _SensorsOnNetwork
        End Get
        Set(ByVal value As iVIBEcontrol.SensorOnNetworkClass)
            _SensorsOnNetwork = value
        End Set
    End Property
#Region " InitializeDut(ByVal Spi As AdisApi.AdisBase)"
    Public Sub initializeDUT(ByVal prodNumber As Integer, ByRef Spi As AdisApi.iSensorSpi) Implements iVIBEcontrol.initializeDUT
        Dim devID As UInt32 = DUT.ReadUnsigned(Reg("PROD_ID_16K"))
        Dim sensorBits As UInt32 = 0
        If devID <> prodNumber Then
            MsgBox("" _
            + "The selected device number, " & (prodNumber).ToString & ", does not match" + vbCrLf _
            + "the PROD_ID register value, " & devID.ToString & ", read from the device." + vbCrLf _
            + vbCrLf + "Cannot complete DUT initialization." + vbCrLf _
            + vbCrLf + "Please check your device selection.", MsgBoxStyle.Critical)
            Exit Sub
        End If
        ' SPI clock and stall cycles are set only after the product ID matches; a mismatch leaves
        ' the interface unchanged.
        Spi.SclkFrequency = 2000000
        Spi.StallCycles = 80


        ' The network list is rebuilt from SCRATCH_D, so earlier active flags are dropped first.
        SensorsOnNetwork.ClearAllToNotActive()

        sensorBits = DUT.ReadUnsigned(Reg("SCRATCH_D"))
        If sensorBits >= 1 Then
            ' Bits 1 to 6 of SCRATCH_D mark sensors 1 to 6; bit 0 is not used. For example, &H0A
            ' marks sensors 1 and 3.
            For s As Integer = 6 To 1 Step -1
                If (sensorBits And (2 ^ s)) > 0 Then
                    SensorsOnNetwork.setActive(s)
                    sensorSelected = s
                End If
            Next
        End If
        DUT.WriteUnsigned(Reg("GPO_CTRL"), 8)

        ' This loop runs upward, so the highest active sensor ends up selected. With no active
        ' sensor the previous selection stays.
        For i As Integer = 1 To 6
            If SensorsOnNetwork.IsActive(i) Then
                sensorSelected = i
            End If
        Next
    End Sub
#End Region

#Region "sensor add,remove,test"
    Public Sub SensorAdd(ByVal sID As Integer) Implements iVIBEcontrol.SensorAdd
        Dim FM As New FormMessage
        ' As for removal, the address is written before the command so the add applies to sID.
        DUT.WriteUnsigned(Reg("COMMAND_DATA_BUF"), sID)
        Threading.Thread.Sleep(1)
        DUT.WriteUnsigned(Reg("COMMAND_16K"), 1)
        FM.ShowMessage("Setting up sensor #" & sID.ToString & " on the " & " network.", 5)
        FM.Close()
        TestSensor(sID)
    End Sub

    ''' <summary>
    ''' The address is written before the command so the removal applies to sID.
    ''' </summary>
    Public Sub SensorRemovePreserveID(ByVal sID As Integer) Implements iVIBEcontrol.SensorRemovePreserveID
        Dim FM As New FormMessage
        DUT.WriteUnsigned(Reg("COMMAND_DATA_BUF"), sID)
        Threading.Thread.Sleep(1)
        DUT.WriteUnsigned(Reg("COMMAND_16K"), &H100S) 'remove a sensor.
        FM.ShowMessage("Sensor #" & sID.ToString & " removed from the network.", 1)
        FM.Close()
        SensorsOnNetwork.setNotActive(sID)
    End Sub

    Public Sub SensorEraseNetID(ByVal sID As Integer) Implements iVIBEcontrol.SensorEraseNetID
        Dim FM As New FormMessage
        DUT.WriteUnsigned(Reg("COMMAND_DATA_BUF"), sID)
        Threading.Thread.Sleep(1)
        DUT.WriteUnsigned(Reg("COMMAND_16K"), &H8000) 'erase the sensor network ID.
        FM.ShowMessage("Sensor #" & sID.ToString & " network ID erased", 1)
        FM.Close()
        SensorsOnNetwork.setNotActive(sID)
    End Sub
    ''' <summary>
    ''' Every active sensor is removed first, then each address 1 to 6 is probed, so the network
    ''' list is rebuilt from scratch.
    ''' </summary>
    Public Sub SensorDetectAll() Implements iVIBEcontrol.SensorDetectAll
        Dim sensor As Integer = 0
        Dim preferredSensor As Integer = sensorSelected

        ClearActiveSensors()
        'Step through all OBS address 1-6 & test for a sensor
        For sensor = 1 To 6
            'Set the on board sensor address
            DUT.WriteUnsigned(Reg("COMMAND_DATA_BUF"), sensor)
            Threading.Thread.Sleep(1)
            DUT.WriteUnsigned(Reg("COMMAND_16K"), 8192S)
            Dim FM As New FormMessage
            FM.ShowMessage("Looking for sensor #" & sensor.ToString & " on the " & " network.", 3)
            FM.Close()

            Threading.Thread.Sleep(1)

            TestSensor(sensor, False)
        Next

        'zero the onBoard sensor for future commands
        DUT.WriteUnsigned(Reg("COMMAND_16K"), 2S) 'give up writing to this sensor.
        ' Probing moves the selection, so the one from before the scan is restored.
        sensorSelected = preferredSensor
    End Sub

    Public Function TestSensor(ByVal sID As Integer, Optional ByVal showNoSensorMsg As Boolean = True) As Boolean Implements iVIBEcontrol.TestSensor
        Dim onBrdSensorStored As Integer = sensorSelected
        ' Selecting sID moves the paged registers, so the SENS_ID read below goes to that sensor.
        sensorSelected = sID
        Dim sensorID As Integer = DUT.ReadUnsigned(Reg("SENS_ID"))
        ' A sensor answers at its address with SENS_ID equal to &HAC00 plus its address, so sensor
        ' 3 must read &HAC03.
        Dim cmpID As UInt32 = &HAC00
        cmpID += sID
        If sensorID = cmpID Then
            TestSensor = True
            SensorsOnNetwork.setActive(sID)
        Else
            TestSensor = False
            SensorsOnNetwork.setNotActive(sID)
        End If

        ' With messages off, the selection is left at sID whether or not the sensor answered. Only
        ' the failing path with messages restores the earlier selection.
        If showNoSensorMsg = False Then Exit Function

        If TestSensor = True Then
            MsgBox("Sensor # ( " & sID.ToString & " ) was added to the network", MsgBoxStyle.Information)
            Return True
        Else
            MsgBox("Sensor # ( " & sID.ToString & " ) was NOT added to the network", MsgBoxStyle.Critical)
            sensorSelected = onBrdSensorStored
            Return False

        End If
    End Function

#End Region

    ''' <summary>
    ''' Each active sensor is selected before its removal so the command reaches its paged
    ''' registers. The selection from entry is restored afterward.
    ''' </summary>
    Public Sub ClearActiveSensors() Implements iVIBEcontrol.ClearActiveSensors
        Dim onBrdSensorStored As Integer = sensorSelected
        'Clear all boards back to inactive
        For indx As Integer = 1 To 6
            If SensorsOnNetwork.IsActive(indx) Then
                sensorSelected = indx
                SensorRemovePreserveID(indx)
            End If
        Next
        SensorsOnNetwork.ClearAllToNotActive()
        sensorSelected = onBrdSensorStored
    End Sub


#End Region

#Region " CapMode"
    Public Function AlarmStatusRead() As List(Of UInteger) Implements iVIBEcontrol.AlarmStatusRead
        Dim x_status As UInteger = 0
        Dim y_status As UInteger = 0
        Dim lst As New List(Of UInteger)

        x_status = DUT.ReadUnsigned(Reg("ALM_X_STAT"))
        Threading.Thread.Sleep(1)
        y_status = DUT.ReadUnsigned(Reg("ALM_Y_STAT"))

        ' Order is X status, then Y status.
        lst.Add(x_status)
        lst.Add(y_status)
        Return lst
    End Function
    Protected _recinfo As New iVIBEcontrol.RecInfoClass
    Public Property recInfo() As iVIBEcontrol.RecInfoClass Implements iVIBEcontrol.recInfo
        Get
            Return _recinfo
        End Get
        Set(ByVal value As iVIBEcontrol.RecInfoClass)
            _recinfo = value
        End Set
    End Property

    Public Sub RecInfo_Decode(ByVal Info1 As UInt32, ByVal Info2 As UInt32) Implements iVIBEcontrol.RecInfo_Decode
        ' to be overload
        Dim mask As Double = &HC000
        ' sample rate is bits 15-14 of Info1
        recInfo.sampleRateOpt = (Info1 And mask) / 2 ^ 14

        'Range is bits 11 10 of Info1
        mask = &HC00S ' mask = 3 << 10
        Dim amp As Double
        ' Range code is bits 11 and 10: 0 is 20 g, 1 is 10 g, 2 is 5 g, 3 is 1 g.
        amp = (Info1 And mask) / 2 ^ 10 ' to represent the possible amplitude values.
        If amp = 0 Then recInfo.RangeG = 20
        If amp = 1 Then recInfo.RangeG = 10
        If amp = 2 Then recInfo.RangeG = 5
        If amp = 3 Then recInfo.RangeG = 1
        mask = &HFS
        recInfo.AvgCnt = ((Info2 And mask) / 2 ^ 0) ' bits 3-0 have the number of averages
        'Process averages into alarm frequency and sample rate
        Dim rates As Single = 2560 * 4
        ' Fmax is 10240 divided by 2 to the averaging count; a count of 2 gives 2560.
        recInfo.Fmax = rates / 2 ^ recInfo.AvgCnt
    End Sub
    Public Function AlarmsReadAll() As AlarmsClass.LsbValuesArray() Implements iVIBEcontrol.AlarmsReadAll
        Dim aLsbs(3) As AlarmsClass.LsbValuesArray
        aLsbs(0) = New AlarmsClass.LsbValuesArray
        aLsbs(1) = New AlarmsClass.LsbValuesArray
        aLsbs(2) = New AlarmsClass.LsbValuesArray
        aLsbs(3) = New AlarmsClass.LsbValuesArray

        ' The sensor change must settle before the alarm reads; the 220 ms wait covers that.
        DUT.WriteUnsigned(Reg("COMMAND_DATA_BUF"), sensorSelected)
        Threading.Thread.Sleep(1)

        DUT.WriteUnsigned(Reg("COMMAND_16K"), &H800S) 'Change the sensor
        Threading.Thread.Sleep(220)

        For s As Integer = 0 To 3
            aLsbs(s) = AlarmsReadSRO(s)
        Next

        Return aLsbs
    End Function
    Public Function AlarmsReadSRO(ByVal SROpt As Integer) As AlarmsClass.LsbValuesArray Implements iVIBEcontrol.AlarmsReadSRO
        Dim alarmPointer As UInt32 = 0
        Dim pointerLSB As UInt32 = 0
        Dim aLsb As New AlarmsClass.LsbValuesArray

        'The 16k has 6 board addresses 1-6, does not have an vibration on board
        'copy, for each of the 6 on board indexes.  Multiple SRO are grouped
        'by onBoard Addr, shifted up 8 locations and masked with the LSB array indexes 1 - 6
        pointerLSB = 1
        Do
            ' Pointer is the sample rate option in the upper byte and the sensor address in the
            ' low byte. For example, option 2 for sensor 5 gives &H205.
            alarmPointer = (SROpt * 2 ^ 8) Or pointerLSB
            DUT.WriteUnsigned(Reg("ALM_PNTR"), alarmPointer) 'Alarm SRO option on board onBoard address  
            Threading.Thread.Sleep(1)
            DUT.WriteUnsigned(Reg("COMMAND_S"), &H4000S)  'Write to the alarm register
            Threading.Thread.Sleep(10)
            ' Values are stored at indexes 1 to 6 by sensor address; index 0 is not filled here.
            aLsb.frequencyLow(pointerLSB) = DUT.ReadUnsigned(Reg("ALM_F_LOW"))
            aLsb.frequencyHigh(pointerLSB) = DUT.ReadUnsigned(Reg("ALM_F_HIGH"))
            aLsb.X1(pointerLSB) = DUT.ReadUnsigned(Reg("ALM_X_MAG1"))
            aLsb.X2(pointerLSB) = DUT.ReadUnsigned(Reg("ALM_X_MAG2"))
            aLsb.Y1(pointerLSB) = DUT.ReadUnsigned(Reg("ALM_Y_MAG1"))
            aLsb.Y2(pointerLSB) = DUT.ReadUnsigned(Reg("ALM_Y_MAG2"))
            Threading.Thread.Sleep(1)
            DUT.WriteUnsigned(Reg("UPDT_FLAG"), 0S)
            pointerLSB += 1
        Loop Until pointerLSB > 6
        AlarmsReadSRO = aLsb
    End Function

    ''' <summary>
    ''' aLsbs must hold four entries (options 0 to 3), each with arrays reaching index 6. All 24
    ''' pointer slots are written before the flash, which uses the selected sensor.
    ''' </summary>
    Sub AlarmsWrite(ByVal aLsbs() As AlarmsClass.LsbValuesArray) Implements iVIBEcontrol.AlarmsWrite
        Dim pointer As UInt32 = 0
        Dim onBrd As Integer = 0
        Dim SRO As Integer = 0
        For SRO = 0 To 3
            For onBrd = 1 To 6
                pointer = (SRO * 2 ^ 8) Or onBrd
                DUT.WriteUnsigned(Reg("ALM_PNTR"), pointer)
                Threading.Thread.Sleep(1)
                DUT.WriteUnsigned(Reg("ALM_F_LOW"), aLsbs(SRO).frequencyLow(onBrd))
                DUT.WriteUnsigned(Reg("ALM_F_HIGH"), aLsbs(SRO).frequencyHigh(onBrd))
                DUT.WriteUnsigned(Reg("ALM_X_MAG1"), aLsbs(SRO).X1(onBrd))
                DUT.WriteUnsigned(Reg("ALM_X_MAG2"), aLsbs(SRO).X2(onBrd))
                DUT.WriteUnsigned(Reg("ALM_Y_MAG1"), aLsbs(SRO).Y1(onBrd))
                DUT.WriteUnsigned(Reg("ALM_Y_MAG2"), aLsbs(SRO).Y2(onBrd))
                DUT.WriteUnsigned(Reg("COMMAND_S"), 4096S)
                Threading.Thread.Sleep(1)
            Next
        Next

        ' gotta flash now
        DUT.WriteUnsigned(Reg("COMMAND_DATA_BUF"), sensorSelected)
        Threading.Thread.Sleep(1)
        DUT.WriteUnsigned(Reg("COMMAND_16K"), 1024S)   ' chnage sensors to write alarms
        Threading.Thread.Sleep(1)
        FlashSensor()
    End Sub


    Sub FlashSensor() Implements iVIBEcontrol.FlashSensor
        DUT.WriteUnsigned(Reg("COMMAND_DATA_BUF"), sensorSelected)
        Threading.Thread.Sleep(1)
        DUT.WriteUnsigned(Reg("COMMAND_S"), 4096S)    'flash the sensor
        Threading.Thread.Sleep(1)
        DUT.WriteUnsigned(Reg("COMMAND_16K"), (2))   'Clear the Flash Sensor(write_alarms)  command to the adis16000()
        Threading.Thread.Sleep(100)        'Need to delay 100 ms for flash write to finish

    End Sub
    Public Sub RecInfo_Read() Implements iVIBEcontrol.RecInfo_Read
        Dim Info1 As UInteger
        Dim Info2 As UInteger

        Info1 = DUT.ReadUnsigned(Reg("REC_INFO1"))
        Threading.Thread.Sleep(1)
        Info2 = DUT.ReadUnsigned(Reg("REC_INFO2"))

        RecInfo_Decode(Info1, Info2)
    End Sub

    ''' <summary>
    ''' readSelectedAxis reads an array of samples using the
    ''' SPI communication port.  Before calling readSelectedAxis,
    ''' the scan list should be setup for the desired samples
    ''' </summary>
    ''' <param name="reglist">reglist is a list of registers to be read.  Typically
    ''' it will be set X & Y registers from the selected device.</param>
    ''' <returns>the bits shifted into the SPI interface converted into EU
    ''' are returned in a array of doubles.</returns>
    ''' <remarks></remarks>
    Public Overridable Function readSelectedAxis(ByVal reglist As IEnumerable(Of RegMapClasses.RegClass), ByVal nSamples As UInt32) As Double() Implements iVIBEcontrol.readSelectedAxis
        Return DUT.ReadScaledValue(reglist, nSamples) 'read the DUT for vabs(t).

    End Function
    Public Sub RecordControl_Read() Implements iVIBEcontrol.RecordControl_Read
        ' Only the low two bits of REC_CTRL1 select the mode; other bits are ignored here.
        Select Case DUT.ReadUnsigned(Reg("REC_CTRL1")) And &H3S
            Case &H0S
                _recordMode = iVIBEcontrol.CapMode.manualFFT
            Case &H1S
                _recordMode = iVIBEcontrol.CapMode.AutomaticFFT
            Case &H2S
                _recordMode = iVIBEcontrol.CapMode.manualTimeDomain
            Case &H3S
                _recordMode = iVIBEcontrol.CapMode.realTimeDomain
        End Select
    End Sub

    Public Property RecordMode() As iVIBEcontrol.CapMode Implements iVIBEcontrol.RecordMode
        Get
            Return _recordMode
        End Get
        Set(ByVal value As iVIBEcontrol.CapMode)
            ' The cached mode is updated before the device write, so it changes even if the write
            ' throws.
            _recordMode = value
            Dim cntrl1 As Long
            ' Read-modify-write keeps bits 15 to 2 of REC_CTRL1 and replaces only the two mode
            ' bits.
            cntrl1 = DUT.ReadUnsigned(Reg("REC_CTRL1")) And &HFFFC 'Mask out the bits to be modifed
            ' Buffer width follows the mode: 256 for both FFT modes, 512 for manual time domain
            ' and 116 for real time. Later buffer reads and the scaling loop use this width.
            Select Case value
                Case iVIBEcontrol.CapMode.manualFFT
                    BufferWidth = 256
                    cntrl1 = cntrl1 Or &H0
                Case iVIBEcontrol.CapMode.AutomaticFFT
                    BufferWidth = 256
                    cntrl1 = cntrl1 Or &H1
                Case iVIBEcontrol.CapMode.manualTimeDomain
                    BufferWidth = 512
                    cntrl1 = cntrl1 Or &H2
                Case iVIBEcontrol.CapMode.realTimeDomain
                    BufferWidth = 116
                    cntrl1 = cntrl1 Or &H3
            End Select
            DUT.WriteUnsigned(Reg("REC_CTRL1"), cntrl1)
        End Set
    End Property
    Protected _recordMode As iVIBEcontrol.CapMode
    ''' <summary>
    ''' get or set the buffer width in samples
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property BufferWidth() As Integer Implements iVIBEcontrol.BufferWidth
        Get
            Return _bufferWidth
        End Get
        Set(ByVal value As Integer)
            _bufferWidth = value
        End Set
    End Property
    Protected _bufferWidth As Integer = 256


    Public Sub CheckUpDateInterval() Implements iVIBEcontrol.CheckUpDateInterval
        Dim Scale As Integer = DUT.ReadUnsigned(Reg("INTERVAL_SCL"))
        Dim SclMl As Single = 0
        Select Case Scale
            Case &H0S
                SclMl = 30.52 / 1000
            Case &H1S
                SclMl = 488 / 1000
            Case &H2S
                SclMl = 7812.5 / 1000
            Case &H3S
                SclMl = 1000
        End Select

        Dim updt As Integer = DUT.ReadUnsigned(Reg("UPDT_INTERVAL"))
        ' SclMl is milliseconds per count. Below 1952 ms the interval is rewritten to scale 1 with
        ' 4000 counts, which is 4000 times 0.488 ms, exactly 1952 ms. An INTERVAL_SCL above 3
        ' leaves SclMl at 0, so the rewrite always happens then.
        If SclMl * updt < 1952 Then
            'Set Scale to &H1S
            DUT.WriteUnsigned(Reg("INTERVAL_SCL"), &H1S)
            Threading.Thread.Sleep(1)
            'Set Interval to 4000
            DUT.WriteUnsigned(Reg("UPDT_INTERVAL"), 400 * 10)
            Threading.Thread.Sleep(1)
        End If
    End Sub
    Public Overridable Sub writeEscape() Implements iVIBEcontrol.writeEscape
        ' Written only in automatic FFT mode; other modes send nothing.
        If RecordMode = iVIBEcontrol.CapMode.AutomaticFFT Then
            DUT.WriteUnsigned(Reg("COMMAND_S"), &H320S)
        End If
    End Sub

    Public Function CancelOp() As Boolean Implements iVIBEcontrol.CancelOp
        userCancel = True
        ' Only real time and automatic FFT send a stop; other modes just set the cancel flag.
        If RecordMode = iVIBEcontrol.CapMode.realTimeDomain Then
            RealTimeStop()
            Return True
        End If
        'This on for the FFT modes
        If RecordMode = iVIBEcontrol.CapMode.AutomaticFFT Then
            Return AutomaticModeStopSelected()
        End If
        Return True
    End Function


    ''' <summary>
    ''' Stops only the currently selected sensor and clears its update flag.
    ''' </summary>
    Public Function AutomaticModeStopSelected() As Boolean Implements iVIBEcontrol.AutomaticModeStopSelected
        DUT.WriteUnsigned(Reg("COMMAND_S"), &H800S)
        DUT.WriteUnsigned(Reg("UPDT_FLAG"), 0S)
        Return True
    End Function

    Public Function AutomaticModeStopAll() As Boolean Implements iVIBEcontrol.AutomaticModeStopAll
        Dim RTN As Boolean = True
        Dim onBrdAddrStored As Integer = sensorSelected

        ' An exception stops the loop at the failing sensor, but the selection is still restored
        ' and False is returned.
        Try
            For s As Integer = 1 To 6
                If SensorsOnNetwork.IsActive(s) Then
                    sensorSelected = s
                    Threading.Thread.Sleep(1)
                    DUT.WriteUnsigned(Reg("COMMAND_S"), &H800S)
                    Threading.Thread.Sleep(1)
                    DUT.WriteUnsigned(Reg("UPDT_FLAG"), 0S)
                End If
            Next
        Catch ex As Exception ' exception probably due to the dut been pluged in.
            MsgBox(ex.Message, MsgBoxStyle.Exclamation)
            RTN = False
        End Try

        sensorSelected = onBrdAddrStored
        Return RTN
    End Function


#End Region

    ''' <summary>
    ''' Sensors 1 to 6 get 512 zeroed samples per axis, the largest buffer width, so scaling and
    ''' export can index any mode's width.
    ''' </summary>
    Public Overridable Sub AquireBufData() Implements iVIBEcontrol.AquireBufData
        For s As Integer = 1 To 6
            Sensor(s).dataX = New Double(511) {}
            Sensor(s).dataY = New Double(511) {}
        Next
        ' do an auto zero to read data
        DUT.WriteUnsigned(Reg("COMMAND_S"), &H800S)
        Threading.Thread.Sleep(1)

        'Enable the averaging
        DUT.WriteUnsigned(Reg("COMMAND_16K"), (2))
        Threading.Thread.Sleep(1)

        'PC get the data.
    End Sub

    'User can cancel while in waitForGPIO or waitForRealTimeData
#Region "Real time Mode operations"
    Public Sub RealTimeStop() Implements iVIBEcontrol.RealTimeStop
        'This routine is called whne the user clicks the Cancel button in Real Time mode
        'Real Time mode continues running for a full realtime 1/3sec buffer.  Only then is the flag changed

        waitForGPIO()
        userCancel = True
        DUT.WriteUnsigned(Reg("COMMAND_S"), &H800S)
    End Sub

    Public Function waitForCapture(Optional ByVal TwoLevels As Boolean = False) As Boolean Implements iVIBEcontrol.waitForCapture
        ' currently this is used only in automatic mode
        Dim RTN As Boolean = True
        RTN = waitForGPIO()
        If RTN = False Then
            Return False
        End If
        ReadScaledBufferData(sensorSelected)
        Return RTN
    End Function

    Public Function waitForNetCapture() As Boolean Implements iVIBEcontrol.waitForNetCapture
        Dim sID As Integer = 0
        Dim RTN As Boolean = True

        RTN = waitForGPIO()
        If RTN = False Then
            Threading.Thread.Sleep(1)
            Return False
        End If
        ' StatusRead fills the new-data flags the loop below checks; sensors without new data keep
        ' their old buffers.
        StatusRead()

        Dim OnBoardAddrStored As Integer = sensorSelected
        'Read data for each sensor
        For sID = 1 To 6
            'device connected
            If SensorsOnNetwork.hasNewData(sID) Then
                'device is connected to the network but the Self Clearing bit is not cleared yet
                sensorSelected = sID
                ReadScaledBufferData(sID)
            End If
        Next sID ' loop for all connected devices

        ' Reading each sensor changes the selection, so it is restored here.
        sensorSelected = OnBoardAddrStored
        Return RTN

    End Function

    Private Sub ReadScaledBufferData(ByVal sID As Integer)

        Dim RawData() As Double
        sensorSelected = sID


        ' FFT buffers are read as unsigned and the flag is set back to two's complement after both
        ' reads, whatever the mode.
        If RecordMode = iVIBEcontrol.CapMode.manualFFT Or RecordMode = iVIBEcontrol.CapMode.AutomaticFFT Then
            Reg.Item("X_BUF").IsTwosComp = False
            Reg.Item("Y_BUF").IsTwosComp = False
        End If

        ' The buffer pointer is reset to 0 before each axis so both reads start at the first
        ' sample.
        DUT.WriteUnsigned(Reg.Item("BUF_PNTR"), 0)
        Threading.Thread.Sleep(1)
        RawData = DUT.ReadScaledValue(Reg.Item("X_BUF"), BufferWidth)
        ' The array length follows what the read returned, not the earlier allocation.
        ReDim Sensor(sensorSelected).dataX(RawData.Length - 1)
        Array.Copy(RawData, Sensor(sensorSelected).dataX, RawData.Length)

        DUT.WriteUnsigned(Reg.Item("BUF_PNTR"), 0)
        Threading.Thread.Sleep(1)
        RawData = DUT.ReadScaledValue(Reg.Item("Y_BUF"), BufferWidth)
        ReDim Sensor(sensorSelected).dataY(RawData.Length - 1)
        Array.Copy(RawData, Sensor(sensorSelected).dataY, RawData.Length)


        scalePerRecInfo()

        Reg.Item("X_BUF").IsTwosComp = True
        Reg.Item("Y_BUF").IsTwosComp = True

    End Sub
    Public Function waitForRealTimeData() As Boolean Implements iVIBEcontrol.waitForRealTimeData
        Dim RTN As Boolean = waitForGPIO()

        ' Only the selected axis is read, 116 samples, even when the wait returned False. The
        ' other axis array must still hold at least BufferWidth entries for the scaling that
        ' follows.
        If axisSelected = iVIBEcontrol.axis.x Then
            Sensor(sensorSelected).dataX = DUT.ReadScaledValue(Reg("X_BUF"), 116)
        Else
            Sensor(sensorSelected).dataY = DUT.ReadScaledValue(Reg("Y_BUF"), 116)
        End If

        scalePerRecInfo()

        Return RTN

    End Function
    ''' <summary>
    ''' scalePerRecInfo() 
    ''' preconditions: Before calling this functIon the sensor data must be read into the 
    ''' sensor element and the recinfo1 register has been read for the associated rate 
    ''' and range
    ''' postconditions: the data read into the sensor element is scaled read from the device.
    ''' the buffered FFT data is twos complement and needs to be interpreted as a double real
    ''' and imaginary pair.
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub scalePerRecInfo() Implements iVIBEcontrol.scalePerRecInfo
        RecInfo_Read()
        Dim divisor As Double = 1
        ' Range code to divisor: 20 g gives 1, 10 g gives 2, 5 g gives 4, 1 g gives 20. FFT modes
        ' double it, so a 5 g FFT buffer is divided by 8.
        Select Case recInfo.RangeG
            Case 20
                divisor = 1
            Case 10
                divisor = 2
            Case 5
                divisor = 4
            Case 1
                divisor = 4 * 5
            Case Else
                MsgBox("unknown Rec_Info1 code")
        End Select
        If RecordMode = iVIBEcontrol.CapMode.manualFFT Or RecordMode = iVIBEcontrol.CapMode.AutomaticFFT Then
            divisor *= 2
        End If

        For i As Integer = 0 To BufferWidth - 1
            Sensor(sensorSelected).dataX(i) /= divisor
            Sensor(sensorSelected).dataY(i) /= divisor
        Next
    End Sub
    Public Sub RealTimeSamplingStart() Implements iVIBEcontrol.RealTimeSamplingStart
        'Set the recording mode to REC_CTRL1 = 3
        Dim cntrl1 As Long
        ' REC_CTRL1 is written directly, so RecordMode and BufferWidth are not changed here; set
        ' RecordMode to realTimeDomain first for a 116 sample width.
        cntrl1 = DUT.ReadUnsigned(Reg("REC_CTRL1")) And &HFFFC
        cntrl1 = cntrl1 Or &H3
        DUT.WriteUnsigned(Reg("REC_CTRL1"), cntrl1)

        'Write the START_SAMPLE command.
        DUT.WriteUnsigned(Reg("COMMAND_S"), &H800S)
        Threading.Thread.Sleep(1)

        'PC get the data.
        ' Enable averaging
        DUT.WriteUnsigned(Reg("COMMAND_16K"), 2)

    End Sub
    ''' <summary>
    ''' waitForDR either checks for a data ready gpio state or a pulse and data ready bit status.
    ''' This function looks for a pulse and data ready
    ''' </summary>
    ''' <returns>return True when data is ready and can be read, false when timeout</returns>
    ''' <remarks>
    ''' waitFroDR is a polling function that checks for data ready
    ''' It is checking for a low pulse on the data ready line by read the register after checking 
    ''' that the output has pulsed low from high, it reads back the com frame
    ''' the read returns successfully the cntrr is updated with the data from the dut.
    ''' each timeout error is counted as a pulse
    ''' </remarks>
    Public Function waitForDR() As Boolean Implements iVIBEcontrol.waitForDR
        ' SENS_ID is read only to wait on the data ready pulse; an exception from the read counts
        ' as a timeout and returns False.
        Dim RTN As Boolean
        Dim regL As New RegMapClasses.RegMapCollection
        RTN = True
        regL.Add(Reg("SENS_ID"))
        BFspi.DrPolarity = False    '    set low pulse is true.
        BFspi.DrActive = True

        Try
            DUT.ReadUnsigned(regL, 1)
        Catch ex As Exception
            RTN = False
            Threading.Thread.Sleep(1)
        End Try
        ' Data ready gating is switched off again on both the success and the timeout path.
        BFspi.DrActive = False
        Return RTN

    End Function
    ''' <summary>
    ''' WaitForGPIO
    ''' THis funciton waits for a particular gpio bit to go low and back high. it returns GpioBit_Out when
    ''' the bit is high again or false as soon as the userCancel property sets to True
    ''' </summary>
    ''' <returns>true, if the GpioBit_Out goes high, false, if the user hits cancel</returns>
    ''' <remarks></remarks>
    ''' 
    Public Function waitForGPIO() As Boolean Implements iVIBEcontrol.waitForGPIO
        Dim RTN As Boolean = True

        Dim gp As New AdisApi.Gpio(dConSdp, 0)
        gp.configOutput(2)
        Dim gpIO As New adisInterface.gpioBit(gp, 2)
        gpIO.configInput()

        Dim gotData As Boolean = False
        ' A cancel raised before this call is discarded here. After that, only a pin change or
        ' userCancel set from elsewhere ends the loops; there is no timeout.
        userCancel = False
        ' First phase waits out a high level, second waits for the pin to return high, so True
        ' means a full high-low-high sequence was seen.
        Do
            If userCancel = False Then gotData = gpIO.Read() 'wait while the GpioBit_Out is High
        Loop While gotData = True And userCancel = False
        Do While gotData = False And userCancel = False
            If userCancel = False Then gotData = gpIO.Read() 'wait for the GpioBit_Out to go High
        Loop

        RTN = gotData
        If userCancel = True Then
            RTN = False
        End If

        Return RTN

    End Function
    Public Function waitForGPIOSingle() As Boolean Implements iVIBEcontrol.waitForGPIOSingle

        Dim RTN As Boolean = True
        Dim gp As New AdisApi.Gpio(dConSdp, 0)
        gp.configOutput(2)
        Dim gpIO As New adisInterface.gpioBit(gp, 2)
        gpIO.configInput()

        Dim goodData As Boolean = False
        userCancel = False

        Do
            ' Only the high level is waited for; a pin already high returns at once, before the
            ' 170 ms delay.
            goodData = gpIO.Read() 'with gotData=True check that the GpioBit_Out is High
        Loop Until goodData = True Or userCancel = True

        Threading.Thread.Sleep(170) 'Give a long enough delay for the interrupt pulse to be cleared to avoid interrupt from this data both qeueuing up in form and in DUT the  (user clicks the run button a little to fast.

        RTN = goodData
        If userCancel = True Then
            RTN = False
        End If

        Return RTN

    End Function

    'User can cancel while in twoLevelWait
    Public Function waitForGPIO2LevelsX() As Boolean Implements iVIBEcontrol.waitForGPIO2LevelsX
        'this fucntion waits for a high to low to high on the gpio pin.
        Dim gp As New AdisApi.Gpio(dConSdp, 0)
        gp.configOutput(2)
        Dim gpIO As New adisInterface.gpioBit(gp, 2)
        gpIO.configInput()

        Dim gotData As Boolean = False
        userCancel = False
        'wait while the GpioBit_Out is High
        Do
            gotData = gpIO.Read()
        Loop While gotData = True And userCancel = False
        Do While gotData = False And userCancel = False
            ' this is a real wait while the GpioBit_Out pin is low.
            gotData = gpIO.Read()
        Loop

        ' Unlike waitForGPIO, a cancel does not force False; the last pin level read is returned.
        waitForGPIO2LevelsX = gotData
        'if it exits successfully the GpioBit_Out should be high
        'so return true.
    End Function

    ''' <summary>
    ''' StatusRead() is used to read the status register on the 16229.
    ''' The 16000 puts the status reg in bank 0. 
    ''' After reading the status register, it is read to determine which Sensors 
    ''' have new data.  If the bit can not be confirmed to be set, the previously saved
    ''' value can be assumed.  The new data bits are read into SensorsOnNetwork. The host software can test 
    ''' each bit to determine if there is new data
    ''' 
    ''' SO this means that it is not possible to set the bits without a data read
    ''' or data ready??
    '''      
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub StatusRead() Implements iVIBEcontrol.StatusRead
        Dim statusVal As Integer
        SensorsOnNetwork.ClearAllToNotNewData()
        ' Flags are cleared in SensorsOnNetwork first, so only sensors flagged in this read count
        ' as having new data.
        statusVal = DUT.ReadUnsigned(Reg("STATUS_16K"))
        ' write to the system to clear the flags associated with the data.
        DUT.WriteUnsigned(Reg("COMMAND_16K"), &H10S)
        Threading.Thread.Sleep(1)

        Dim cntrMask As Single = &H3F00S
        Dim mask As Long = statusVal And cntrMask

        'process shifts everything to the right
        For sID As Integer = 8 To 13
            If (mask And (2 ^ sID)) = (2 ^ sID) Then 'interrupt
                SensorsOnNetwork.setNewData(sID - 7)
            End If
        Next

    End Sub
#End Region

    Public Sub PeriodicModeSet(ByVal upDateSec As Integer) Implements iVIBEcontrol.PeriodicModeSet
        Dim sID As Integer = sensorSelected

        For i = 1 To 6
            If SensorsOnNetwork.IsActive(i) Then
                sensorSelected = i
                ' Setting the mode here also sets BufferWidth to 256 for later buffer reads.
                RecordMode = iVIBEcontrol.CapMode.AutomaticFFT

                ' Scale 3 is 1 s per count, so 300 s is written as 300.
                DUT.WriteUnsigned(Reg("UPDT_INTERVAL"), upDateSec)
                DUT.WriteUnsigned(Reg("INTERVAL_SCL"), &H3S)

                ' do an auto zero to set the mode
                DUT.WriteUnsigned(Reg("COMMAND_S"), &H800S)
            End If
        Next i


        ' The selection from before the loop is restored after every active sensor was changed.
        sensorSelected = sID
    End Sub

    Sub Trigger() Implements iVIBEcontrol.Trigger
        DUT.WriteUnsigned(Reg("COMMAND_16K"), 2S)
    End Sub

    Public Function GetCalDate() As Integer Implements iVIBEcontrol.GetCalDate
        Dim regs() As RegMapClasses.RegClass = {Reg("DAY_MONTH"), Reg("YEAR")}
        Dim upr As Integer
        Dim lwr As Integer
        Dim word() As UInteger = DUT.ReadUnsigned(regs)
        ' Each word is BCD; a bad digit in either returns -1. For example, &H1234 and &H5678 give
        ' 12345678.
        upr = bcd2dec(word(0))
        lwr = bcd2dec(word(1))
        If upr < 0 Or lwr < 0 Then
            Return -1
        End If
        lwr = upr * 10000 + lwr
        Return lwr
    End Function

    ''' <summary>
    ''' SampleRateGet gets the sample rate from the DUT.
    ''' </summary>
    ''' <param name="externalFrequency">when an external frequency is available it can
    ''' be used by passing the frequency in externalFrequency.</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overridable Function SampleRateGet(Optional ByVal externalFrequency As Double = 0) As Double Implements iVIBEcontrol.SampleRateGet
        Dim expoentOfTwo As Double
        Dim fsample As Double
        If externalFrequency > 0 Then
            fsample = externalFrequency
        Else
            ' The upper byte of SMPL_PRD is the exponent; a value of 2 gives 819.2 / 4 = 204.8 Hz.
            ' A positive externalFrequency skips the device read.
            expoentOfTwo = ((DUT.ReadUnsigned(Reg("SMPL_PRD")) And &HFF00) / (2 ^ 8))
            fsample = 819.2 / 2 ^ (expoentOfTwo)
        End If

        Return fsample
    End Function

    ''' <summary>
    ''' create a list of text formatted for .csv file
    ''' </summary>
    ''' <param name="delim">delim specifies a character to be used for the
    ''' separation character of the .csv file.</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetDataLogText(ByVal delim As String) As List(Of String) Implements iVIBEcontrol.GetDataLogText
        Dim dataBuf As New List(Of String)
        Dim num As UInt32
        Dim realTimeSamps As Integer = 0
        Dim sampnum As Integer = 0
        Dim axisValue As String

        ' Real time export writes 116 rows of the selected axis only, numbered from 1, with no
        ' header rows.
        If (RecordMode = iVIBEcontrol.CapMode.realTimeDomain) Then 'write the Circular buffer to file .csv file
            For s As Integer = 0 To 115
                If axisSelected = iVIBEcontrol.axis.x Then
                    axisValue = Sensor(sensorSelected).dataX(s).ToString
                Else
                    axisValue = Sensor(sensorSelected).dataY(s).ToString
                End If
                realTimeSamps = s + 1
                dataBuf.Add(realTimeSamps.ToString + delim + axisValue)
            Next
            Return dataBuf
        End If
        num = sensorSelected
        dataBuf.Add("Sensor #" + delim + num.ToString)

        num = DUT.ReadUnsigned(Reg("REC_INFO1"))    'processed value
        dataBuf.Add("REC_INFO1" + delim + num.ToString)
        num = DUT.ReadUnsigned(Reg("REC_INFO2"))    'processed value
        dataBuf.Add("REC_INFO2" + delim + num.ToString)

        ' The value is labelled DIAG_STAT in the export.
        num = DUT.ReadUnsigned(Reg("STATUS"))
        ' this register does self clear
        dataBuf.Add("DIAG_STAT" + delim + num.ToString)

        num = DUT.ReadUnsigned(Reg("ALM_X_STAT"))    'processed value
        dataBuf.Add("ALM_X_STAT" + delim + num.ToString)
        num = DUT.ReadUnsigned(Reg("ALM_Y_STAT"))    'processed value
        dataBuf.Add("ALM_Y_STAT" + delim + num.ToString)


        num = DUT.ReadUnsigned(Reg("ALM_X_PEAK"))    'processed value
        dataBuf.Add("ALM_X_PEAK" + delim + num.ToString)
        num = DUT.ReadUnsigned(Reg("ALM_Y_PEAK"))    'processed value
        dataBuf.Add("ALM_Y_PEAK" + delim + num.ToString)

        num = DUT.ReadUnsigned(Reg("ALM_X_FREQ"))    'processed value
        dataBuf.Add("ALM_X_FREQ" + delim + num.ToString)
        num = DUT.ReadUnsigned(Reg("ALM_Y_FREQ"))    'processed value
        dataBuf.Add("ALM_Y_FREQ" + delim + num.ToString)


        num = DUT.ReadUnsigned(Reg("TIME_STAMP_H"))
        dataBuf.Add("TIME_STAMP_H" + delim + num.ToString)
        num = DUT.ReadUnsigned(Reg("TIME_STAMP_L"))
        dataBuf.Add("TIME_STAMP_L" + delim + num.ToString)

        dataBuf.Add("Sample #" + delim + "X axis" + delim + "Y axis")

        ' Row count follows dataX; dataY must be at least as long.
        For s As Integer = 0 To Sensor(sensorSelected).dataX.Length - 1
            Dim datax As Double = Sensor(sensorSelected).dataX(s)
            Dim datay As Double = Sensor(sensorSelected).dataY(s)
            sampnum = s + 1
            dataBuf.Add(sampnum.ToString + delim + datax.ToString + delim + datay.ToString)
        Next
        Return dataBuf
    End Function


    Public Function GetRevision() As Double Implements iVIBEcontrol.GetRevision
        Dim tempD As Integer = bcd2dec(DUT.ReadUnsigned(Reg("REV")))
        If tempD < 0 Then Return -1
        ' REV is BCD with two decimal places, so &H0123 reads as 1.23.
        Return tempD / 100
    End Function
    Public Overridable Function ProductNumberGet() As Integer Implements iVIBEcontrol.ProductNumberGet
        Return DUT.ReadUnsigned(Reg("PROD_ID_16K"))
    End Function

    ''' <summary>
    ''' The register name, command word and wait come from the protected fields, so a derived class
    ''' can change all three.
    ''' </summary>
    Public Sub UpdateFlash() Implements iVIBEcontrol.UpdateFlash
        DUT.WriteUnsigned(Reg.Item(flashReg), flashWord)
        Threading.Thread.Sleep(flashDelay)
    End Sub

    Public Function ReadEndurance() As UInt32 Implements iVIBEcontrol.ReadEndurance
        Dim regs() As RegMapClasses.RegClass = {Reg("ENDURANCE_UPR"), Reg("ENDURANCE_LWR")}
        Dim words() As UInteger
        words = DUT.ReadUnsigned(regs)
        ' The upper word is shifted 16 bits; 1 and 5 give 65541.
        Return (words(0) << 16) Or words(1)
    End Function

    Public Overridable Sub SetupDataReady(ByVal dio As Integer, ByVal Enable As Boolean, ByVal Polarity As Boolean) Implements iVIBEcontrol.SetupDataReady
        DUT.WriteUnsigned(Reg("GPO"), 8S)
    End Sub

    Public Overridable Sub EnableExternalTrigger(ByVal enable As Boolean) Implements iVIBEcontrol.EnableExternalTrigger
        ' 16K has a dedicated GPIO pin no SPI control bit needed
    End Sub

    ''' <summary>
    ''' Write a reset command to the 16000
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub ResetDut() Implements iVIBEcontrol.ResetDut
        DUT.WriteUnsigned(Reg("COMMAND_16K"), 128)
    End Sub

    ''' <summary>
    ''' Writes the command specified in cmdKey.
    ''' receives id of connected sensor from the onBoardAddr REGISTER
    ''' </summary>
    ''' <param name="cmdKey">write the command specified by cmdKey</param>
    ''' <remarks></remarks>
    Public Sub writeCommand(ByVal cmdKey As String) Implements iVIBEcontrol.writeCommand
        Dim c As RegMapClasses.CommandClass = Nothing
        Try
            c = cmdCollection.Item(cmdKey)
            Dim r As RegMapClasses.RegClass = Reg.Item(c.RegLabel)

            DUT.WriteCommand(r, c)
            'After writing the command to the device, write the command register to select the sensor.
            DUT.WriteUnsigned(Reg("COMMAND_16K"), 2)
        Catch ex As Exception
            Dim msg As String = vbCrLf & "writeCommand (" & cmdKey & ") was not executed."
            MsgBox(ex.Message + msg, MsgBoxStyle.Critical)
        End Try
    End Sub

    Public Overridable Sub configGPIOdataReady() Implements iVIBEcontrol.configGPIOdataReady
    End Sub

    ''' <summary>
    '''  <param name="word">word is a UInteger in the format of bcd</param>
    ''' uneven digits, or digits greater than 9 will return -1
    ''' </summary>
    ''' <returns>returns a signed integer or -1 if the bcd value contains illegal digits</returns>
    ''' <remarks></remarks>
    Public Function bcd2dec(ByVal word As UInt32) As Integer
        ' Reads four nibbles, lowest first; bits above 15 are ignored. &H1234 gives 1234, and any
        ' nibble above 9 returns -1.
        Dim total As Integer = 0
        Dim TenRaised As UInt32 = 0
        Dim digit As Integer = 0
        For indx As UInt32 = 0 To 3
            digit = word And &HFUI
            If digit > 9 Then
                Return -1
            End If
            total += digit * 10 ^ TenRaised
            word = word >> 4
            TenRaised = TenRaised + 1UI
        Next
        Return total
    End Function
    ''' <summary>
    ''' converts a 14 bit integer into a word with the bcd representation
    ''' </summary>
    ''' <param name="dec">value less than 10000 and >=0 </param>
    ''' <returns>UInt16 containing the bcd  a byte and shifted into the bcd byte position </returns>
    ''' <remarks></remarks>
    Public Function dec2bcd(ByVal dec As Integer) As UInt16
        ' 1234 gives &H1234; inputs outside 0 to 9999 throw before any conversion.
        Dim total As UInt16 = 0
        Dim lastDigit As UInt16
        'checks for valid input.
        If dec < 0 Or dec > 9999 Then
            Throw New ArgumentException("Value passed to dec2bcd out of range. Valid range is 0<=dec<=9999")
        End If
        For indx As Integer = 0 To 3
            lastDigit = Convert.ToUInt16(dec Mod 10)
            total = total Or (lastDigit << (indx * 4))
            dec = dec \ 10
        Next
        Return total
    End Function
    ''' <summary>
    ''' Delay for ms milliseconds.
    ''' </summary>
    ''' <param name="ms">number of milliseconds to delay</param>
    ''' <remarks></remarks>
    Protected Sub Delay(ByVal ms As Integer)
        Threading.Thread.Sleep(ms)
    End Sub
End Class

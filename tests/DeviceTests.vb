''' <summary>
''' The device calls of adis16000control, made on the control that FormMain creates, against the
''' board of the tests.
''' </summary>
Public Class DeviceTests
    Implements IDisposable

    ''' <summary>
    ''' xUnit makes a new instance for each test and disposes it afterwards, so Finish disposes the
    ''' forms after every test.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        Finish()
    End Sub

    ''' <summary>
    ''' Start writes the test board, shows FormMain, whose Load builds DutControl, and connects.
    ''' initializeDUT then does what ButtonNetwork does before it opens FormNetwork.
    ''' </summary>
    Private Shared Function Connected() As iVIBEcontrol
        Dim ctl As iVIBEcontrol = Start(Board).DutControl
        ctl.initializeDUT(16000, Spi)
        Return ctl
    End Function

    <Fact>
    Public Sub InitializeDutTakesTheNetworkFromScratchD()
        Dim ctl As iVIBEcontrol = Connected()
        ' Sensor 3 answers SENS_ID, but SCRATCH_D lists only 1, 2 and 4, so the network comes from
        ' SCRATCH_D rather than from detection.
        Assert.Equal({True, True, False, True, False, False}, Enumerable.Range(1, 6).Select(Function(s) ctl.SensorsOnNetwork.IsActive(s)))
        Assert.Equal(4, ctl.sensorSelected)
        Assert.Equal(2000000UI, Spi.SclkFrequency)
        Assert.Equal(80UI, Spi.StallCycles)
        Assert.Equal(8UI, Read("GPO_CTRL"))
    End Sub

    <Fact>
    Public Sub InitializeDutRefusesAnotherProduct()
        ' Dialogs closes the message box from inside the modal loop that initializeDUT opens.
        ' SclkFrequency still at 0 shows that the SPI port was never configured.
        Dim ctl As iVIBEcontrol = Start(Board.Replace("reg 0 0x00 16000", "reg 0 0x00 16229")).DutControl
        Dim d As New Dialogs
        d.Answer().Run(Sub() ctl.initializeDUT(16000, Spi))
        Assert.Contains("the PROD_ID register value, 16229, read from the device.", d.Messages.Single())
        Assert.Equal(0UI, Spi.SclkFrequency)
        Assert.False(ctl.SensorsOnNetwork.IsActive(1))
    End Sub

    <Fact>
    Public Sub RecordModeSetsTheModeBitsAndTheBufferWidth()
        Dim ctl As iVIBEcontrol = Connected()
        ctl.RecordMode = iVIBEcontrol.CapMode.manualTimeDomain
        ' The board's REC_CTRL1 starts at 0x1234. Mode value 2 fills the two low bits to give
        ' 0x1236, and real time, value 3, gives 0x1237.
        Assert.Equal(&H1236UI, Read("REC_CTRL1"))
        Assert.Equal(512, ctl.BufferWidth)

        ctl.RealTimeSamplingStart()
        Assert.Equal(&H1237UI, Read("REC_CTRL1"))
        Assert.Equal(512, ctl.BufferWidth)
        ctl.RecordControl_Read()
        Assert.Equal(iVIBEcontrol.CapMode.realTimeDomain, ctl.RecordMode)
    End Sub

    <Fact>
    Public Sub NetCaptureReadsEachSensorWithNewDataScaledByItsRange()
        Dim ctl As iVIBEcontrol = Connected()
        ctl.RecordMode = iVIBEcontrol.CapMode.manualTimeDomain
        ctl.AquireBufData()
        ctl.Trigger()
        Assert.True(ctl.waitForNetCapture())
        Assert.Equal(&H10UI, Read("COMMAND_16K"))

        Assert.Equal(4, ctl.sensorSelected)
        ' Sensor 1's X buffer queues 100, 200, 0xFF9C and 0xFF38. These are read as two's
        ' complement and halved. The fifth sample wraps round to 50 because the board's queue
        ' cycles.
        Assert.Equal({50.0, 100, -50, -100, 50}, ctl.Sensor(1).dataX.Take(5))
        Assert.Equal({5.0, 10, -5, -10}, ctl.Sensor(1).dataY.Take(4))
        Assert.Equal(512, ctl.Sensor(1).dataX.Length)
        ' Sensor 2's single samples, 40 and 60, come out divided by 20, while sensor 1's were
        ' halved. The two sensors differ in REC_INFO1: 0x0400 for sensor 1 against 0x0C00 for
        ' sensor 2.
        Assert.Equal({2.0, 3}, {ctl.Sensor(2).dataX(511), ctl.Sensor(2).dataY(0)})
        ' Sensor 4 flagged no new data, so its samples stay zero.
        Assert.All(ctl.Sensor(4).dataX, Sub(v) Assert.Equal(0.0, v))

        ctl.sensorSelected = 1
        Dim log As List(Of String) = ctl.GetDataLogText(",")
        Assert.Equal({"Sensor #,1", "REC_INFO1,1024", "REC_INFO2,2"}, log.Take(3))
        Assert.Equal({"Sample #,X axis,Y axis", "1,50,5", "2,100,10", "3,-50,-5"}, log.Skip(12).Take(4))
        Assert.Equal(12 + 1 + 512, log.Count)
    End Sub

    <Fact>
    Public Sub FftCaptureReadsTheBufferUnsignedAndDoublesTheDivisor()
        Dim ctl As iVIBEcontrol = Connected()
        ctl.sensorSelected = 1
        ctl.RecordMode = iVIBEcontrol.CapMode.manualFFT
        ctl.AquireBufData()
        Assert.True(ctl.waitForCapture())
        ' In FFT mode the same samples are read unsigned, so 0xFF9C becomes 65436, and they are
        ' divided by 4 rather than 2.
        Assert.Equal({25.0, 50, 65436 / 4, 65336 / 4}, ctl.Sensor(1).dataX.Take(4))
        Assert.Equal(256, ctl.Sensor(1).dataX.Length)
        ' The capture left both queues at their first sample, so this read starts again at 100.
        ' The values come out signed and interleaved, X then Y for each sample.
        Assert.Equal({100.0, 10, 200, 20, -100, -10}, ctl.readSelectedAxis({Reg("X_BUF"), Reg("Y_BUF")}, 3))
    End Sub

    <Fact>
    Public Sub RealTimeDataReadsTheSelectedAxisOnly()
        Dim ctl As iVIBEcontrol = Connected()
        ctl.sensorSelected = 1
        ctl.RecordMode = iVIBEcontrol.CapMode.realTimeDomain
        ctl.AquireBufData()
        ctl.axisSelected = iVIBEcontrol.axis.y
        Assert.True(ctl.waitForRealTimeData())
        ' With y selected, only dataY is filled. The log then holds one numbered value per line
        ' and has no header.
        Assert.Equal(116, ctl.Sensor(1).dataY.Length)
        Assert.Equal(0.0, ctl.Sensor(1).dataX(0))

        Dim log As List(Of String) = ctl.GetDataLogText(";")
        Assert.Equal({"1;5", "2;10", "3;-5"}, log.Take(3))
        Assert.Equal(116, log.Count)
    End Sub

    <Fact>
    Public Sub WaitsSeeTheDataReadyPin()
        Dim ctl As iVIBEcontrol = Connected()
        ' The board's pin flips on every read, so each wait soon sees both levels. DrActive must
        ' end up off, or every later read would first wait on the pin.
        Assert.True(ctl.waitForGPIO())
        Assert.True(ctl.waitForGPIOSingle())
        Assert.True(ctl.waitForGPIO2LevelsX())
        Assert.True(ctl.waitForDR())
        Assert.False(ctl.BFspi.DrActive)
    End Sub

    <Fact>
    Public Sub StopsAndEscapeFollowTheRecordMode()
        Dim ctl As iVIBEcontrol = Connected()
        ctl.RecordMode = iVIBEcontrol.CapMode.manualFFT
        ' In manual FFT mode neither call writes COMMAND_S, yet CancelOp still sets userCancel.
        ctl.writeEscape()
        ctl.CancelOp()
        Assert.Equal(0UI, Read("COMMAND_S"))
        Assert.True(ctl.userCancel)

        ctl.RecordMode = iVIBEcontrol.CapMode.AutomaticFFT
        ctl.writeEscape()
        Assert.Equal(&H320UI, Read("COMMAND_S"))
        ctl.CancelOp()
        Assert.Equal(&H800UI, Read("COMMAND_S"))

        ctl.RecordMode = iVIBEcontrol.CapMode.realTimeDomain
        ctl.sensorSelected = 2
        ctl.RealTimeStop()
        Assert.Equal(&H800UI, Read("COMMAND_S"))
        Assert.True(ctl.userCancel)

        ' Stopping every sensor must hand the selection back at 2, its value from before the call.
        Assert.True(ctl.AutomaticModeStopAll())
        Assert.Equal(2, ctl.sensorSelected)
        ctl.sensorSelected = 1
        Assert.Equal(&H800UI, Read("COMMAND_S"))
    End Sub

    <Fact>
    Public Sub AlarmsWrittenAreReadBack()
        Dim ctl As iVIBEcontrol = Connected()
        ' Each value encodes option, sensor and field as 1000 × option + 10 × sensor + 1 to 6. A
        ' value that lands in the wrong slot therefore fails the comparison.
        Dim written(3) As AlarmsClass.LsbValuesArray
        For sro As Integer = 0 To 3
            written(sro) = New AlarmsClass.LsbValuesArray
            For s As UInteger = 1 To 6
                Dim v As UInteger = CUInt(sro * 1000 + s * 10)
                written(sro).frequencyLow(s) = v + 1UI
                written(sro).frequencyHigh(s) = v + 2UI
                written(sro).X1(s) = v + 3UI
                written(sro).X2(s) = v + 4UI
                written(sro).Y1(s) = v + 5UI
                written(sro).Y2(s) = v + 6UI
            Next
        Next
        ' The board banks addresses 0x3E to 0x48 by the value at 0x3C. This checks that each
        ' option's values land in their own bank rather than overwriting one another.
        ctl.AlarmsWrite(written)
        Dim read() As AlarmsClass.LsbValuesArray = ctl.AlarmsReadAll()
        For sro As Integer = 0 To 3
            Assert.Equal(written(sro).frequencyLow, read(sro).frequencyLow)
            Assert.Equal(written(sro).frequencyHigh, read(sro).frequencyHigh)
            Assert.Equal(written(sro).X1, read(sro).X1)
            Assert.Equal(written(sro).X2, read(sro).X2)
            Assert.Equal(written(sro).Y1, read(sro).Y1)
            Assert.Equal(written(sro).Y2, read(sro).Y2)
        Next
        Assert.Equal({5UI, 10UI}, ctl.AlarmStatusRead())
    End Sub

    <Fact>
    Public Sub RecInfoDecodeSplitsTheRecordInfo()
        Dim ctl As iVIBEcontrol = Connected()
        ctl.RecInfo_Decode(&H4800UI, 3UI)
        Assert.Equal({1.0, 5, 3, 1280}, {ctl.recInfo.sampleRateOpt, ctl.recInfo.RangeG, ctl.recInfo.AvgCnt, ctl.recInfo.Fmax})
        ctl.RecInfo_Decode(&HCC00UI, 0UI)
        Assert.Equal({3.0, 1, 0, 10240}, {ctl.recInfo.sampleRateOpt, ctl.recInfo.RangeG, ctl.recInfo.AvgCnt, ctl.recInfo.Fmax})
        ctl.sensorSelected = 1
        ctl.RecInfo_Read()
        Assert.Equal({0.0, 10, 2, 2560}, {ctl.recInfo.sampleRateOpt, ctl.recInfo.RangeG, ctl.recInfo.AvgCnt, ctl.recInfo.Fmax})
    End Sub

    <Fact>
    Public Sub DeviceInfoComesFromItsRegisters()
        Dim ctl As iVIBEcontrol = Connected()
        Assert.Equal(16000, ctl.ProductNumberGet())
        ' The BCD words 0x0123, 0x1215 and 0x2016 give 1.23 and 12152016. A nonzero external
        ' frequency is returned as given.
        Assert.Equal(1.23, ctl.GetRevision())
        Assert.Equal(12152016, ctl.GetCalDate())
        Assert.Equal(65541UI, ctl.ReadEndurance())
        Assert.Equal(204.8, ctl.SampleRateGet())
        Assert.Equal(1000.0, ctl.SampleRateGet(1000))

        ' 0xA is not a decimal digit and 0xF1 is not valid BCD, so both conversions return -1.
        Dut.WriteUnsigned(Reg("YEAR"), &H20A6UI)
        Dut.WriteUnsigned(Reg("REV"), &HF1UI)
        Assert.Equal(-1, ctl.GetCalDate())
        Assert.Equal(-1.0, ctl.GetRevision())
    End Sub

    <Fact>
    Public Sub UpdateIntervalIsReadCheckedAndSet()
        Dim ctl As iVIBEcontrol = Connected()
        ' Compared to 10 decimal places. The call also stores its result in upDateIntervalSec.
        Assert.Equal(0.0488, ctl.UpdateIntervalRead(), 10)
        Assert.Equal(0.0488, ctl.upDateIntervalSec, 10)

        ' The board's starting pair is replaced by 1 and 4000. The 3 and 2 written afterwards are
        ' left as they are.
        ctl.CheckUpDateInterval()
        Assert.Equal({1UI, 4000UI}, {Read("INTERVAL_SCL"), Read("UPDT_INTERVAL")})
        Dut.WriteUnsigned(Reg("INTERVAL_SCL"), 3UI)
        Dut.WriteUnsigned(Reg("UPDT_INTERVAL"), 2UI)
        ctl.CheckUpDateInterval()
        Assert.Equal({3UI, 2UI}, {Read("INTERVAL_SCL"), Read("UPDT_INTERVAL")})

        ' Written to each listed sensor, 1, 2 and 4, with interval scale 3 and mode bits 1
        ' (AutomaticFFT). The selection comes back to 4.
        ctl.PeriodicModeSet(300)
        Assert.Equal(4, ctl.sensorSelected)
        For Each s As Integer In {1, 2, 4}
            ctl.sensorSelected = s
            Assert.Equal({300UI, 3UI, 1UI}, {Read("UPDT_INTERVAL"), Read("INTERVAL_SCL"), Read("REC_CTRL1") And 3UI})
        Next
    End Sub

    <Fact>
    Public Sub MaintenanceCommandsWriteTheirRegisters()
        Dim ctl As iVIBEcontrol = Connected()
        ' Each command writes its value from the command list to COMMAND_16K: 8 for the flash
        ' update and 128 for the reset.
        ctl.UpdateFlash()
        Assert.Equal(8UI, Read("COMMAND_16K"))
        ctl.ResetDut()
        Assert.Equal(128UI, Read("COMMAND_16K"))
        ctl.SetupDataReady(2, True, False)
        Assert.Equal(8UI, Read("GPO"))

        ctl.writeCommand("START_SAMPLE")
        Assert.Equal({&H800UI, 2UI}, {Read("COMMAND_S"), Read("COMMAND_16K")})
        Dim d As New Dialogs
        ' An unknown command key shows a message instead of throwing.
        d.Answer().Run(Sub() ctl.writeCommand("NO_SUCH"))
        Assert.EndsWith("writeCommand (NO_SUCH) was not executed.", d.Messages.Single())
    End Sub

    <Fact>
    Public Sub BcdConvertsFourDigits()
        ' The BCD helpers touch no device, so a control built on Nothing is enough.
        Dim ctl As New adis16000control(Nothing, Nothing, Nothing, Nothing, Nothing)
        Assert.Equal(1234, ctl.bcd2dec(&H1234UI))
        Assert.Equal(-1, ctl.bcd2dec(&H12A4UI))
        Assert.Equal(&H907US, ctl.dec2bcd(907))
        Assert.Throws(Of ArgumentException)(Function() ctl.dec2bcd(10000))
    End Sub
End Class

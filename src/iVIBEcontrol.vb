''' <summary>
''' The calls that the forms make on a vibration device, whatever device class answers them.
''' </summary>
Public Interface iVIBEcontrol

    ''' <summary>
    ''' Chooses the axis that a real-time read fills; tests expect only the selected sensor's Y data
    ''' to be filled when y is selected.
    ''' </summary>
    Enum axis
        x
        y
        z
    End Enum

    ''' <summary>Capture modes in the order of REC_CTRL1's two mode bits.</summary>
    Enum CapMode
        ''' <summary>
        ''' Each member's value, 0 to 3, goes into REC_CTRL1's two low bits, so reordering the
        ''' members changes what is written. Tests expect manualTimeDomain to turn 0x1234 into
        ''' 0x1236, and realTimeDomain to turn it into 0x1237.
        ''' </summary>
        manualFFT
        AutomaticFFT
        manualTimeDomain
        realTimeDomain
    End Enum

    ''' <summary>The last capture of one sensor, per axis.</summary>
    Class SensorClass
        ''' <summary>
        ''' Indexed by sample. Tests expect 512 samples per axis after a manual time-domain capture
        ''' and 256 after an FFT capture.
        ''' </summary>
        Public dataX() As Double
        Public dataY() As Double
    End Class

    ''' <summary>REC_INFO1 and REC_INFO2 as RecInfo_Decode reads them.</summary>
    Class RecInfoClass
        ''' <summary>
        ''' Tests fix the decoding. Info1 0x4800 with Info2 3 gives option 1, RangeG 5, AvgCnt 3 and
        ''' Fmax 1280. Info1 0xCC00 with Info2 0 gives option 3, RangeG 1, AvgCnt 0 and Fmax 10240.
        ''' </summary>
        Public sampleRateOpt As Integer
        Public RangeG As Integer
        Public AvgCnt As Integer
        Public Fmax As Double
    End Class

    ''' <summary>Active and new-data flags of sensors 1 to 6.</summary>
    Class SensorOnNetworkClass
        ''' <summary>
        ''' An upper bound of 6 gives indexes 0 to 6, so sensor IDs 1 to 6 index directly. An ID
        ''' outside 0 to 6 throws IndexOutOfRangeException in every member.
        ''' </summary>
        Private active(6) As Boolean
        Private newData(6) As Boolean

        Public Function IsActive(ByVal sID As Integer) As Boolean
            Return active(sID)
        End Function
        Public Sub setActive(ByVal sID As Integer)
            active(sID) = True
        End Sub
        Public Sub setNotActive(ByVal sID As Integer)
            active(sID) = False
        End Sub
        Public Sub ClearAllToNotActive()
            Array.Clear(active, 0, active.Length)
        End Sub
        Public Function hasNewData(ByVal sID As Integer) As Boolean
            Return newData(sID)
        End Function
        Public Sub setNewData(ByVal sID As Integer)
            newData(sID) = True
        End Sub
        Public Sub ClearAllToNotNewData()
            Array.Clear(newData, 0, newData.Length)
        End Sub
    End Class

    Class AlarmStatusClass
    End Class

    Property cmdCollection() As RegMapClasses.CommandCollection
    Property Reg() As RegMapClasses.RegMapCollection
    Property DUT() As adisInterface.IDutInterface
    Property dConSdp() As AdisApi.AdisBase
    Property BFspi() As AdisApi.iSensorSpi
    Property AutoModeOne() As Boolean
    Property userCancel() As Boolean
    Property upDateIntervalSec() As Double
    Property axisSelected() As axis
    Property Sensor() As SensorClass()
    Property Alarms() As AlarmsClass
    Property statusCode() As Integer
    ''' <summary>
    ''' On the test board, which lists sensors 1, 2 and 4, initializeDUT leaves this at 4.
    ''' PeriodicModeSet and AutomaticModeStopAll hand it back at its value from before the call.
    ''' </summary>
    Property sensorSelected() As Integer
    Property SensorsOnNetwork() As SensorOnNetworkClass
    Property recInfo() As RecInfoClass
    Property RecordMode() As CapMode
    Property BufferWidth() As Integer

    Function UpdateIntervalRead() As Double
    ''' <summary>
    ''' If PROD_ID differs from prodNumber, it shows a message and leaves the SPI port and the
    ''' network untouched. On a match, tests expect a 2 MHz clock, 80 stall cycles and the active
    ''' sensors taken from SCRATCH_D.
    ''' </summary>
    Sub initializeDUT(ByVal prodNumber As Integer, ByRef Spi As AdisApi.iSensorSpi)
    Sub SensorAdd(ByVal sID As Integer)
    Sub SensorRemovePreserveID(ByVal sID As Integer)
    Sub SensorEraseNetID(ByVal sID As Integer)
    Sub SensorDetectAll()
    Function TestSensor(ByVal sID As Integer, Optional ByVal showNoSensorMsg As Boolean = True) As Boolean
    Sub ClearActiveSensors()
    Function AlarmStatusRead() As List(Of UInteger)
    Sub RecInfo_Decode(ByVal Info1 As UInt32, ByVal Info2 As UInt32)
    Function AlarmsReadAll() As AlarmsClass.LsbValuesArray()
    Function AlarmsReadSRO(ByVal SROpt As Integer) As AlarmsClass.LsbValuesArray
    Sub AlarmsWrite(ByVal aLsbs() As AlarmsClass.LsbValuesArray)
    Sub FlashSensor()
    Sub RecInfo_Read()
    Function readSelectedAxis(ByVal reglist As IEnumerable(Of RegMapClasses.RegClass), ByVal nSamples As UInt32) As Double()
    Sub RecordControl_Read()
    Sub CheckUpDateInterval()
    Sub writeEscape()
    Function CancelOp() As Boolean
    Function AutomaticModeStopSelected() As Boolean
    Function AutomaticModeStopAll() As Boolean
    Sub AquireBufData()
    Sub RealTimeStop()
    Function waitForCapture(Optional ByVal TwoLevels As Boolean = False) As Boolean
    Function waitForNetCapture() As Boolean
    Function waitForRealTimeData() As Boolean
    Sub scalePerRecInfo()
    Sub RealTimeSamplingStart()
    Function waitForDR() As Boolean
    Function waitForGPIO() As Boolean
    Function waitForGPIOSingle() As Boolean
    Function waitForGPIO2LevelsX() As Boolean
    Sub StatusRead()
    Sub PeriodicModeSet(ByVal upDateSec As Integer)
    Sub Trigger()
    ''' <summary>
    ''' The date is read as BCD. A nibble above 9 makes it return -1 rather than throw, as
    ''' GetRevision also does.
    ''' </summary>
    Function GetCalDate() As Integer
    Function SampleRateGet(Optional ByVal externalFrequency As Double = 0) As Double
    Function GetDataLogText(ByVal delim As String) As List(Of String)
    Function GetRevision() As Double
    Function ProductNumberGet() As Integer
    Sub UpdateFlash()
    ''' <summary>
    ''' Built from two 16-bit words. Tests expect words of 5 and 1 to give 65541, which is 1 × 65536
    ''' + 5.
    ''' </summary>
    Function ReadEndurance() As UInt32
    Sub SetupDataReady(ByVal dio As Integer, ByVal Enable As Boolean, ByVal Polarity As Boolean)
    Sub EnableExternalTrigger(ByVal enable As Boolean)
    Sub ResetDut()
    ''' <summary>
    ''' An unknown key shows a message ending "writeCommand (KEY) was not executed." instead of
    ''' throwing.
    ''' </summary>
    Sub writeCommand(ByVal cmdKey As String)
    Sub configGPIOdataReady()

End Interface

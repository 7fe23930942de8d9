''' <summary>
''' The board, its SPI port and device, the register map and the connection status that the forms
''' share. FormMain creates them.
''' </summary>
Module GlobalDeclarations
    Public Sdp As AdisApi.AdisBase
    Public Spi As AdisApi.iSensorSpi
    Public Dut As adisInterface.IDutInterface
    Public Reg As RegMapClasses.RegMapCollection
    Public connectStatus As gUtilities.StatusClass
    Public progUt As gUtilities
End Module

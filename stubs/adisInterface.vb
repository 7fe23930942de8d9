' Stand-in for the adisInterface library, which can't be had here: the device interface that the
' program reads and writes registers through, one implementation of it over the board stand-in
' (AdisApi.vb), and a GPIO bit.
Imports RegMapClasses

Namespace adisInterface

    Public Interface IDutInterface
        Function ReadUnsigned(ByVal reg As RegClass) As UInt32
        Function ReadUnsigned(ByVal regs As IEnumerable(Of RegClass), Optional ByVal numCaptures As UInt32 = 1) As UInt32()
        Sub WriteUnsigned(ByVal reg As RegClass, ByVal value As UInt32)
        Function ReadScaledValue(ByVal reg As RegClass, ByVal numSamples As Integer) As Double()
        Function ReadScaledValue(ByVal regs As IEnumerable(Of RegClass), ByVal numSamples As UInt32) As Double()
        Sub WriteCommand(ByVal reg As RegClass, ByVal cmd As CommandClass)
    End Interface

    Public Class gpioBit
        Private ReadOnly port As AdisApi.Gpio

        Public Sub New(ByVal port As AdisApi.Gpio, ByVal pin As Integer)
            Me.port = port
        End Sub

        ' The stand-in's pins need no direction.
        Public Sub configInput()
        End Sub

        ''' <summary>Reads the board's data-ready pin.</summary>
        Public Function Read() As Boolean
            Return port.Board.ReadDataReady()
        End Function
    End Class

End Namespace

Namespace adisInterface.EVALADIS_SDP

    ''' <summary>
    ''' Reads and writes 16-bit registers at their page and address through the SPI port of the
    ''' board.
    ''' </summary>
    Public Class SpiDut
        Implements IDutInterface
        Private ReadOnly spi As AdisApi.iSensorSpi

        Public Sub New(ByVal spi As AdisApi.iSensorSpi)
            Me.spi = spi
        End Sub

        Public Function ReadUnsigned(ByVal reg As RegClass) As UInt32 Implements IDutInterface.ReadUnsigned
            If spi.DrActive Then
                Do Until spi.Board.ReadDataReady() = spi.DrPolarity
                Loop
            End If
            Return spi.Board.ReadRegister(reg.Page, reg.Address)
        End Function

        ''' <summary>Reads every register of regs in turn, numCaptures times over.</summary>
        Public Function ReadUnsigned(ByVal regs As IEnumerable(Of RegClass), Optional ByVal numCaptures As UInt32 = 1) As UInt32() Implements IDutInterface.ReadUnsigned
            Dim values As New List(Of UInt32)
            For i As UInt32 = 1 To numCaptures
                For Each r As RegClass In regs
                    values.Add(ReadUnsigned(r))
                Next
            Next
            Return values.ToArray()
        End Function

        Public Sub WriteUnsigned(ByVal reg As RegClass, ByVal value As UInt32) Implements IDutInterface.WriteUnsigned
            spi.Board.WriteRegister(reg.Page, reg.Address, value)
        End Sub

        Public Function ReadScaledValue(ByVal reg As RegClass, ByVal numSamples As Integer) As Double() Implements IDutInterface.ReadScaledValue
            Return ReadScaledValue({reg}, numSamples)
        End Function

        ''' <summary>
        ''' Reads numSamples of each register, as two's complement where IsTwosComp, times the
        ''' register's scale.
        ''' </summary>
        Public Function ReadScaledValue(ByVal regs As IEnumerable(Of RegClass), ByVal numSamples As UInt32) As Double() Implements IDutInterface.ReadScaledValue
            Dim values As New List(Of Double)
            For i As UInt32 = 1 To numSamples
                For Each r As RegClass In regs
                    Dim raw As Double = ReadUnsigned(r)
                    If r.IsTwosComp AndAlso raw >= &H8000 Then raw -= &H10000
                    values.Add(raw * r.Scale)
                Next
            Next
            Return values.ToArray()
        End Function

        ''' <summary>Writes the command's value to its register and waits the command's delay.</summary>
        Public Sub WriteCommand(ByVal reg As RegClass, ByVal cmd As CommandClass) Implements IDutInterface.WriteCommand
            WriteUnsigned(reg, cmd.Value)
            Threading.Thread.Sleep(cmd.Delay)
        End Sub
    End Class

End Namespace

' Stand-in for the AdisApi library and the EVAL-ADIS USB board with its ADIS16000 gateway and
' sensors, which can't be had here. What is on the board comes from the text file that the
' environment variable EVAL_ADIS_BOARD names (see board.txt); without that file, connecting fails
' as it does with no board plugged in. Writes are kept, successive reads of a buffer register walk
' its sample list, and the data-ready pin changes level on each read.
Imports System.IO

Namespace AdisApi

    Public Class AdisVersion
        Public CompileDate As String
        Public CompileTime As String
        Public AdisMajorRev As Integer
        Public AdisMinorRev As Integer
        Public AdisBuildRev As Integer
    End Class

    Public Class AdisBase
        Private connected As Boolean
        Private version As AdisVersion
        Private userGuid As Guid
        ' Keyed by page and address, and by the bank pointer's value for banked addresses.
        Private registers As Dictionary(Of Long, UInt32)
        Private buffers As Dictionary(Of Long, Queue(Of UInt32))
        Private bankPointer As UInt32
        Private bankedAddresses As List(Of UInt32)
        Private dataReady As Boolean

        Public Sub ConnectWithDialog(ByVal baseAddress As Long, ByVal options As Long)
            Dim boardFile As String = Environment.GetEnvironmentVariable("EVAL_ADIS_BOARD")
            connected = False
            If String.IsNullOrEmpty(boardFile) OrElse Not File.Exists(boardFile) Then
                Throw New IOException("No EVAL-ADIS board found.")
            End If
            registers = New Dictionary(Of Long, UInt32)
            buffers = New Dictionary(Of Long, Queue(Of UInt32))
            bankedAddresses = New List(Of UInt32)
            ' Lines: version MAJOR MINOR BUILD DATE TIME, guid GUID, reg PAGE ADDRESS VALUE,
            ' buf PAGE ADDRESS SAMPLE..., bank POINTER ADDRESS...; "#" starts a comment.
            For Each line As String In File.ReadAllLines(boardFile)
                Dim f() As String = line.Split("#"c)(0).Split(New Char() {" "c, ControlChars.Tab}, StringSplitOptions.RemoveEmptyEntries)
                If f.Length = 0 Then Continue For
                Select Case f(0)
                    Case "version"
                        version = New AdisVersion With {.AdisMajorRev = CInt(f(1)), .AdisMinorRev = CInt(f(2)), .AdisBuildRev = CInt(f(3)),
                            .CompileDate = String.Join(" ", f, 4, f.Length - 5), .CompileTime = f(f.Length - 1)}
                    Case "guid"
                        userGuid = New Guid(f(1))
                    Case "reg"
                        registers(Key(CInt(f(1)), Number(f(2)))) = Number(f(3))
                    Case "buf"
                        buffers(Key(CInt(f(1)), Number(f(2)))) = New Queue(Of UInt32)(f.Skip(3).Select(AddressOf Number))
                    Case "bank"
                        bankPointer = Number(f(1))
                        bankedAddresses.AddRange(f.Skip(2).Select(AddressOf Number))
                End Select
            Next
            connected = True
        End Sub

        Public Sub Disconnect()
            connected = False
        End Sub

        Public Sub ProgramSDRAM(ByVal fileName As String, ByVal startFirmware As Boolean)
            CheckConnected()
            If Not File.Exists(fileName) OrElse New FileInfo(fileName).Length = 0 Then
                Throw New IOException("No firmware in " & fileName)
            End If
        End Sub

        Public Sub FlashLed()
            CheckConnected()
        End Sub

        Public Function GetVersion() As AdisVersion
            CheckConnected()
            Return version
        End Function

        Public Function GetUserGuid() As Guid
            CheckConnected()
            Return userGuid
        End Function

        Friend Function ReadRegister(ByVal page As Integer, ByVal address As UInt32) As UInt32
            CheckConnected()
            Dim samples As Queue(Of UInt32) = Nothing
            If buffers.TryGetValue(Key(page, address), samples) Then
                samples.Enqueue(samples.Peek())
                Return samples.Dequeue()
            End If
            Dim value As UInt32 = 0
            registers.TryGetValue(Key(page, address), value)
            Return value
        End Function

        Friend Sub WriteRegister(ByVal page As Integer, ByVal address As UInt32, ByVal value As UInt32)
            CheckConnected()
            registers(Key(page, address)) = value And &HFFFFUI
        End Sub

        Friend Function ReadDataReady() As Boolean
            CheckConnected()
            dataReady = Not dataReady
            Return Not dataReady
        End Function

        Private Function Key(ByVal page As Integer, ByVal address As UInt32) As Long
            Dim k As Long = (CLng(page) << 16) Or address
            If bankedAddresses.Contains(address) Then
                Dim pointer As UInt32 = 0
                registers.TryGetValue((CLng(page) << 16) Or bankPointer, pointer)
                k = k Or (CLng(pointer) << 32)
            End If
            Return k
        End Function

        Private Shared Function Number(ByVal text As String) As UInt32
            If text.StartsWith("0x") Then Return Convert.ToUInt32(text.Substring(2), 16)
            Return UInt32.Parse(text)
        End Function

        Private Sub CheckConnected()
            If Not connected Then Throw New InvalidOperationException("The EVAL-ADIS board is not connected.")
        End Sub
    End Class

    Public Class iSensorSpi
        Friend ReadOnly Board As AdisBase
        Public Property SclkFrequency As UInt32
        Public Property StallCycles As UInt32
        ' While DrActive, each read waits for the data-ready pin to show DrPolarity.
        Public Property DrActive As Boolean
        Public Property DrPolarity As Boolean

        Public Sub New(Optional ByVal board As AdisBase = Nothing)
            Me.Board = board
        End Sub
    End Class

    Public Class Gpio
        Friend ReadOnly Board As AdisBase

        Public Sub New(ByVal board As AdisBase, ByVal port As Integer)
            Me.Board = board
        End Sub

        ' The stand-in's pins need no direction.
        Public Sub configOutput(ByVal pin As Integer)
        End Sub
    End Class

End Namespace

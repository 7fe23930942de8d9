Imports System.IO
Imports System.Reflection

''' <summary>
''' Starts the program on a board file made for the tests, and answers the dialogs that its clicks
''' open.
''' </summary>
Friend Module Bench

    ''' <summary>
    ''' Sensors 1, 2 and 4 listed in SCRATCH_D, sensors 1, 2 and 3 answering SENS_ID, channel 10;
    ''' new data from sensors 1 and 2. Addresses follow src/ADIS16000_RegMap.csv.
    ''' </summary>
    Friend Const Board As String = "
version 3 2 1 Jan 02 2017 08:15:00
guid 0f8fad5b-d9cb-469f-a165-70867728950e
reg 0 0x00 16000
reg 0 0x06 0x0300
reg 0 0x08 0x0A1F
reg 0 0x0A 0x16
reg 1 0x20 0xAC01
reg 2 0x20 0xAC02
reg 3 0x20 0xAC03
reg 1 0x26 0x0A15
reg 2 0x26 0x0A15
reg 3 0x26 0x0A15
reg 1 0x2A 0x0400
reg 1 0x2C 2
reg 2 0x2A 0x0C00
reg 4 0x28 0x1234
reg 4 0x34 0x0200
reg 4 0x36 100
reg 4 0x38 1
reg 4 0x4A 5
reg 4 0x4C 10
reg 4 0x5A 0x1215
reg 4 0x5C 0x2016
reg 4 0x5E 0x0123
reg 4 0x60 5
reg 4 0x62 1
buf 1 0x30 100 200 0xFF9C 0xFF38
buf 1 0x32 10 20 0xFFF6 0xFFEC
buf 2 0x30 40
buf 2 0x32 60
bank 0x3C 0x3E 0x40 0x42 0x44 0x46 0x48
"

    Friend ReadOnly Property Forms As Vibration_Evaluation.My.MyProject.MyForms
        Get
            Return Vibration_Evaluation.My.MyProject.Forms
        End Get
    End Property

    ''' <summary>
    ''' Starts FormMain afresh on the board (Nothing: no board file) and, with connect, connects
    ''' as USB Utilities' Connect does.
    ''' </summary>
    Friend Function Start(ByVal boardText As String, Optional ByVal connect As Boolean = True) As FormMain
        Dim boardFile As String = Path.Combine(Path.GetTempPath(), "test-board.txt")
        File.Delete(boardFile)
        If boardText IsNot Nothing Then File.WriteAllText(boardFile, boardText)
        Environment.SetEnvironmentVariable("EVAL_ADIS_BOARD", boardFile)
        Finish()
        Forms.FormMain.Show()
        If connect Then gUtilities.ScanForBlackFin()
        Return Forms.FormMain
    End Function

    ''' <summary>Disposes the forms that a test opened, while their owners are still whole.</summary>
    Friend Sub Finish()
        Forms.FormMessage = Nothing
        Forms.FormNetworkSearch = Nothing
        Forms.FormNetworkChannel = Nothing
        Forms.FormNetwork = Nothing
        Forms.FormUSB = Nothing
        Forms.FormMain = Nothing
    End Sub

    ''' <summary>Reads a register by name at the selected sensor's page.</summary>
    Friend Function Read(ByVal name As String) As UInt32
        Return Dut.ReadUnsigned(Reg(name))
    End Function

    ''' <summary>The status column of FormNetwork's grid, sensors 1 to 6.</summary>
    Friend Function GridStatus() As String
        Return String.Join(" ", Enumerable.Range(1, 6).Select(Function(z) Forms.FormNetwork.dg1.Item(1, z).Value))
    End Function

    ''' <summary>Clicks a row of FormNetwork's grid (0: the caption row), then the button.</summary>
    Friend Sub ClickRow(ByVal row As Integer, ByVal button As Button)
        Dim grid As DataGridView = Forms.FormNetwork.dg1
        grid.CurrentCell = grid.Item(1, row)
        GetType(DataGridView).GetMethod("OnCellClick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(grid, {New DataGridViewCellEventArgs(1, row)})
        button.PerformClick()
    End Sub
End Module

''' <summary>
''' Acts from inside the modal loops that a blocking call opens: each step waits until its
''' condition holds, then runs from the message loop. Message texts are kept in Messages.
''' </summary>
Friend Class Dialogs
    Private ReadOnly steps As New Queue(Of Tuple(Of Func(Of Boolean), Action))
    Private WithEvents ticker As New Timer With {.Interval = 100}
    Private ReadOnly deadline As Date = Now.AddMinutes(3)
    Private started As Boolean = True
    Private failure As Exception
    Friend ReadOnly Messages As New List(Of String)

    Friend Function Once(ByVal condition As Func(Of Boolean), ByVal act As Action) As Dialogs
        steps.Enqueue(Tuple.Create(condition, act))
        Return Me
    End Function

    ''' <summary>Closes the next message box that opens, or answers it with the result, keeping its text.</summary>
    Friend Function Answer(Optional ByVal result As DialogResult = DialogResult.None) As Dialogs
        Return Once(Function() MessageForm() IsNot Nothing,
                    Sub()
                        Dim f As Form = MessageForm()
                        Dim field As FieldInfo = f.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)
                        Messages.Add(If(field IsNot Nothing, CStr(field.GetValue(f)), f.Controls.OfType(Of Label).First().Text))
                        If result = DialogResult.None Then f.Close() Else f.DialogResult = result
                    End Sub)
    End Function

    ''' <summary>Runs the blocking call, answered from its modal loops, then checks every step ran.</summary>
    Friend Sub Run(ByVal blocking As Action)
        ticker.Start()
        Try
            blocking()
        Finally
            ticker.Stop()
        End Try
        If failure IsNot Nothing Then Throw New Exception("A step failed", failure)
        Assert.True(steps.Count = 0, steps.Count & " steps did not run")
    End Sub

    ' A message box is Mono's MessageBoxForm or FormNetwork's plain form with a label.
    Private Shared Function MessageForm() As Form
        Return Application.OpenForms.Cast(Of Form).LastOrDefault(
            Function(f) f.Visible AndAlso (f.GetType().Name = "MessageBoxForm" OrElse f.GetType() Is GetType(Form)))
    End Function

    Private Sub ticker_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles ticker.Tick
        If Now > deadline OrElse failure IsNot Nothing Then
            If failure Is Nothing Then failure = New TimeoutException(steps.Count & " steps left")
            For Each f As Form In Application.OpenForms.Cast(Of Form).Where(Function(x) x.Modal).ToList()
                f.Close()
            Next
            Return
        End If
        If Not started OrElse steps.Count = 0 OrElse Not steps.Peek().Item1.Invoke() Then Return
        Dim act As Action = steps.Dequeue().Item2
        started = False
        Forms.FormMain.BeginInvoke(New Action(Sub()
                                                 started = True
                                                 Try
                                                     act()
                                                 Catch ex As Exception
                                                     failure = ex
                                                 End Try
                                             End Sub))
    End Sub
End Class

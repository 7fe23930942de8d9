Public Class FormMessage

    ''' <summary>
    ''' Shows the text under the caption and returns at once; Hide takes it down.
    ''' </summary>
    Public Sub ShowMessage(ByVal text As String, ByVal caption As String)
        Me.Text = caption
        LabelMessage.Text = text
        Show()
        Refresh()
    End Sub

    ''' <summary>
    ''' Shows the text and keeps it up for the given seconds before returning.
    ''' </summary>
    Public Sub ShowMessage(ByVal text As String, ByVal seconds As Integer)
        LabelMessage.Text = text
        Show()
        Refresh()
        Dim endTime As Date = Now.AddSeconds(seconds)
        While Now < endTime
            Application.DoEvents()
            Threading.Thread.Sleep(10)
        End While
    End Sub
End Class

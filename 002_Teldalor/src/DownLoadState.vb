''' <summary>
''' The progress window of a download: each setContent shows its text and steps the bar by one.
''' </summary>
Public Class DownLoadState

    Friend Sub setContent(ByVal sText As String)
        Label1.Text = sText
        ProgressBar1.PerformStep()
        Me.Refresh()
    End Sub
End Class

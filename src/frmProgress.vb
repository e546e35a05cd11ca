''' <summary>
''' Fixed-size waiting window whose Refresh also pumps pending messages, so it repaints while the
''' calling thread stays busy.
''' </summary>
Public Class frmProgress
    Inherits Form

    Public Sub New()
        Text = "サンプルＩＥモード設定"
        ClientSize = New Size(360, 80)
        Controls.Add(New Label With {.Text = "セットアップをダウンロードしています。しばらくお待ちください。", .Dock = DockStyle.Fill, .TextAlign = ContentAlignment.MiddleCenter})
    End Sub

    Public Overrides Sub Refresh()
        MyBase.Refresh()
        Application.DoEvents()
    End Sub

End Class

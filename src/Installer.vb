Imports System.IO
Imports Microsoft.Win32

''' <summary>
''' Runs three stages in order: prepare the temp file, download the MSI, then install it and start
''' the settings tool; a failure in any stage shows a message and stops the rest.
''' </summary>
Public Class Installer

    Public Sub Execute()

        Dim localMsi As FileInfo = Nothing

        Try

            ' The download target sits in a fixed subfolder of the temp directory, which is
            ' created when missing, and any earlier copy is removed first.
            localMsi = New FileInfo(Path.Combine(Path.GetTempPath(), "Jalnorex\_WelveVanSetup.msi"))

            If Not localMsi.Directory.Exists Then
                localMsi.Directory.Create()
            End If

            If localMsi.Exists Then
                localMsi.Delete()
            End If

        Catch ex As Exception

            ShowMsg($"インストール準備中にエラーが発生しました。{vbCrLf}{vbCrLf}{ex.Message}", MsgBoxStyle.Information)
            Exit Sub

        End Try

        Try

            Using frmProgress As New frmProgress

                frmProgress.StartPosition = FormStartPosition.CenterScreen
                ' Refresh paints the form now, because the download below blocks this thread and
                ' nothing else repaints it.
                frmProgress.Show()
                frmProgress.Refresh()

                Using wc As New Net.WebClient()

                    wc.DownloadFile(New Uri(My.Settings.MsiUrl), localMsi.FullName)

                End Using

                frmProgress.Close()

            End Using

        Catch ex As Exception

            Dim cause As Exception

            ' The inner exception's message is preferred when present, since it usually names the
            ' underlying failure.
            If ex.InnerException Is Nothing Then
                cause = ex
            Else
                cause = ex.InnerException
            End If

            ShowMsg($"インストール準備中にエラーが発生しました。インターネット接続状況を確認してください。{vbCrLf}{vbCrLf}{cause.Message}", MsgBoxStyle.Information)
            Exit Sub

        End Try

        Try

            Dim ps As Process = Process.Start(localMsi.FullName)

            ' Polls once a second, pumping messages so the window stays responsive until the
            ' installer exits.
            Do
                Application.DoEvents()
                If ps.HasExited Then Exit Do
                System.Threading.Thread.Sleep(1000)
            Loop

            ' 0 means success and 3010 means success needing a restart; any other code ends here
            ' without a message.
            If 0 <> ps.ExitCode AndAlso 3010 <> ps.ExitCode Then Exit Sub

            Dim subKey As String = "Software\JalnorexSoftware\IEModeSetting"

            ' The 32-bit registry view is read, so on 64-bit Windows the key is looked up where
            ' 32-bit programs write it; a missing key skips the launch.
            Using regKey As RegistryKey = RegistryKey.
              OpenBaseKey(RegistryHive.LocalMachine,
                            RegistryView.Registry32).
              OpenSubKey(subKey, False)

                If Not regKey Is Nothing Then

                    ' With no InstallPosition value, Path.Combine returns only the file name.
                    Process.Start(Path.Combine(regKey.GetValue("InstallPosition", String.Empty).ToString(), "MimerixIEModeSetting.exe"), "/s")

                End If

            End Using

        Catch ex As Exception

            ShowMsg($"インストール中にエラーが発生しました。{vbCrLf}{vbCrLf}{ex.Message}", MsgBoxStyle.Information)

        End Try

    End Sub

    Public Function ShowMsg(msg As String, style As MsgBoxStyle) As MsgBoxResult
        Return MsgBox(msg, style, "サンプルＩＥモード設定")
    End Function

End Class

''' <summary>
''' Drives Main.Main against a one-shot local HTTP server. The tests then check the downloaded file,
''' whether the progress form was showing, any message box text, and the tool's log. Run and ToolRan
''' share the log path, and ProgressShown carries the result from the server thread back to the
''' tests.
''' </summary>
Public Class InstallerTests

    Private ReadOnly Msi As String = Path.Combine(Path.GetTempPath(), "Jalnorex", "_WelveVanSetup.msi")
    Private ReadOnly Setup As Byte() = File.ReadAllBytes("WelveVanSetup.exe")
    Private ReadOnly Log As String = Path.Combine(Path.GetTempPath(), "IEModeSetting", "MimerixIEModeSetting.log")
    Private ProgressShown As Boolean

    Private Function Run(body As Byte()) As String
        ' Deleting the log first means ToolRan sees only what this run wrote.
        If File.Exists(Log) Then File.Delete(Log)
        WelveVan.Installer.My.MySettings.Default("MsiUrl") = "http://127.0.0.1:8766/WelveVanSetup.msi"
        Dim server As New Net.HttpListener()
        server.Prefixes.Add("http://127.0.0.1:8766/")
        server.Start()
        ' Serves only one request, on a pool thread while Main blocks. It records whether a
        ' visible, centred progress form existed at download time.
        server.BeginGetContext(Sub(request)
            Dim response = server.EndGetContext(request).Response
            ProgressShown = Application.OpenForms.OfType(Of frmProgress).Any(Function(f) f.Visible AndAlso f.StartPosition = FormStartPosition.CenterScreen)
            If body Is Nothing Then response.StatusCode = 404 Else response.OutputStream.Write(body, 0, body.Length)
            response.Close()
        End Sub, Nothing)
        Dim shown As String = Nothing
        ' This timer ticks only while the UI thread pumps messages, as a modal box does. Each tick
        ' closes every other form and keeps its title and msgbox_text. Otherwise shown stays
        ' Nothing.
        Dim timer As New Timer With {.Interval = 300, .Enabled = True}
        AddHandler timer.Tick, Sub()
            For Each f In Application.OpenForms.Cast(Of Form).Where(Function(x) Not TypeOf x Is frmProgress).ToArray()
                shown = f.Text & vbLf & f.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(f)
                f.Close()
            Next
        End Sub
        Main.Main(Nothing)
        timer.Dispose()
        server.Close()
        Return shown
    End Function

    Private Function ToolRan() As Boolean
        ' A fixed wait gives the tool time to log. The result is true only for exactly one "/s"
        ' line.
        Threading.Thread.Sleep(4000)
        Return File.Exists(Log) AndAlso File.ReadAllText(Log) = "/s" & vbLf
    End Function

    <Theory>
    <InlineData("0", True)>
    <InlineData("1602", False)>
    Public Sub RunsSetupThenToolSilently(exitCode As String, toolRuns As Boolean)
        Directory.CreateDirectory(Path.GetDirectoryName(Msi))
        File.WriteAllText(Msi, "old")
        ' The stub setup returns this as its exit code, so 1602 should stop the tool.
        Environment.SetEnvironmentVariable("SETUP_EXIT_CODE", exitCode)
        Assert.Null(Run(Setup))
        Assert.True(ProgressShown)
        Assert.Equal(Setup, File.ReadAllBytes(Msi))
        Assert.Equal(toolRuns, ToolRan())
    End Sub

    <Theory>
    <InlineData(0, "準備中にエラーが発生しました。" & vbCrLf)>
    <InlineData(1, "インターネット接続状況を確認してください。")>
    <InlineData(2, "インストール中にエラーが発生しました。")>
    Public Sub TellsEachFailure(fault As Integer, text As String)
        Dim jalnorex = Path.GetDirectoryName(Msi)
        If Directory.Exists(jalnorex) Then Directory.Delete(jalnorex, True)
        ' For fault 0, a file named like the folder blocks its creation. Fault 1 gets a 404, and
        ' fault 2 gets three arbitrary bytes.
        If fault = 0 Then File.WriteAllText(jalnorex, "")
        Dim shown = Run(If(fault = 2, New Byte() {1, 2, 3}, Nothing))
        If fault = 0 Then File.Delete(jalnorex)
        Assert.StartsWith("サンプルＩＥモード設定" & vbLf, shown)
        Assert.Contains(text, shown)
        Assert.False(ToolRan())
    End Sub

End Class

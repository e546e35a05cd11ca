' Stand-in for the setup package (exits SETUP_EXIT_CODE, else 0) and, installed as
' MimerixIEModeSetting.exe, for the IE mode setting tool (logs its arguments).
Module WelveVanSetup

    Function Main(args As String()) As Integer
        Dim self = Reflection.Assembly.GetEntryAssembly().Location
        Dim dir = IO.Path.GetDirectoryName(self)
        If IO.Path.GetFileName(self) = "MimerixIEModeSetting.exe" Then
            IO.File.AppendAllText(IO.Path.Combine(dir, "MimerixIEModeSetting.log"), String.Join(" ", args) & vbLf)
            Return 0
        End If
        dir = IO.Path.Combine(IO.Path.GetTempPath(), "IEModeSetting")
        IO.Directory.CreateDirectory(dir)
        IO.File.Copy(self, IO.Path.Combine(dir, "MimerixIEModeSetting.exe"), True)
        Microsoft.Win32.Registry.LocalMachine.CreateSubKey("Software\JalnorexSoftware\IEModeSetting").SetValue("InstallPosition", dir)
        Return CInt(If(Environment.GetEnvironmentVariable("SETUP_EXIT_CODE"), "0"))
    End Function

End Module

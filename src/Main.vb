''' <summary>
''' Entry point on an STA thread that runs one installer pass.
''' </summary>
Public Class Main

    <STAThread>
    Public Shared Sub Main(args As String())

        Dim installer As New Installer()

        installer.Execute()

    End Sub

End Class

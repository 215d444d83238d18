' Does the setup host's part: hands the /Key=Value arguments to the installer as its Context
' parameters and calls Install, or Uninstall when /u is among the arguments.
Public Module RunCustomActions

    Public Function Main(ByVal args() As String) As Integer
        Dim Context As New InstallContext()
        Dim Installer As New CustomActions.Installer()

        For Each Argument As String In args
            Dim EqualsAt As Integer = Argument.IndexOf("=")
            If Argument.StartsWith("/") AndAlso EqualsAt > 0 Then
                Context.Parameters(Argument.Substring(1, EqualsAt - 1)) = Argument.Substring(EqualsAt + 1)
            End If
        Next
        Installer.Context = Context

        Try
            If Array.IndexOf(args, "/u") >= 0 Then
                Installer.Uninstall(New Hashtable())
            Else
                Installer.Install(New Hashtable())
            End If
        Catch exc As Exception
            Console.Error.WriteLine("Error: " & exc.Message)
            Return 1
        End Try
        Return 0
    End Function

End Module

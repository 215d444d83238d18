' Runs each job through the example's Main, as the setup host would, with fresh folders for
' TargetDir and WindowsFolder and the stand-in RegisterMCEApp.exe in WindowsFolder's eHome/.
Public Class InstallerTests

    ''' <summary>
    ''' Main receives this as /ProductCode, and the tests expect it back as the application and
    ''' entry point ids and as the first field of a registration line.
    ''' </summary>
    Private Const ProductCode As String = "{6F1C8A52-0D3E-4B7A-9C21-3E5D7A8B9F10}"
    ''' <summary>
    ''' Not ReadOnly because FailedStepsEndInAnError points it at a subfolder and then restores it.
    ''' </summary>
    Private TargetDir As String = NewFolder()
    Private ReadOnly WindowsFolder As String = NewFolder()

    Public Sub New()
        Directory.CreateDirectory(WindowsFolder & "eHome")
        File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "RegisterMCEApp.exe"), WindowsFolder & "eHome/RegisterMCEApp.exe")
    End Sub

    Private Shared Function NewFolder() As String
        ' The trailing "/" lets callers append names directly, as in TargetDir & "appInfo.xml".
        Return Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())).FullName & "/"
    End Function

    Private Function Run(ParamArray Switches() As String) As Integer
        ' Main matches "/u" only as an exact argument, and turns each /Key=Value entry into a
        ' Context parameter.
        Return RunCustomActions.RunCustomActions.Main(Switches.Concat({"/TargetDir=" & TargetDir, _
            "/WindowsFolder=" & WindowsFolder, "/ProductCode=" & ProductCode}).ToArray())
    End Function

    Private Function Registrations() As String
        Return File.ReadAllText(WindowsFolder & "registrations.txt")
    End Function

    <Fact> Public Sub InstallWritesAndRegistersAppInfo()
        Assert.Equal(0, Run())

        Dim Application As XElement = XDocument.Load(TargetDir & "appInfo.xml").Root
        Assert.Equal(ProductCode, Application.@id)
        Assert.Equal(ProductCode, Application.<entrypoint>.@id)
        Assert.Equal(TargetDir & "Weather.htm", Application.<entrypoint>.@url)
        ' The tab ends the application id field.
        Assert.StartsWith(ProductCode & vbTab, Registrations())
    End Sub

    <Fact> Public Sub UninstallUnregistersAndDeletesAppInfo()
        Assert.Equal(0, Run())
        Assert.Equal(0, Run("/u"))

        Assert.DoesNotContain(ProductCode, Registrations())
        Assert.False(File.Exists(TargetDir & "appInfo.xml"))
    End Sub

    <Fact> Public Sub FailedStepsEndInAnError()
        Dim Installed As String = TargetDir
        ' This subfolder is never created, so installing must fail.
        TargetDir = Installed & "missing/"
        Assert.NotEqual(0, Run())
        Assert.False(File.Exists(WindowsFolder & "registrations.txt"))

        TargetDir = Installed
        ' Nothing was installed into TargetDir, so uninstalling must fail too.
        Assert.NotEqual(0, Run("/u"))
    End Sub

End Class

' Registers a web page with the Media Center shell as a custom action of a Windows Installer
' setup, and unregisters it on removal. Install builds an application description from the
' installer context parameters and writes it to appInfo.xml in the target folder. It then runs
' RegisterMCEApp.exe from the eHome folder with that file's path. Uninstall recomputes the same
' paths from the context, runs the tool with /u and then deletes the XML file.
Imports System.ComponentModel
Imports System.Configuration.Install

' Specify that the installer should be run during install.
<RunInstaller(True)> _
Public Class Installer
    Inherits System.Configuration.Install.Installer

    ''' <summary>
    ''' Holds components created by InitializeComponent so that Dispose can release them.
    ''' </summary>
    Private components As System.ComponentModel.IContainer = Nothing

    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso Not components Is Nothing Then components.Dispose()
        MyBase.Dispose(disposing)
    End Sub

    Public Sub New()
        Me.InitializeComponent()
    End Sub

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        components = New System.ComponentModel.Container()
    End Sub

    ''' <summary>
    ''' Runs after the base install, so the target folder already holds the installed files that the
    ''' XML points to.
    ''' </summary>
    Public Overloads Overrides Sub Install(ByVal stateSaver As IDictionary)
        ' Be sure to call the base Install method; otherwise, your
        ' custom action will not run.
        MyBase.Install(stateSaver)
        Try
            Dim RegisterMCEAppPath As String
            Dim ApplicationName As String
            Dim Description As String
            Dim CompanyName As String
            Dim ProductGuid As String
            Dim InstallDir As String
            Dim XMLFilename As String
            Dim XMLText As String
            Dim FirstEntryPointPath
            Dim ImageUrl
            Dim ShellCmd As String
            Dim intFile As Integer

            ' Paths are joined by plain concatenation, so TargetDir and WindowsFolder must end in
            ' a backslash: TargetDir "C:\App\" gives "C:\App\appInfo.xml".
            InstallDir = Context.Parameters("TargetDir")
            RegisterMCEAppPath = Context.Parameters("WindowsFolder") & "eHome\RegisterMCEApp.exe"
            XMLFilename = InstallDir & "appInfo.xml"
            ApplicationName = "My Weather"
            Description = "Local weather conditions and forcasts"
            ProductGuid = Context.Parameters("ProductCode")
            CompanyName = "http://www.sample-maker.example/mce"
            FirstEntryPointPath = InstallDir & "Weather.htm"
            ImageUrl = InstallDir & "Images\TWClogo_64px.png"
            ' The product code serves as both the application id and the entrypoint id, and every
            ' value is inserted as-is between double quotes.
            XMLText = "<application title=""" & ApplicationName & """ id=""" & ProductGuid & """ CompanyName=""" & CompanyName & """>" & _
                "<entrypoint id=""" & ProductGuid & """ url=" & Chr(34) & FirstEntryPointPath & Chr(34) & " title=" & Chr(34) & ApplicationName & Chr(34) & _
                " description=" & Chr(34) & Description & Chr(34) & " ImageUrl=" & Chr(34) & ImageUrl & Chr(34) & ">" & _
                "<category category=" & Chr(34) & "More Programs" & Chr(34) & "/></entrypoint></application>"

            ' Create an output file for the appInfo.xml file
            intFile = FreeFile()
            ' Output mode creates the file or overwrites an existing one, so running the install
            ' again replaces the earlier XML.
            FileOpen(intFile, XMLFilename, OpenMode.Output)
            ' Write the output file
            PrintLine(intFile, XMLText)
            ' Close the output file
            FileClose(intFile)

            ' The XML path is quoted so that a folder containing spaces reaches the tool as one
            ' argument.
            ShellCmd = RegisterMCEAppPath & " " & Chr(34) & XMLFilename & Chr(34)
            If ShellCmd <> "" Then
                Try
                    ' The tool runs hidden, and the call waits for it up to 60000 milliseconds
                    ' (one minute).
                    Call Shell(ShellCmd, AppWinStyle.Hide, True, 60000)
                Catch excShell As Exception
                    MsgBox("Error running shell command: " & excShell.Message & Chr(13) & _
                        " Command: " & ShellCmd)
                    Throw excShell
                End Try
            End If

        Catch exc As Exception
            MsgBox("Error: " & exc.Message)
            ' Rethrowing after the message box makes the installer treat the custom action as
            ' failed.
            Throw exc
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' The paths must be derived exactly as in Install so that the same XML file is unregistered.
    ''' </summary>
    Public Overloads Overrides Sub Uninstall(ByVal stateSaver As System.Collections.IDictionary)
        ' Be sure to call the base Uninstall method; otherwise, your

        ' custom action will not run.
        MyBase.Uninstall(stateSaver)

        Try
            Dim RegisterMCEAppPath As String
            Dim InstallDir As String
            Dim XMLFilename As String
            Dim ShellCmd As String

            InstallDir = Context.Parameters("TargetDir")
            RegisterMCEAppPath = Context.Parameters("WindowsFolder") & "eHome\RegisterMCEApp.exe"
            XMLFilename = InstallDir & "appInfo.xml"
            ShellCmd = RegisterMCEAppPath & " /u " & Chr(34) & XMLFilename & Chr(34)
            If ShellCmd <> "" Then
                Try
                    Call Shell(ShellCmd, AppWinStyle.Hide, True, 60000)
                    ' The file is deleted only after the tool returns, so if the shell call
                    ' throws, appInfo.xml remains in place.
                    Kill(XMLFilename)

                Catch excShell As Exception
                    MsgBox("Error running shell command: " & excShell.Message & Chr(13) & _
                        " Command: " & ShellCmd)
                    Throw excShell
                End Try
            End If

        Catch exc As Exception
            MsgBox("Error: " & exc.Message)
            Throw exc
        Finally
        End Try
    End Sub

End Class

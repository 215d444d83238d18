' Stands in for Media Center's RegisterMCEApp.exe, which can't be had here. It records each entry
' point of an appInfo.xml file as a line of registrations.txt in its own folder:
'   RegisterMCEApp "<file>"     registers the file's application, replacing its earlier lines
'   RegisterMCEApp /u "<file>"  removes the file's application
Public Module RegisterMCEApp

    Public Function Main(ByVal args() As String) As Integer
        Dim RegistrationsPath As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "registrations.txt")
        Dim Application As XElement
        Dim Lines As New List(Of String)

        Try
            Application = XDocument.Load(args(args.Length - 1)).Root
            If Application.Name <> "application" Then Throw New Exception("no application element")
        Catch exc As Exception
            Console.Error.WriteLine("Error: " & exc.Message)
            Return 1
        End Try

        If File.Exists(RegistrationsPath) Then Lines.AddRange(File.ReadAllLines(RegistrationsPath))
        Lines.RemoveAll(Function(Line) Line.Split(ControlChars.Tab)(0) = Application.@id)
        If args(0) <> "/u" Then
            For Each EntryPoint As XElement In Application.<entrypoint>
                Lines.Add(String.Join(ControlChars.Tab, Application.@id, EntryPoint.@id, Application.@title, _
                    EntryPoint.@url, EntryPoint.<category>.@category))
            Next
        End If
        File.WriteAllLines(RegistrationsPath, Lines)
        Return 0
    End Function

End Module

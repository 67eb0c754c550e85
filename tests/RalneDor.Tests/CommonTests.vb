Imports System.IO
Imports System.Xml
Imports Xunit

Public Class CommonTests

    <Fact>
    Public Sub MakeAttributeEscapesAndJoinedCallsReadBack()
        ' MakeAttribute escapes all five XML special characters and ends its output with a space,
        ' so the result can be placed straight inside an element's tag.
        Assert.Equal("Name=""a&amp;b&lt;c&gt;d&quot;e&apos;f"" ", clsCommon.MakeAttribute("Name", "a&b<c>d""e'f"))

        ' SaveXml joins the calls, as here, and LoadXml reads the attributes back.
        Dim doc As New XmlDocument
        ' Two attribute strings are joined with nothing between them; the trailing space from the
        ' first call keeps the element well formed.
        doc.LoadXml("<Tab " & clsCommon.MakeAttribute("Name", "Games & <tools>") & clsCommon.MakeAttribute("Arguments", "-x ""it's""") & "/>")
        Assert.Equal("Games & <tools>", doc.DocumentElement.Attributes("Name").Value)
        Assert.Equal("-x ""it's""", doc.DocumentElement.Attributes("Arguments").Value)
    End Sub

    <Fact>
    Public Sub IsRunningSeesAStartedProgram()
        ' The process is started by bare name, but IsRunning is given the full path, so the check
        ' has to find it by more than the exact path string.
        Using p As Process = Process.Start("sleep", "30")
            Try
                Assert.True(clsCommon.IsRunning("/bin/sleep"))
            Finally
                ' Kill runs even when the assertion fails, so no sleep process is left running for
                ' 30 seconds.
                p.Kill()
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub IsRunningIsFalseForAProgramNotRunning()
        Assert.False(clsCommon.IsRunning("ralnedor_no_such_program.exe"))
    End Sub

    <Fact>
    Public Sub IsRunningIsFalseForExplorer()
        ' The copy sits in a fresh random folder, so its process is named explorer and no existing
        ' file is touched.
        Dim folder As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
        Directory.CreateDirectory(folder)
        Dim explorer As String = Path.Combine(folder, "explorer")
        File.Copy("/bin/sleep", explorer)
        Using p As Process = Process.Start(explorer, "30")
            Try
                ' This first proves that a process named explorer exists, so the False below comes
                ' from IsRunning leaving explorer out, not from finding nothing.
                Assert.NotEmpty(Process.GetProcessesByName("explorer"))
                Assert.False(clsCommon.IsRunning("explorer.exe"))
            Finally
                p.Kill()
                ' The folder is removed recursively after the process is killed.
                Directory.Delete(folder, True)
            End Try
        End Using
    End Sub
End Class

''' <summary>
''' Checks two helpers against the system: GetRelativePath on Windows-style paths, where passing
''' False yields a folder result with a trailing backslash, and EnumWindows, which must find a
''' separately started xmessage window by its title and report its class.
''' </summary>
Public Class Win32Tests
    <Fact>
    Public Sub GetRelativePathGivesTheResultsOfItsComment()
        Assert.Equal("..\dirB\", DivFunctions.GetRelativePath("C:\dirA", "C:\dirB", False))
        Assert.Equal("fileB", DivFunctions.GetRelativePath("C:\dirA", "C:\dirA\fileB"))
        Assert.Equal("dirB\fileC", DivFunctions.GetRelativePath("C:\dirA", "C:\dirA\dirB\fileC"))
    End Sub

    <Fact>
    Public Sub EnumWindowsListsAnotherProgramsWindowByTitleAndClass()
        Dim other As Process = StartXmessage("-title EnumWindowsProbe probe")
        Try
            Dim ew As New EnumWindows
            Dim found = ew.GetWindowList().Where(Function(h) ew.GetCurrentWindowText(h) = "EnumWindowsProbe").ToList()
            Assert.Single(found)
            Assert.Equal("Xmessage", ew.ClassName(found(0)))
        Finally
            other.Kill()
        End Try
    End Sub
End Class

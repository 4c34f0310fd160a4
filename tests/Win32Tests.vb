Public Class Win32Tests
    <Fact>
    Public Sub GetRelativePathGivesTheResultsOfItsComment()
        Assert.Equal("..\dirB\", DivFunctions.GetRelativePath("C:\dirA", "C:\dirB", False))
        Assert.Equal("fileB", DivFunctions.GetRelativePath("C:\dirA", "C:\dirA\fileB"))
        Assert.Equal("dirB\fileC", DivFunctions.GetRelativePath("C:\dirA", "C:\dirA\dirB\fileC"))
    End Sub

    <Fact>
    Public Sub EnumWindowsListsAShownFormByTitleAndClass()
        Using frm As New Form With {.Text = "EnumWindowsProbe"}
            frm.Show()
            Application.DoEvents()
            Dim ew As New EnumWindows
            Dim found = ew.GetWindowList().Where(Function(h) ew.GetCurrentWindowText(h) = "EnumWindowsProbe").ToList()
            Assert.Single(found)
            Assert.Equal("WindowsForms10.Window", ew.ClassName(found(0)))
        End Using
    End Sub
End Class

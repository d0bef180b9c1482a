Imports System.Security.Principal

Namespace Tests
Public Class MainWindowTests

    ''' <summary>
    ''' The principal is replaced after construction and before Show, so the start-up checks run
    ''' against the test's roles.
    ''' </summary>
    Private Shared Function StartMainWindow(ByVal roles() As String) As PrisaBex.frmNTFSExplorerMain
        Dim f As New PrisaBex.frmNTFSExplorerMain()
        ' Set after the window is made: making My.Application sets the Windows user as principal.
        Threading.Thread.CurrentPrincipal = New GenericPrincipal(New GenericIdentity("tester"), roles)
        f.Show()
        Return f
    End Function

    <Fact>
    Public Sub StartOutsideAdministratorsShowsTheAdministratorMessageAndCloses()
        Using answerer As New MessageBoxAnswerer()
            ' Without Administrators the window shows one message and disposes itself.
            Dim f = StartMainWindow(New String() {"Users"})
            Assert.True(PumpUntil(Function() f.IsDisposed))
            Assert.Equal(1, answerer.Messages.Count)
            Assert.Contains("administrator rights", answerer.Messages(0))
            Assert.Contains("Evlarel NTFS Explorer will now close.", answerer.Messages(0))
        End Using
    End Sub

    <Fact>
    Public Sub AboutShowsNameVersionAuthorLinkCopyrightAndComment()
        Using answerer As New MessageBoxAnswerer()
            Dim f = StartMainWindow(New String() {"Administrators"})
            ' The condition never holds, so this pumps messages for 500 ms to let start-up finish
            ' and ignores the result.
            PumpUntil(Function() False, 500)
            Assert.Equal("Evlarel NTFS Explorer", f.Text)
            Assert.Empty(answerer.Messages)
            f.AboutToolStripMenuItem.PerformClick()
            Assert.Equal(1, answerer.Messages.Count)
            For Each part In {"Evlarel NTFS Explorer Version 1.3 by EvlarelPrime", "http://evlarel.example", "© 2009 by EvlarelPrime", ".NET DLL for accessing NTFS"}
                Assert.Contains(part, answerer.Messages(0))
            Next
            ' Exit disposes the window at once, with no pumping needed.
            f.ExitToolStripMenuItem.PerformClick()
            Assert.True(f.IsDisposed)
        End Using
    End Sub

End Class
End Namespace

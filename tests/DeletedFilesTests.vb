' The deleted-files window on the stand-in volume: what it lists and what Recover writes.
Imports System.Linq
Imports PrisaBex

Namespace Tests
Public Class DeletedFilesTests

    ''' <summary>
    ''' Opens a child window (frmDeletedFiles or frmWipe) for letter the way the main window does,
    ''' with the default feature set (nothing activated), and waits until it has read the volume.
    ''' </summary>
    Friend Shared Function OpenChild(ByVal f As Object, ByVal title As String, ByVal letter As String) As Object
        VolumeFolder()
        f.DriveLetter = letter
        f.Text = title & letter
        f.AppName = "Evlarel NTFS Explorer"
        f.oFeatures = New FeaturesOnDemand.Features(My.Settings, "Evlarel NTFS Explorer", True, "")
        f.MdiParent = New Form() With {.IsMdiContainer = True}
        f.MdiParent.Show()
        f.Show()
        ' Ready is Friend, which late binding cannot see.
        Assert.True(PumpUntil(Function() If(TypeOf f Is frmWipe, CType(f, frmWipe).Ready, CType(f, frmDeletedFiles).Ready)))
        Return f
    End Function

    Friend Shared Function OpenDeleted(ByVal letter As String) As frmDeletedFiles
        Return OpenChild(New frmDeletedFiles(), "Find deleted files on volume ", letter)
    End Function

    Friend Shared Function Row(ByVal f As frmDeletedFiles, ByVal name As String) As ListViewItem
        Return f.ListView1.Items.Cast(Of ListViewItem)().Single(Function(i) i.Text = name)
    End Function

    <Fact>
    Public Sub ListsTheDeletedFilesAndNotTheLiveOnes()
        Dim f As frmDeletedFiles = OpenDeleted("N")
        For Each name As String In {"deleted-small.txt", "deleted-big.bin"}
            Dim expected As New FileInfo(Path.Combine(VolumeFolder(), "expected", name))
            Assert.Equal(expected.Length.ToString(), Row(f, name).SubItems(1).Text)
        Next
        Assert.Equal("Free (resident)", Row(f, "deleted-small.txt").SubItems(3).Text)
        Assert.Equal("Free", Row(f, "deleted-big.bin").SubItems(3).Text)
        ' Only the deleted files: no live file, and no spare record that never held a file.
        Assert.Equal({"deleted-big.bin", "deleted-small.txt"}, f.ListView1.Items.Cast(Of ListViewItem)().Select(Function(i) i.Text).OrderBy(Function(t) t))
    End Sub

    <Theory>
    <InlineData("deleted-small.txt")>
    <InlineData("deleted-big.bin")>
    Public Sub RecoveredBytesEqualTheOriginal(ByVal name As String)
        Dim f As frmDeletedFiles = OpenDeleted("N")
        Dim target As String = Path.GetTempFileName()
        Assert.True(f.RecoverFile(Row(f, name).Tag, target))
        Assert.Equal(File.ReadAllBytes(Path.Combine(VolumeFolder(), "expected", name)), File.ReadAllBytes(target))
        File.Delete(target)
    End Sub

    <Fact>
    Public Sub WithoutTheFeaturesRecoverAndWipeSaySoAndWriteNothing()
        Dim img As String = Path.Combine(VolumeFolder(), "N.img")
        Dim hash = Function() Convert.ToBase64String(Security.Cryptography.SHA256.Create().ComputeHash(File.ReadAllBytes(img)))
        Dim before As String = hash()
        Dim d As frmDeletedFiles = OpenDeleted("N")
        Dim w As frmWipe = OpenChild(New frmWipe(), "Wipe portions of volume ", "N")
        Using mb As New MessageBoxAnswerer()
            d.btnRecover.PerformClick()
            w.btnWipe.PerformClick()
            Assert.Equal(2, mb.Messages.Count)
            Assert.Contains("""Recover deleted files""", mb.Messages(0))
            Assert.Contains("""Wipe portions of a NTFS volume""", mb.Messages(1))
            Assert.All(mb.Messages, Sub(m) Assert.Contains("Help > Features On Demand", m))
        End Using
        Assert.Equal(before, hash())
    End Sub
End Class
End Namespace

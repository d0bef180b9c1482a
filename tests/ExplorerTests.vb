Imports System.Security.Principal
Imports System.Text.RegularExpressions

Namespace Tests
Public Class ExplorerTests

    ''' <summary>
    ''' File > Explore NTFS volume as the main window joins it: the picker lists N, the child shows
    ''' the nested folders and the files of Many by name, and big.bin's report holds its MFT record
    ''' and its extents as ntfs-3g's tools see them. Picking N again focuses the same child; after it
    ''' closes, picking N opens a new one.
    ''' </summary>
    <Fact>
    Public Sub ExploreVolumeShowsFoldersFilesAndTheLargeFilesRecordAndExtents()
        Dim img As String = Path.Combine(VolumeFolder(), "N.img")
        Dim listed As New List(Of String)
        Dim picker As New Timer() With {.Interval = 50}
        AddHandler picker.Tick, Sub()
                                    For Each f As Form In Application.OpenForms
                                        Dim d = TryCast(f, PrisaBex.frmOpenNTFSVolumeDialog)
                                        If d IsNot Nothing AndAlso d.Visible AndAlso d.Tag Is Nothing Then
                                            d.Tag = "picked"
                                            listed = d.lstVolumes.Items.Cast(Of String).ToList()
                                            d.lstVolumes.SelectedItem = "N:"
                                            d.btnOK.PerformClick()
                                            Exit Sub
                                        End If
                                    Next
                                End Sub
        Using answerer As New MessageBoxAnswerer(), main As New PrisaBex.frmNTFSExplorerMain()
            ' Set after the window is made: making My.Application sets the Windows user as principal.
            Threading.Thread.CurrentPrincipal = New GenericPrincipal(New GenericIdentity("tester"), New String() {"Administrators"})
            main.Show()
            picker.Start()
            main.OpenNTFSVolumeToolStripMenuItem.PerformClick()
            Assert.Equal(New String() {"N:"}, listed)
            Dim child = CType(Assert.Single(main.MdiChildren), PrisaBex.frmNTFSExplorerChild)
            Assert.Equal("Volume N", child.Text)

            ' Selects the subfolder called name of the selected folder and returns the names listed.
            Dim open = Function(name As String) As String()
                           Dim node As TreeNode = child.tvFolders.SelectedNode
                           If name <> "" Then
                               node.Expand()
                               node = node.Nodes.Cast(Of TreeNode).Single(Function(n) n.Text = name)
                               child.tvFolders.SelectedNode = node
                           End If
                           Return child.lvEntries.Items.Cast(Of ListViewItem).Select(Function(i) i.Text).ToArray()
                       End Function
            Dim root() As String = open("")
            Assert.Contains("Docs", root)
            Assert.Contains("Many", root)
            Assert.Contains("Boot Sector {", child.txtReport.Text)
            Dim many() As String = Run("ntfsls", "-p /Many " & img).Split(New Char() {ChrW(10)}, StringSplitOptions.RemoveEmptyEntries).Where(Function(s) s <> "." AndAlso s <> "..").ToArray()
            Assert.True(many.Length > 60)
            Assert.Equal(many.OrderBy(Function(s) s, StringComparer.OrdinalIgnoreCase), open("Many"))
            child.tvFolders.SelectedNode = child.tvFolders.Nodes(0)
            Assert.Equal(New String() {"Reports", "readme.txt"}, open("Docs"))
            Assert.Equal(New String() {"2009", "2008.log", "big.bin"}, open("Reports"))

            ' The report's record number and extents against ntfsinfo and ntfscluster.
            child.lvEntries.Items(2).Selected = True
            Dim report As String = child.txtReport.Text
            Dim inode As String = Regex.Match(Run("ntfsinfo", "-F /Docs/Reports/big.bin " & img), "Dumping Inode (\d+)").Groups(1).Value
            Assert.Matches("MFTRecordNumber: +" & inode & "\r?\n", report)
            Dim extents As New List(Of String)
            For Each m As Match In Regex.Matches(Run("ntfscluster", "-F /Docs/Reports/big.bin " & img), "^ +\d+ +(\d+) +(\d+)$", RegexOptions.Multiline)
                Dim lcn As Long = CLng(m.Groups(1).Value), count As Long = CLng(m.Groups(2).Value)
                extents.Add(lcn * 8 & "-" & ((lcn + count) * 8 - 1))
            Next
            Dim shown As New List(Of String)
            For Each m As Match In Regex.Matches(report.Substring(report.IndexOf("File Extents {")), "FirstSector: +(\d+)\r?\n +LastSector: +(\d+)")
                shown.Add(m.Groups(1).Value & "-" & m.Groups(2).Value)
            Next
            Assert.True(extents.Count > 1)
            Assert.Equal(extents, shown)

            main.OpenNTFSVolumeToolStripMenuItem.PerformClick()
            Assert.Same(child, Assert.Single(main.MdiChildren))
            child.Close()
            Assert.True(PumpUntil(Function() child.IsDisposed))
            main.OpenNTFSVolumeToolStripMenuItem.PerformClick()
            Dim child2 = Assert.Single(main.MdiChildren)
            Assert.NotSame(child, child2)
            Assert.Equal("Volume N", child2.Text)
            Assert.Empty(answerer.Messages)
        End Using
        picker.Dispose()
    End Sub

End Class
End Namespace

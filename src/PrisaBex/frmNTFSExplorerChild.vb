Imports GenericDialog.Dialogs
Imports SolroLin

Namespace PrisaBex
''' <summary>
''' Read-only view of one NTFS volume: its folders as a tree, the selected folder's entries, and a
''' text report of the selection. The main window keys this child by its Text ("Volume N"), so the
''' Text it was given is never changed here.
''' </summary>
Public Class frmNTFSExplorerChild

    Public DriveLetter As String = ""
    Public AppName As String = ""

    Public Event ChildResized(ByVal f As Form)
    Public Event ChildClosing(ByVal f As Form)

    Private _drive As NTFSDrive = Nothing
    ''' <summary>
    ''' Each folder's listing, keyed by its path such as "N:\" or "N:\Docs\Reports", read once on
    ''' first expand or select. A tree node's Name holds the same path, and a folder node not yet
    ''' read holds one blank placeholder child so the tree shows it as expandable.
    ''' </summary>
    Private _listings As New Dictionary(Of String, Collection)

    Private Sub frmNTFSExplorerChild_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        _drive = New NTFSDrive(DriveLetter)
        Dim errs As ArrayList = _drive.Errors
        If errs.Count > 0 Then
            PrivateMsgBox(Me, Me.Icon, AppName, "Unable to read volume " & DriveLetter & ":" & vbNewLine & vbNewLine _
                          & String.Join(vbNewLine, errs.ToArray()), "OK", "", "", 2, False)
            Me.Close()
            Exit Sub
        End If

        Dim root As New TreeNode(DriveLetter & ":\")
        root.Name = DriveLetter & ":\"
        root.Nodes.Add(New TreeNode())
        tvFolders.Nodes.Add(root)
        ' Selecting the root lists it and reports the boot sector.
        tvFolders.SelectedNode = root
        root.Expand()
    End Sub

    ''' <summary>
    ''' The "." entry (the root's own record, listed in the root index) is left out of the tree and
    ''' the list alike; the $ system files are shown.
    ''' </summary>
    Private Function IsListed(ByVal ie As NTFSDrive.IndexEntry) As Boolean
        Return ie.Filename <> "."
    End Function

    Private Function JoinPath(ByVal folder As String, ByVal name As String) As String
        If folder.EndsWith("\") Then
            Return folder & name
        End If
        Return folder & "\" & name
    End Function

    ''' <summary>
    ''' Returns the folder's entries, reading them and adding its subfolders to the tree the first
    ''' time.
    ''' </summary>
    Private Function LoadFolder(ByVal node As TreeNode) As Collection
        If Not _listings.ContainsKey(node.Name) Then
            Dim col As Collection = _drive.GetDirectory(node.Name, True, True, True)
            _listings.Add(node.Name, col)
            tvFolders.BeginUpdate()
            node.Nodes.Clear()
            For Each ie As NTFSDrive.IndexEntry In col
                If ie.Directory AndAlso IsListed(ie) Then
                    Dim child As New TreeNode(ie.Filename)
                    child.Name = JoinPath(node.Name, ie.Filename)
                    child.Tag = ie
                    child.Nodes.Add(New TreeNode())
                    node.Nodes.Add(child)
                End If
            Next
            tvFolders.EndUpdate()
        End If
        Return _listings(node.Name)
    End Function

    Private Sub tvFolders_BeforeExpand(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewCancelEventArgs) Handles tvFolders.BeforeExpand
        LoadFolder(e.Node)
    End Sub

    Private Sub tvFolders_AfterSelect(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles tvFolders.AfterSelect
        Me.Cursor = Cursors.WaitCursor
        Dim col As Collection = LoadFolder(e.Node)
        lvEntries.BeginUpdate()
        lvEntries.Items.Clear()
        For Each ie As NTFSDrive.IndexEntry In col
            If IsListed(ie) Then
                Dim item As New ListViewItem(ie.Filename)
                item.Name = JoinPath(e.Node.Name, ie.Filename)
                item.Tag = ie
                item.SubItems.Add(If(ie.Directory, "", ie.RealSizeOfFileHumanReadable))
                item.SubItems.Add(ie.MTime.ToString("yyyy-MM-dd HH:mm:ss"))
                lvEntries.Items.Add(item)
            End If
        Next
        lvEntries.EndUpdate()
        ' The root node has no index entry of its own: it reports the volume instead.
        If e.Node.Tag Is Nothing Then
            ShowVolumeReport()
        Else
            ShowEntryReport(e.Node.Name, e.Node.Tag)
        End If
        Me.Cursor = Cursors.Default
    End Sub

    Private Sub lvEntries_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles lvEntries.SelectedIndexChanged
        If lvEntries.SelectedItems.Count = 1 Then
            Me.Cursor = Cursors.WaitCursor
            ShowEntryReport(lvEntries.SelectedItems(0).Name, lvEntries.SelectedItems(0).Tag)
            Me.Cursor = Cursors.Default
        End If
    End Sub

    ''' <summary>
    ''' Opening a folder in the list selects its node in the tree.
    ''' </summary>
    Private Sub lvEntries_ItemActivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles lvEntries.ItemActivate
        If lvEntries.SelectedItems.Count = 1 AndAlso tvFolders.SelectedNode IsNot Nothing Then
            Dim found() As TreeNode = tvFolders.SelectedNode.Nodes.Find(lvEntries.SelectedItems(0).Name, False)
            If found.Length > 0 Then
                tvFolders.SelectedNode = found(0)
            End If
        End If
    End Sub

    Private Sub ShowVolumeReport()
        Dim tabLevel As Long = 0
        txtReport.Text = _drive.BootSector.ToString(tabLevel) & _drive.BPD.ToString(tabLevel) & ErrorLines()
    End Sub

    ''' <summary>
    ''' Reports an entry's MFT record and the extents of its $DATA (none for a folder).
    ''' </summary>
    Private Sub ShowEntryReport(ByVal path As String, ByVal ie As NTFSDrive.IndexEntry)
        Dim tabLevel As Long = 0
        Dim sb As New System.Text.StringBuilder
        sb.Append(Utility.AddToStringKVLine(tabLevel, "Path", path))
        sb.Append(Utility.AddToStringKVLine(tabLevel, "MFRNumber", ie.MFRNumber) & vbCrLf)
        sb.Append(_drive.GetMFTRecord(ie.MFRNumber).ToString(tabLevel))
        sb.Append(Utility.AddToStringLine(tabLevel, "File Extents {"))
        tabLevel += 1
        For Each ext As NTFSDrive.Extent In _drive.GetFileExtents(path)
            sb.Append(ext.ToString(tabLevel))
        Next
        tabLevel -= 1
        sb.Append(Utility.AddToStringLine(tabLevel, "}"))
        sb.Append(ErrorLines())
        txtReport.Text = sb.ToString()
    End Sub

    ''' <summary>
    ''' Reading Errors clears them, so each read error shows once, under the report it came with.
    ''' </summary>
    Private Function ErrorLines() As String
        Dim s As String = ""
        For Each msg As String In _drive.Errors
            s &= Utility.AddToStringKVLine(0, "Error", msg)
        Next
        Return s
    End Function

    Private Sub frmNTFSExplorerChild_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        RaiseEvent ChildResized(Me)
    End Sub

    Private Sub frmNTFSExplorerChild_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        RaiseEvent ChildClosing(Me)
    End Sub

End Class
End Namespace

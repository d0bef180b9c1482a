Imports GenericDialog.Dialogs
Imports SolroLin

Namespace PrisaBex
''' <summary>
''' Lists the deleted files of one volume: the MFT records marked FILE but no longer in use, whose
''' attributes still hold the name, size and extents the file had. Recovering one to a file of the
''' user's choice is the paid feature "Recover deleted files".
''' </summary>
Public Class frmDeletedFiles

    Public DriveLetter As String = ""
    Public AppName As String = ""
    ''' <summary>
    ''' The main window's one Features instance. Recover runs only while it reports the feature
    ''' available.
    ''' </summary>
    Public oFeatures As FeaturesOnDemand.Features
    Public Event ChildResized(ByVal f As Form)
    Public Event ChildClosing(ByVal f As Form)

    ''' <summary>
    ''' The FeatureGUID of "Recover deleted files" in the product's feature set (My.Settings).
    ''' </summary>
    Private Const RecoverFeatureGUID As String = "e9c80037-9c31-47fb-bc11-0cca24a3ab50"

    Private _nd As NTFSDrive
    Private _ds As DiskSector.Sector
    ''' <summary>
    ''' True once the search has ended, whether it listed the volume or failed to open it.
    ''' </summary>
    Friend Ready As Boolean = False

    Private Sub frmDeletedFiles_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' The search runs on the first Timer1 tick, so the window is drawn first, and a failure's
        ' message box and Close happen outside the Load handler.
        Timer1.Enabled = True
    End Sub

    Private Sub Timer1_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        Timer1.Enabled = False
        Search()
    End Sub

    ''' <summary>
    ''' Walks every MFT record and lists those marked FILE but not in use that are neither
    ''' directories nor extension records of another file. The record count is the size of
    ''' $MFT's own $DATA (record 0) divided by the record size.
    ''' </summary>
    Private Sub Search()
        _nd = New NTFSDrive(DriveLetter)
        Dim errs As ArrayList = _nd.Errors
        If errs.Count <> 0 Then
            Ready = True
            PrivateMsgBox(Me, Me.Icon, AppName, "Volume " & DriveLetter & " cannot be read:" & vbNewLine & vbNewLine _
                          & Join(errs.ToArray(), vbNewLine), "OK", "", "", 2, False)
            Me.Close()
            Exit Sub
        End If
        _ds = New DiskSector.Sector(DriveLetter, True, False)

        Dim records As Long = 0
        Dim mft As NTFSDrive.MFR = _nd.GetMFTRecord(0)
        If mft.colAttributes.Contains("$DATA") Then
            records = mft.colAttributes.Item("$DATA").AttributeHeader.Size \ _nd.BPD.MFTRecordSize
        End If
        ListView1.BeginUpdate()
        For n As Long = 0 To records - 1
            Dim mfr As NTFSDrive.MFR = _nd.GetMFTRecord(n)
            If mfr.MFRHeader.Type = "FILE" AndAlso Not mfr.MFRHeader.Flags.InUse _
               AndAlso Not mfr.MFRHeader.Flags.Directory AndAlso mfr.MFRHeader.BaseFileRecord = 0 Then
                AddRow(n, mfr)
            End If
        Next
        ListView1.EndUpdate()
        ' Records that could not be read are not listed. Reading Errors drops their messages.
        _nd.Errors.Clear()
        lblStatus.Text = ListView1.Items.Count & " deleted files found in the " & records & " MFT records of volume " & DriveLetter & "."
        Ready = True
    End Sub

    ''' <summary>
    ''' One row for a record that has a name: the long name (a DOS 8.3 name only when the record
    ''' has no other), the size, the record number (kept in Tag for Recover) and whether the file's
    ''' clusters are still free. A resident file lives in its MFT record, so it counts as
    ''' recoverable.
    ''' </summary>
    Private Sub AddRow(ByVal n As Long, ByVal mfr As NTFSDrive.MFR)
        Dim name As String = ""
        Dim size As UInt64 = 0
        Dim state As String = "Free (resident)"
        ' The variable a is late-bound, so each attribute class is read through its own members.
        For Each a In mfr.colAttributes
            If a.AttributeHeader.Description = "$FILE_NAME" Then
                If name = "" Or a.FilenameNamespace <> 2 Then
                    name = a.Name
                End If
            End If
        Next
        ' A record that never held a file (mkntfs formats spare records ahead) has no name.
        If name = "" Then
            Exit Sub
        End If
        If mfr.colAttributes.Contains("$DATA") Then
            Dim di As NTFSDrive.DataInformation = mfr.colAttributes.Item("$DATA")
            If di.AttributeHeader.NonResidentFlag = 0 Then
                If di.Data IsNot Nothing Then
                    size = di.Data.Length
                End If
            Else
                size = di.AttributeHeader.Size
                state = ClusterState(di)
            End If
        End If
        Dim item As New ListViewItem(New String() {name, size.ToString(), n.ToString(), state})
        item.Tag = CULng(n)
        ListView1.Items.Add(item)
    End Sub

    ''' <summary>
    ''' "Free" when every cluster of the extents is clear in $Bitmap, "In use by other files" when
    ''' any has been allocated again since, "Unknown" when the bitmap cannot tell.
    ''' </summary>
    Private Function ClusterState(ByVal di As NTFSDrive.DataInformation) As String
        Dim spc As UInt64 = _nd.BPD.SectorsPerCluster
        Dim unknown As Boolean = False
        For Each ext As NTFSDrive.Extent In di.AttributeHeader.colExtents
            For c As UInt64 = ext.FirstSector \ spc To ext.LastSector \ spc
                Select Case _nd.IsVCNInUse(c)
                    Case 1 : Return "In use by other files"
                    Case -1 : unknown = True
                End Select
            Next
        Next
        Return If(unknown, "Unknown", "Free")
    End Function

    Private Sub btnRecover_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRecover.Click
        If oFeatures.FeatureAvailable(RecoverFeatureGUID) = False Then
            PrivateMsgBox(Me, Me.Icon, AppName, "Recovering deleted files needs the feature ""Recover deleted files""." & vbNewLine & vbNewLine _
                          & "You can buy it under Help > Features On Demand.", "OK", "", "", 0, False)
            Exit Sub
        End If
        If ListView1.SelectedItems.Count = 0 Then
            PrivateMsgBox(Me, Me.Icon, AppName, "Select the deleted file to recover first.", "OK", "", "", 0, False)
            Exit Sub
        End If
        Dim item As ListViewItem = ListView1.SelectedItems(0)
        SaveFileDialog1.FileName = item.Text
        If SaveFileDialog1.ShowDialog(Me) = DialogResult.OK Then
            If RecoverFile(item.Tag, SaveFileDialog1.FileName) Then
                PrivateMsgBox(Me, Me.Icon, AppName, "Recovered " & item.Text & " (" & item.SubItems(1).Text & " bytes) to " _
                              & SaveFileDialog1.FileName & ".", "OK", "", "", 0, False)
            Else
                PrivateMsgBox(Me, Me.Icon, AppName, "Could not recover " & item.Text & ".", "OK", "", "", 2, False)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Writes the content of the deleted file in MFT record mfrNumber to targetPath: the value of a
    ''' resident $DATA, else the sectors of its extents in order, cut to the real size. Returns False
    ''' when the record has no $DATA or the extents cannot all be read.
    ''' </summary>
    Friend Function RecoverFile(ByVal mfrNumber As UInt64, ByVal targetPath As String) As Boolean
        Dim mfr As NTFSDrive.MFR = _nd.GetMFTRecord(mfrNumber)
        If Not mfr.colAttributes.Contains("$DATA") Then
            Return False
        End If
        Dim di As NTFSDrive.DataInformation = mfr.colAttributes.Item("$DATA")
        If di.AttributeHeader.NonResidentFlag = 0 Then
            IO.File.WriteAllBytes(targetPath, If(di.Data, New Byte() {}))
            Return True
        End If
        Dim left As UInt64 = di.AttributeHeader.Size
        Using fs As New IO.FileStream(targetPath, IO.FileMode.Create)
            For Each ext As NTFSDrive.Extent In di.AttributeHeader.colExtents
                ' Read at most 2048 sectors (1 MB) at a time.
                Dim s As UInt64 = ext.FirstSector
                Do While s <= ext.LastSector And left > 0
                    Dim count As Integer = Math.Min(2048UL, ext.LastSector - s + 1UL)
                    Dim b() As Byte = _ds.ReadSector(s, count)
                    If b.Length = 0 Then
                        Return False
                    End If
                    Dim used As Integer = Math.Min(left, CULng(b.Length))
                    fs.Write(b, 0, used)
                    left -= used
                    s += count
                Loop
            Next
        End Using
        Return left = 0
    End Function

    Private Sub frmDeletedFiles_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        RaiseEvent ChildResized(Me)
    End Sub

    Private Sub frmDeletedFiles_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        RaiseEvent ChildClosing(Me)
    End Sub

End Class
End Namespace

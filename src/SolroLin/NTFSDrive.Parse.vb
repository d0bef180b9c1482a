Option Strict Off
Option Explicit On

Namespace SolroLin
Partial Public Class NTFSDrive
    ''' <summary>
    ''' Copies count bytes from ptr, or fewer where limit or the end of bytes comes first, and moves
    ''' ptr on by count, so the fields after it are still found at their fixed offsets.
    ''' </summary>
    Function PtrCopy(ByRef bytes() As Byte, ByRef ptr As Integer, ByVal count As Integer, ByVal limit As Integer) As Byte()
        Dim n As Integer = Math.Max(0, Math.Min(ptr + count, Math.Min(limit, bytes.Length)) - ptr)
        Dim b(n - 1) As Byte
        Array.Copy(bytes, ptr, b, 0, n)
        ptr += count
        Return b
    End Function

    ''' <summary>
    ''' The readers below take little-endian values at ptr and move ptr past them. Reading past
    ''' the end of bytes throws, which ends the callers' parse loops.
    ''' </summary>
    Function ToByte(ByRef bytes() As Byte, ByRef ptr As Integer) As Byte
        ptr += 1
        Return bytes(ptr - 1)
    End Function

    Function ToUInt16(ByRef bytes() As Byte, ByRef ptr As Integer) As UInt16
        ptr += 2
        Return System.BitConverter.ToUInt16(bytes, ptr - 2)
    End Function

    Function ToUInt32(ByRef bytes() As Byte, ByRef ptr As Integer) As UInt32
        ptr += 4
        Return System.BitConverter.ToUInt32(bytes, ptr - 4)
    End Function

    Function ToUInt64(ByRef bytes() As Byte, ByRef ptr As Integer) As UInt64
        ptr += 8
        Return System.BitConverter.ToUInt64(bytes, ptr - 8)
    End Function

    ''' <summary>
    ''' One UTF-16 code unit, as NTFS stores names.
    ''' </summary>
    Function ToChar(ByRef bytes() As Byte, ByRef ptr As Integer) As Char
        ptr += 2
        Return System.BitConverter.ToChar(bytes, ptr - 2)
    End Function

    ''' <summary>
    ''' Parses the attribute at ptr into its class and adds it to mfr.colAttributes, keyed by
    ''' Description while that key is free; later attributes of the same type go in unkeyed. A type
    ''' the mask leaves out ((type And mask) &lt;&gt; type), or one without a class here, is skipped
    ''' unparsed. ptr always ends up past the attribute. Non-resident data runs become
    ''' AttributeHeader.colExtents; resident $DATA, $BITMAP and utility stream values go into Data.
    ''' </summary>
    Private Sub AddMFTAttribute(ByVal mfr As NTFSDrive.MFR, ByRef bytes() As Byte, ByRef ptr As Integer, ByVal attributeMask As UInt32)
        Dim start As Integer = ptr
        Dim ah As New NTFSDrive.AttributeHeader
        ah.Type = ToUInt32(bytes, ptr)
        ah.Length = ToUInt32(bytes, ptr)
        ' A zero length would never move ptr on; the exception ends the caller's attribute loop.
        If ah.Length = 0 Then Throw New Exception("Attribute length is 0")
        ptr = start + ah.Length
        If (ah.Type And attributeMask) <> ah.Type Then Exit Sub

        Dim att As Object = Nothing
        Select Case ah.Type
            Case &H10 : ah.Description = "$STANDARD_INFORMATION" : att = New NTFSDrive.StandardInformation
            Case &H20 : ah.Description = "$ATTRIBUTE_LIST"
            Case &H30 : ah.Description = "$FILE_NAME" : att = New NTFSDrive.NameInformation
            Case &H40 : ah.Description = "$OBJECT_ID"
            Case &H50 : ah.Description = "$SECURITY_DESCRIPTOR"
            Case &H60 : ah.Description = "$VOLUME_NAME" : att = New NTFSDrive.VolumeNameInformation
            Case &H70 : ah.Description = "$VOLUME_INFORMATION" : att = New NTFSDrive.VolumeInformation
            Case &H80 : ah.Description = "$DATA" : att = New NTFSDrive.DataInformation
            Case &H90 : ah.Description = "$INDEX_ROOT" : att = New NTFSDrive.RootIndexInformation
            Case &HA0 : ah.Description = "$INDEX_ALLOCATION" : att = New NTFSDrive.IndexAllocation
            Case &HB0 : ah.Description = "$BITMAP" : att = New NTFSDrive.BitmapInformation
            Case &HC0 : ah.Description = "$REPARSE_POINT"
            Case &HD0 : ah.Description = "$EA_INFORMATION"
            Case &HE0 : ah.Description = "$EA"
            Case &H100 : ah.Description = "$LOGGED_UTILITY_STREAM" : att = New NTFSDrive.UtilityStreamInformation
        End Select
        If att Is Nothing Then Exit Sub

        Dim p As Integer = start + 8
        ah.NonResidentFlag = ToByte(bytes, p)
        ah.NameLength = ToByte(bytes, p)
        ah.OffsetToTheNameOrAttribute = ToUInt16(bytes, p)
        ah.FlagsRaw = ToUInt16(bytes, p)
        ah.Flags.Compressed = (ah.FlagsRaw And &HFF) <> 0
        ah.Flags.Encrypted = (ah.FlagsRaw And &H4000) <> 0
        ah.Flags.Sparse = (ah.FlagsRaw And &H8000) <> 0
        ah.AttributeID = ToUInt16(bytes, p)
        If ah.NonResidentFlag = 0 Then
            ah.LengthOfTheAttribute = ToUInt32(bytes, p)
            ah.OffsetToTheAttribute = ToUInt16(bytes, p)
            ah.IndexedFlag = ToByte(bytes, p)
        Else
            ah.StartingVCN = ToUInt64(bytes, p)
            ah.LastVCN = ToUInt64(bytes, p)
            ah.OffsetDataRuns = ToUInt16(bytes, p)
            ah.CompressionUnitSize = ToUInt16(bytes, p)
            p += 4
            ah.AllocatedSize = ToUInt64(bytes, p)
            ah.Size = ToUInt64(bytes, p)
            ah.InitializedDataSize = ToUInt64(bytes, p)
            ' Each run is a header byte (low nibble: bytes of the cluster count, high nibble: bytes
            ' of the signed LCN change from the previous run) and those bytes; 0 ends the list.
            p = start + ah.OffsetDataRuns
            Dim lcn As Int64 = 0
            Do
                Dim hdr As Byte = ToByte(bytes, p)
                If hdr = 0 Then Exit Do
                Dim lenBytes As Integer = hdr And &HF
                Dim offBytes As Integer = hdr >> 4
                Dim clusters As UInt64 = 0
                Dim delta As Int64 = 0
                For k As Integer = 0 To lenBytes - 1
                    clusters = clusters Or (CULng(bytes(p + k)) << (8 * k))
                Next
                p += lenBytes
                For k As Integer = 0 To offBytes - 1
                    delta = delta Or (CLng(bytes(p + k)) << (8 * k))
                Next
                If offBytes > 0 AndAlso offBytes < 8 AndAlso (bytes(p + offBytes - 1) And &H80) <> 0 Then
                    delta = delta Or (-1L << (8 * offBytes))
                End If
                p += offBytes
                ' A run without an LCN is sparse: it has no clusters on the volume, so no extent.
                If offBytes > 0 Then
                    lcn += delta
                    Dim ext As New NTFSDrive.Extent
                    ext.LCNOffset = lcn
                    ext.Clusters = clusters
                    ext.FirstSector = ext.LCNOffset * BPD.SectorsPerCluster
                    ext.LastSector = ext.FirstSector + clusters * BPD.SectorsPerCluster - 1UL
                    ext.dictPhysicalFirstSectorOffsets = _ds.LogicalSectorToPhysicalSector(ext.FirstSector, BPD.BytesPerSector)
                    ext.dictPhysicalLastSectorOffsets = _ds.LogicalSectorToPhysicalSector(ext.LastSector, BPD.BytesPerSector)
                    ah.colExtents.Add(ext)
                End If
            Loop
        End If
        If ah.NameLength > 0 Then
            p = start + ah.OffsetToTheNameOrAttribute
            ah.AttributeName = ToUnicodeString(bytes, p, ah.NameLength)
        End If
        att.AttributeHeader = ah

        ' v is where a resident value starts.
        Dim v As Integer = start + ah.OffsetToTheAttribute
        p = v
        Select Case ah.Type
            Case &H10
                Dim si As NTFSDrive.StandardInformation = att
                si.CTime = FileTimeToDate(ToUInt64(bytes, p))
                si.ATime = FileTimeToDate(ToUInt64(bytes, p))
                si.MTime = FileTimeToDate(ToUInt64(bytes, p))
                si.RTime = FileTimeToDate(ToUInt64(bytes, p))
                si.DOSFilePermissionsRaw = ToUInt32(bytes, p)
                si.DOSFilePermissions = ToDOSFilePermissions(si.DOSFilePermissionsRaw)
                si.MaximumNumberOfVersions = ToUInt32(bytes, p)
                si.VersionNumber = ToUInt32(bytes, p)
                si.ClassID = ToUInt32(bytes, p)
                ' The 48-byte form of NTFS 1.2 ends here.
                If ah.LengthOfTheAttribute >= 72 Then
                    si.OwnerID = ToUInt32(bytes, p)
                    si.SecurityID = ToUInt32(bytes, p)
                    si.QuotaCharged = ToUInt64(bytes, p)
                    si.UpdateSequenceNumberUSN = ToUInt64(bytes, p)
                End If
            Case &H30
                Dim na As NTFSDrive.NameInformation = att
                na.FileReferenceToParentDirectory = ToUInt64(bytes, p)
                na.MFRNumberOfParentDirectory = na.FileReferenceToParentDirectory And &HFFFFFFFFFFFFUL
                na.CTime = FileTimeToDate(ToUInt64(bytes, p))
                na.ATime = FileTimeToDate(ToUInt64(bytes, p))
                na.MTime = FileTimeToDate(ToUInt64(bytes, p))
                na.RTime = FileTimeToDate(ToUInt64(bytes, p))
                na.AllocatedSize = ToUInt64(bytes, p)
                na.Size = ToUInt64(bytes, p)
                na.DOSFilePermissionsRaw = ToUInt32(bytes, p)
                na.DOSFilePermissions = ToDOSFilePermissions(na.DOSFilePermissionsRaw)
                na.UsedByEAAndReparse = ToUInt32(bytes, p)
                na.FilenameLength = ToByte(bytes, p)
                na.FilenameNamespace = ToByte(bytes, p)
                na.Name = ToUnicodeString(bytes, p, na.FilenameLength)
            Case &H60
                Dim vn As NTFSDrive.VolumeNameInformation = att
                vn.VolumeName = ToUnicodeString(bytes, p, ah.LengthOfTheAttribute \ 2)
            Case &H70
                Dim vi As NTFSDrive.VolumeInformation = att
                vi.First8Bytes = PtrCopy(bytes, p, 8, bytes.Length)
                vi.MajorVersion = ToByte(bytes, p)
                vi.MinorVersion = ToByte(bytes, p)
                vi.FlagsRaw = ToUInt16(bytes, p)
                vi.Flags.Dirty = (vi.FlagsRaw And &H1) <> 0
                vi.Flags.ResizeLogFile = (vi.FlagsRaw And &H2) <> 0
                vi.Flags.UpgradeOnMount = (vi.FlagsRaw And &H4) <> 0
                vi.Flags.MountedOnNT4 = (vi.FlagsRaw And &H8) <> 0
                vi.Flags.DeleteUSNUnderway = (vi.FlagsRaw And &H10) <> 0
                vi.Flags.RepairObjectIDs = (vi.FlagsRaw And &H20) <> 0
                vi.Flags.ModifiedByChkDsk = (vi.FlagsRaw And &H8000) <> 0
                vi.Last4Bytes = PtrCopy(bytes, p, 4, v + ah.LengthOfTheAttribute)
            Case &H80, &HB0, &H100
                If ah.NonResidentFlag = 0 Then
                    att.Data = PtrCopy(bytes, p, ah.LengthOfTheAttribute, v + ah.LengthOfTheAttribute)
                End If
            Case &H90
                Dim ri As NTFSDrive.RootIndexInformation = att
                ri.AttributeType = ToUInt32(bytes, p)
                ri.CollationRule = ToUInt32(bytes, p)
                ri.SizeOfIndexAllocationBytes = ToUInt32(bytes, p)
                ri.ClustersPerIndexRecord = ToByte(bytes, p)
                p += 3
                ' The index header's offsets count from the header itself, at value offset 16.
                ri.HeaderIndex.OffsetToFirstIndexEntry = ToUInt32(bytes, p)
                ri.HeaderIndex.TotalSizeOfIndexEntries = ToUInt32(bytes, p)
                ri.HeaderIndex.AllocatedSizeofIndexEntries = ToUInt32(bytes, p)
                ri.HeaderIndex.FlagsRaw = ToByte(bytes, p)
                ri.HeaderIndex.LargeIndex = (ri.HeaderIndex.FlagsRaw And 1) <> 0
                p = v + 16 + ri.HeaderIndex.OffsetToFirstIndexEntry
                Dim EndOfEntries As Integer = v + 16 + ri.HeaderIndex.TotalSizeOfIndexEntries
                Do Until p >= EndOfEntries
                    If AddIndexEntry(ri.colIndexes, bytes, p) Then Exit Do
                Loop
        End Select

        If mfr.colAttributes.Contains(ah.Description) Then
            mfr.colAttributes.Add(att)
        Else
            mfr.colAttributes.Add(att, ah.Description)
        End If
    End Sub

    ''' <summary>
    ''' Parses the index entry at ptr, adds it to colIndexes unless it is the last-entry marker
    ''' (flag 2), moves ptr to the next entry and returns True at the last entry. The key is a
    ''' $FILE_NAME value; VCNofIndexBuffer is set from the entry's last 8 bytes when flag 1 says it
    ''' has a sub-node.
    ''' </summary>
    Private Function AddIndexEntry(ByVal colIndexes As Collection, ByRef bytes() As Byte, ByRef ptr As Integer) As Boolean
        Dim start As Integer = ptr
        Dim ie As New NTFSDrive.IndexEntry
        ie.MFTReferenceOfTheFile = ToUInt64(bytes, ptr)
        ie.MFRNumber = ie.MFTReferenceOfTheFile And &HFFFFFFFFFFFFUL
        ie.SizeOfThisIndexEntry = ToUInt16(bytes, ptr)
        ie.OffsetToFileName = ToUInt16(bytes, ptr)
        ie.IndexFlagsRaw = ToUInt16(bytes, ptr)
        ie.IndexEntryContainsSubNode = (ie.IndexFlagsRaw And 1) <> 0
        Dim isLast As Boolean = (ie.IndexFlagsRaw And 2) <> 0
        ' A zero size would never move ptr on; the exception ends the caller's entry loop.
        If ie.SizeOfThisIndexEntry = 0 Then Throw New Exception("Index entry size is 0")
        If ie.IndexEntryContainsSubNode Then
            Dim pv As Integer = start + ie.SizeOfThisIndexEntry - 8
            ie.VCNofIndexBuffer = ToUInt64(bytes, pv)
        End If
        ptr = start + ie.SizeOfThisIndexEntry
        If isLast Then Return True

        Dim p As Integer = start + 16
        ie.MFTReferenceParent = ToUInt64(bytes, p)
        ie.CTime = FileTimeToDate(ToUInt64(bytes, p))
        ie.MTime = FileTimeToDate(ToUInt64(bytes, p))
        ie.FileMTime = FileTimeToDate(ToUInt64(bytes, p))
        ie.ATime = FileTimeToDate(ToUInt64(bytes, p))
        ie.AllocatedSizeOfFile = ToUInt64(bytes, p)
        ie.RealSizeOfFile = ToUInt64(bytes, p)
        ie.RealSizeOfFileHumanReadable = Utility.ConvertBytesToString(ie.RealSizeOfFile)
        ie.FileFlagsRaw = ToUInt32(bytes, p)
        p += 4 ' used by EAs and reparse points
        ie.LengthOfFilename = ToByte(bytes, p)
        ie.FilenameNamespace = ToByte(bytes, p)
        ie.Filename = ToUnicodeString(bytes, p, ie.LengthOfFilename)
        colIndexes.Add(ie)
        Return False
    End Function

    ''' <summary>
    ''' Returns a new, unkeyed collection of the entries ordered by file name without regard to
    ''' case, directories ahead of files when DirectoriesFirst is set.
    ''' </summary>
    Function DirSort(ByVal colIndexes As Collection, ByVal DirectoriesFirst As Boolean) As Collection
        Dim lst As New List(Of NTFSDrive.IndexEntry)
        For Each ie As NTFSDrive.IndexEntry In colIndexes
            lst.Add(ie)
        Next
        lst.Sort(Function(a As NTFSDrive.IndexEntry, b As NTFSDrive.IndexEntry)
                     If DirectoriesFirst AndAlso a.Directory <> b.Directory Then
                         Return If(a.Directory, -1, 1)
                     End If
                     Return String.Compare(a.Filename, b.Filename, StringComparison.OrdinalIgnoreCase)
                 End Function)
        Dim col As New Collection
        For Each ie As NTFSDrive.IndexEntry In lst
            col.Add(ie)
        Next
        Return col
    End Function

    ''' <summary>
    ''' An NTFS time counts 100 ns from 1601 in UTC; it is shown in local time. A value no Date can
    ''' hold, as in a damaged record, gives Date.MinValue.
    ''' </summary>
    Private Function FileTimeToDate(ByVal filetime As UInt64) As Date
        Try
            Return Date.FromFileTime(CLng(filetime))
        Catch ex As Exception
            Return Date.MinValue
        End Try
    End Function

    Private Function ToDOSFilePermissions(ByVal raw As UInt32) As NTFSDrive.DOSFilePermissions
        Dim dp As New NTFSDrive.DOSFilePermissions
        dp.Read_Only = (raw And &H1) <> 0
        dp.Hidden = (raw And &H2) <> 0
        dp.System = (raw And &H4) <> 0
        dp.Archive = (raw And &H20) <> 0
        dp.Device = (raw And &H40) <> 0
        dp.Normal = (raw And &H80) <> 0
        dp.Temporary = (raw And &H100) <> 0
        dp.SparseFile = (raw And &H200) <> 0
        dp.ReparsePoint = (raw And &H400) <> 0
        dp.Compressed = (raw And &H800) <> 0
        dp.Offline = (raw And &H1000) <> 0
        dp.NotContentIndexed = (raw And &H2000) <> 0
        dp.Encrypted = (raw And &H4000) <> 0
        Return dp
    End Function

    ''' <summary>
    ''' Undoes the update-sequence fixups of a "FILE" record or "INDX" block read from disk: the
    ''' last 2 bytes of each 512-byte stride hold the update sequence number, and the array at
    ''' header offset 4 (count at offset 6, the USN first) holds the original bytes. A buffer too
    ''' short for its array is left as it is.
    ''' </summary>
    Private Sub ApplyFixups(ByVal bytes() As Byte)
        If bytes.Length < 8 Then Exit Sub
        Dim usa As Integer = System.BitConverter.ToUInt16(bytes, 4)
        Dim count As Integer = System.BitConverter.ToUInt16(bytes, 6)
        If usa + count * 2 > bytes.Length Or (count - 1) * 512 > bytes.Length Then Exit Sub
        For i As Integer = 1 To count - 1
            bytes(i * 512 - 2) = bytes(usa + i * 2)
            bytes(i * 512 - 1) = bytes(usa + i * 2 + 1)
        Next
    End Sub
End Class
End Namespace

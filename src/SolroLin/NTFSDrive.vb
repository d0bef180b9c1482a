' Reads an NTFS volume directly by sector. The constructor loads the boot sector and BIOS
' parameter block, measures the MFT record size, maps the MFT and bitmap extents, and checks the
' volume version; any failure is added to an error list instead of thrown. Later lookups go
' through GetMFTRecord, which turns a record number into a logical sector through the MFT extents,
' then reads, parses and validates the record. Directory listings and file extents walk a path
' down from record 5 through each directory's index root and index allocation blocks. Most read
' and parse steps swallow exceptions, so callers learn of failures from empty results and from the
' Errors property.
Option Strict Off
Option Explicit On

Namespace SolroLin
Partial Public Class NTFSDrive
    ''' <summary>
    ''' Stored upper-case; GetDirectory and GetFileExtents compare the first character of a path
    ''' against it.
    ''' </summary>
    Private _DriveLetter As String
    ''' <summary>
    ''' Collects error messages from construction and from every later call. InitNTFS checks its
    ''' count after each stage to stop early, and reading Errors empties it.
    ''' </summary>
    Private _Error As New ArrayList
    ''' <summary>
    ''' Sector reader used for every disk read here and for mapping logical sectors to physical
    ''' ones.
    ''' </summary>
    Private _ds As DiskSector.Sector
    ''' <summary>
    ''' Extents of the MFT's own $DATA attribute. GetMFTExtents sets it, and every record read
    ''' except record 0 translates through it.
    ''' </summary>
    Private _colMFTExtents As Collection
    ''' <summary>
    ''' Stays Nothing until GetBitmapExtents finds a $DATA attribute in record 6; IsVCNInUse returns
    ''' -1 while it is Nothing.
    ''' </summary>
    Private _colBitmapExtents As Collection = Nothing

    ''' <summary>
    ''' Filled by BootSectorLoad during construction; its BPD bytes are what BPDLoad parses.
    ''' </summary>
    Public BootSector As New clsBootsector
    ''' <summary>
    ''' Filled by BPDLoad, except MFTRecordSize, which InitNTFS sets from GetMFTRecordSize.
    ''' </summary>
    Public BPD As New clsBPD

    ''' <summary>
    ''' All volume checks run here at once. A failed check leaves the later fields unset and puts
    ''' the reason in Errors, so callers should read Errors after constructing.
    ''' </summary>
    Sub New(ByVal DriveLetter As String)
        _DriveLetter = DriveLetter.ToUpper
        _ds = New DiskSector.Sector(_DriveLetter, True, False)
        InitNTFS()
    End Sub

    ''' <summary>
    ''' Returns a copy of the messages and clears the list, so each message is reported once; a
    ''' second read with no new failures returns an empty list.
    ''' </summary>
    Public ReadOnly Property Errors() As ArrayList
        Get
            Dim colTmp As New ArrayList
            For Each s As String In _Error
                colTmp.Add(s)
            Next
            _Error.Clear()
            Return colTmp
        End Get
    End Property

    ''' <summary>
    ''' Runs the stages in dependency order. The BPD comes from the boot sector, the record size
    ''' needs the MFT location from the BPD, the MFT extents need the record size, and records other
    ''' than 0 need the MFT extents. An error from any stage stops the stages after it.
    ''' </summary>
    Private Sub InitNTFS()
        Dim bytBoot() As Byte
        bytBoot = _ds.ReadSector(0, 1)
        ' Anything other than a full 512-byte sector counts as an unreadable boot sector.
        If bytBoot.Length = 512 Then
            BootSectorLoad(bytBoot)
            If _Error.Count <> 0 Then
                Exit Sub
            End If
            BPDLoad(BootSector.BPDAndExtendedBPD)
            If _Error.Count <> 0 Then
                Exit Sub
            End If
            BPD.MFTRecordSize = GetMFTRecordSize()
            ' GetMFTRecordSize returns 0 when it finds no second record header, and this check
            ' catches that along with any size below one 512-byte sector.
            If BPD.MFTRecordSize < 512 Then
                _Error.Add("MFT Record Size is too small")
                Exit Sub
            End If
            ' Must run before any record other than 0 is read, since those reads translate through
            ' _colMFTExtents.
            GetMFTExtents()
            GetBitmapExtents()
            ' Record 3 is read with the same mask as the default, so its $VOLUME_INFORMATION
            ' attribute can be looked up by key. A failed read yields an empty MFR and therefore
            ' the missing-attribute error below.
            Dim mfr As NTFSDrive.MFR = GetMFTRecord(3, 65535)
            If mfr.colAttributes.Contains("$VOLUME_INFORMATION") Then
                Dim vi As NTFSDrive.VolumeInformation = mfr.colAttributes.Item("$VOLUME_INFORMATION")
                Dim strVer As String = vi.MajorVersion & "." & vi.MinorVersion
                ' A version passes only when the major number is at least 3 and the minor number
                ' is at least 1; for example 3.0 fails the minor check and 2.1 fails the major
                ' check.
                If vi.MajorVersion < 3 Then
                    _Error.Add("Only NTFS version 3.1 or later is supported, version is " & strVer)
                    Exit Sub
                ElseIf vi.MinorVersion < 1 Then
                    _Error.Add("Only NTFS version 3.1 or later is supported, version is " & strVer)
                    Exit Sub
                End If
            Else
                _Error.Add("$Volume does not contain $VOLUME_INFORMATION")
                Exit Sub
            End If
        Else
            _Error.Add("Unable to read boot sector")
        End If
    End Sub

    ''' <summary>
    ''' Reads record 6 and keeps the extent collection of its first $DATA attribute for IsVCNInUse.
    ''' Any failure leaves _colBitmapExtents as it was, and no error is recorded.
    ''' </summary>
    Private Sub GetBitmapExtents()
        Try
            Dim mfr As NTFSDrive.MFR = GetMFTRecord(6, 65535)
            ' a is late-bound, so each attribute's header Description is read by name, and only a
            ' match on $DATA is cast to DataInformation.
            For Each a In mfr.colAttributes
                If a.AttributeHeader.Description = "$DATA" Then
                    Dim a2 As NTFSDrive.DataInformation = a
                    _colBitmapExtents = a2.AttributeHeader.colExtents
                    Exit For
                End If
            Next
        Catch ex As Exception
            'do nothing
        End Try
    End Sub

    ''' <summary>
    ''' Record 0 is located directly from the BPD rather than through the extents, so this can run
    ''' before _colMFTExtents exists. GetMFTRecord calls it again to rebuild the map when a record
    ''' fails validation.
    ''' </summary>
    Private Sub GetMFTExtents()
        Dim mfr As NTFSDrive.MFR = GetMFTRecord(0, 128) ' add $DATA
        If mfr.colAttributes.Contains("$DATA") Then
            Dim di As NTFSDrive.DataInformation = mfr.colAttributes.Item("$DATA")
            ' The field takes the attribute's own collection object and replaces any earlier map.
            _colMFTExtents = di.AttributeHeader.colExtents
        Else
            _Error.Add("$MFT does not contain $DATA, unable to get MFT extents")
            Exit Sub
        End If
    End Sub

    ''' <summary>
    ''' Splits the 512-byte sector into fields in layout order: 3 jump bytes, 8 OEM ID bytes, 73 BPD
    ''' bytes, 426 bootstrap bytes and 2 end bytes, which total 512.
    ''' </summary>
    Private Sub BootSectorLoad(ByVal bytes() As Byte)
        Try
            Dim ptr As Integer = 0
            BootSector.OEMName = ""
            BootSector.JumpInstr = PtrCopy(bytes, ptr, 3, 512)
            BootSector.OEMID = PtrCopy(bytes, ptr, 8, 512)

            Dim objdm As New System.Text.ASCIIEncoding
            ' Trimming and removing NUL characters let an ID of NTFS padded with spaces or zeros
            ' match the check below.
            BootSector.OEMName = objdm.GetString(BootSector.OEMID).Trim
            BootSector.OEMName = BootSector.OEMName.Replace(Chr(0), "")
            ' On a mismatch the remaining fields stay unset; InitNTFS sees the error and never
            ' calls BPDLoad.
            If BootSector.OEMName <> "NTFS" Then
                _Error.Add("Not a NTFS Drive")
                Exit Sub
            End If

            BootSector.BPDAndExtendedBPD = PtrCopy(bytes, ptr, 73, 512)
            BootSector.BootstrapCode = PtrCopy(bytes, ptr, 426, 512)
            BootSector.EOS = PtrCopy(bytes, ptr, 2, 512)
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Offsets here count from the start of the BPD copy, which begins at byte 11 of the boot
    ''' sector. Reads are sequential, and each helper takes the next field at ptr. Bytes per sector
    ''' sit at 0, sectors per cluster at 2, the MFT cluster number at 37 (boot byte 48) and the
    ''' serial number at 61 to 68.
    ''' </summary>
    Private Sub BPDLoad(ByVal bytes() As Byte)
        Dim ptr As Integer = 0
        BPD.BytesPerSector = ToUInt16(bytes, ptr)
        BPD.SectorsPerCluster = ToByte(bytes, ptr)
        BPD.ReservedSectors = ToUInt16(bytes, ptr)
        ' Skips bytes 5 to 9, which are not kept.
        ptr += 3
        ptr += 2
        BPD.MediaDescriptor = ToByte(bytes, ptr)
        ' Skips bytes 11 and 12 to reach sectors per track at 13.
        ptr += 2
        BPD.SectorsPerTrack = ToUInt16(bytes, ptr)
        BPD.NumberOfHeads = ToUInt16(bytes, ptr)
        BPD.HiddenSectors = ToUInt32(bytes, ptr)
        ptr += 8 ' not used
        BPD.TotalSectors = ToUInt64(bytes, ptr)
        BPD.LCN_MFT = ToUInt64(bytes, ptr)
        BPD.LCN_MFTMirror = ToUInt64(bytes, ptr)
        BPD.ClustersPerFileRecordSegment = ToUInt32(bytes, ptr)
        BPD.ClustersPerIndexBlock = ToUInt32(bytes, ptr)
        BPD.VolumeSerialNumberRaw = PtrCopy(bytes, ptr, 8, 512)
        Dim sb As New Text.StringBuilder
        ' Bytes are printed from last to first, so the little-endian serial reads most significant
        ' first; raw bytes 01 02 03 04 05 06 07 08 become 0807060504030201.
        For u8 As Int16 = 7 To 0 Step -1
            sb.AppendFormat("{0:X2}", BPD.VolumeSerialNumberRaw(u8))
        Next
        BPD.VolumeSerialNumberHex = sb.ToString.Trim
    End Sub

    ''' <summary>
    ''' Finds the record size by scanning. It checks that the MFT's first sector starts with the
    ''' record signature, then looks at each of the next eight sectors for the next signature; the
    ''' size is that sector distance times bytes per sector. With 512-byte sectors and the next
    ''' signature at +2, the size is 1024. If none of the eight sectors has it, 0 is returned.
    ''' </summary>
    Private Function GetMFTRecordSize() As Long
        Dim u16 As UInt16 = 0
        Try
            ' The MFT's cluster number times sectors per cluster gives its first logical sector;
            ' for example, cluster 786432 with 8 sectors per cluster is sector 6291456.
            Dim mft As UInt64 = BPD.LCN_MFT * BPD.SectorsPerCluster
            Dim b() As Byte = _ds.ReadSector(mft, 1)
            If b.Length = 512 Then
                Dim u32 As UInt32
                ' The signature is compared as a little-endian 32-bit value taken from the first
                ' four bytes.
                u32 = System.BitConverter.ToUInt32(b, 0)
                If u32 = &H454C4946 Then ' "FILE"
                    For u8 As Byte = 1 To 8 ' up to 4K
                        b = _ds.ReadSector(mft + u8, 1)
                        If b.Length = 512 Then
                            u32 = System.BitConverter.ToUInt32(b, 0)
                            If u32 = &H454C4946 Then ' "FILE"
                                u16 = u8 * BPD.BytesPerSector
                                Exit For
                            End If
                        Else
                            ' A short read on one candidate sector is recorded, and the scan goes
                            ' on to the next sector.
                            _Error.Add("Unable to read MFT sector + " & u8)
                        End If
                    Next
                Else
                    _Error.Add("Unable to read MFT sector")
                End If
            Else
                _Error.Add("Unable to read MFT sector")
            End If
        Catch ex As Exception
            _Error.Add("Unable to calculate MFT record size")
        End Try
        Return u16
    End Function

    ''' <summary>
    ''' Only the header flags are checked, and the record is read with mask 0. The function returns
    ''' False when the flag is clear, when the read fails (the empty MFR has no flags set) or when
    ''' an exception occurs, since False is the function's default value.
    ''' </summary>
    Public Function GetIsDirectoryByMFR(ByVal record As UInt64) As Boolean
        Try
            Dim MFR As NTFSDrive.MFR = GetMFTRecord(record, 0)
            If MFR.MFRHeader.Flags.Directory Then
                Return True
            End If
        Catch ex As Exception
        End Try
    End Function

    ''' <summary>
    ''' Walks an absolute path one component at a time from record 5. It lists each directory with
    ''' GetDirectoryByMFR, follows the index entry whose name matches, and returns the listing for
    ''' the last component. A path on another drive, any unmatched component or a parse failure
    ''' returns an empty Collection.
    ''' </summary>
    Public Function GetDirectory(ByVal path As String, ByVal ReplaceIndexNameWithMFRNameAndDedupe As Boolean, ByVal Sort As Boolean, ByVal DirectoriesFirst As Boolean) As Collection
        Dim col As New Collection
        Dim MFR As UInt64 = 0
        ' Upper-casing here, and upper-casing each entry name below, makes the component match
        ' case-insensitive.
        path = path.ToUpper
        Try
            ' A trailing backslash is dropped so that C:\DIR\ and C:\DIR split the same way; an
            ' empty path throws here and ends in the empty result.
            If path.Substring(path.Length - 1, 1) = "\" Then
                path = path.Substring(0, path.Length - 1)
            End If
            If path.Substring(0, 1) <> _DriveLetter.ToUpper Then
                _Error.Add("GetDirectory path is not on this volume")
                Return col
            End If
            ' Drops the drive letter and colon; C: alone becomes empty and then the root path.
            path = path.Substring(2)
            If path = "" Then
                path = "\"
            End If
            ' The leading backslash makes element 0 empty, so components start at index 1.
            ' \WINDOWS\SYSTEM32 splits into an empty string, WINDOWS and SYSTEM32, and the root \
            ' splits into two empty strings, which gives one pass.
            Dim strPath() As String = path.Split("\")
            MFR = 5
            Dim i As Int64
            For i = 1 To strPath.Length - 1
                ' The directory flag is requested only for the root listing. The name and sort
                ' options still apply to every intermediate directory listed.
                Dim colDir As Collection = GetDirectoryByMFR(MFR, path = "\", ReplaceIndexNameWithMFRNameAndDedupe, Sort, DirectoriesFirst)
                ' For the root path, the first listing of record 5 is the result.
                If path = "\" Then
                    Return colDir
                Else
                    Dim notFound As Boolean = True
                    For Each ie As NTFSDrive.IndexEntry In colDir
                        If ie.Filename.ToUpper = strPath(i) Then
                            notFound = False
                            MFR = ie.MFRNumber
                            ' A match on an intermediate component moves MFR to that entry's
                            ' record and goes on to the next component; a match on the last
                            ' component returns that record's listing with the directory flag set.
                            If i <> strPath.Length - 1 Then
                                Exit For
                            Else
                                Return GetDirectoryByMFR(ie.MFRNumber, True, ReplaceIndexNameWithMFRNameAndDedupe, Sort, DirectoriesFirst)
                            End If
                        End If
                    Next
                    If notFound Then
                        Return col
                    End If
                End If
            Next
        Catch ex As Exception
        End Try
        Return col
    End Function

    ''' <summary>
    ''' Builds a directory listing for one record. Entries from $INDEX_ROOT come first, then entries
    ''' parsed from every INDX block of a non-resident $INDEX_ALLOCATION. Next come optional lookups
    ''' of each child record for the directory flag and the longest name, and last an optional sort
    ''' through DirSort.
    ''' </summary>
    Public Function GetDirectoryByMFR(ByVal record As UInt64, ByVal AddDirectoryFlag As Boolean, ByVal ReplaceIndexNameWithMFRNameAndDedupe As Boolean, ByVal Sort As Boolean, ByVal DirectoriesFirst As Boolean) As Collection
        Dim colIndexes As Collection = New Collection
        ' A failed read returns an empty MFR, which has no $INDEX_ROOT and so gives an empty
        ' listing.
        Dim MFR As NTFSDrive.MFR = GetMFTRecord(record)
        If MFR.colAttributes.Contains("$INDEX_ROOT") Then
            Dim indxRoot As NTFSDrive.RootIndexInformation = MFR.colAttributes.Item("$INDEX_ROOT")
            ' colIndexes is the root attribute's own collection, so entries from the blocks are
            ' appended to it rather than to a copy.
            colIndexes = indxRoot.colIndexes
            If MFR.colAttributes.Contains("$INDEX_ALLOCATION") Then
                Dim indxAlloc As NTFSDrive.IndexAllocation = MFR.colAttributes.Item("$INDEX_ALLOCATION")
                If indxAlloc.AttributeHeader.NonResidentFlag Then
                    Dim objdm As New System.Text.ASCIIEncoding
                    Dim indxHdr As New NTFSDrive.IndexBlockHeader
                    For Each ext As NTFSDrive.Extent In indxAlloc.AttributeHeader.colExtents
                        ' Each index block spans SizeOfIndexAllocationBytes. With 4096-byte blocks
                        ' and 512-byte sectors, 8 sectors are read per block, and the loop steps 8
                        ' sectors at a time through each extent's inclusive sector range.
                        Dim indxAllocSectorsPerExtent As Int64 = Math.Round(indxRoot.SizeOfIndexAllocationBytes / BPD.BytesPerSector)
                        For i As UInt64 = ext.FirstSector To ext.LastSector Step indxAllocSectorsPerExtent
                            Dim bytIndx() As Byte = Nothing
                            bytIndx = _ds.ReadSector(i, indxAllocSectorsPerExtent)
                            ' Fixups are applied to the raw block before any header field is read.
                            ApplyFixups(bytIndx)
                            If bytIndx.Length > 0 Then
                                Dim ptr As Integer = 0
                                ' The first 4 bytes name the block type; blocks that do not read
                                ' INDX fall to Case Else and are skipped.
                                Dim bytfileHeader() As Byte = PtrCopy(bytIndx, ptr, 4, BPD.MFTRecordSize)
                                indxHdr.Type = objdm.GetString(bytfileHeader).Trim
                                Select Case indxHdr.Type
                                    Case "INDX"
                                        indxHdr.OffsetUpdateSequence = ToUInt16(bytIndx, ptr)
                                        indxHdr.SizeUpdateSequenceInWords = ToUInt16(bytIndx, ptr)
                                        indxHdr.LogFileSequenceNumberLSN = ToUInt64(bytIndx, ptr)
                                        indxHdr.VCNOfThisIndexBufferInTheIndexAllocation = ToUInt64(bytIndx, ptr)

                                        ' PtrPos marks byte 24, where the node header starts. The
                                        ' entry offset and size are stored relative to it, so both
                                        ' are rebased to block offsets; for example, an entry
                                        ' offset of 40 becomes 64, and a size of 1000 puts the end
                                        ' at 1024.
                                        Dim PtrPos As Integer = ptr
                                        indxHdr.OffsetToTheIndexEntries = ToUInt32(bytIndx, ptr)
                                        indxHdr.OffsetToTheIndexEntries += PtrPos

                                        indxHdr.SizeOfTheIndexEntries = ToUInt32(bytIndx, ptr)
                                        Dim EndOfEntries As Integer
                                        EndOfEntries = PtrPos + indxHdr.SizeOfTheIndexEntries
                                        indxHdr.AllocatedSizeOfTheIndexEntries = ToUInt32(bytIndx, ptr)
                                        indxHdr.OneIfNotLeafNode = ToByte(bytIndx, ptr)
                                        ' Skips the three bytes after the leaf flag to reach byte
                                        ' 40.
                                        ptr += 3
                                        indxHdr.UpdateSequenceNumber = ToUInt16(bytIndx, ptr)
                                        indxHdr.UpdateSequenceArray = PtrCopy(bytIndx, ptr, ((indxHdr.SizeUpdateSequenceInWords - 1) * 2), BPD.MFTRecordSize)

                                        ' Parsing jumps to the first entry, past the update
                                        ' sequence array.
                                        ptr = indxHdr.OffsetToTheIndexEntries
                                        Dim blnContinue As Boolean = False
                                        Try
                                            ' AddIndexEntry adds entries starting at ptr and
                                            ' returns True to stop early. Otherwise the loop ends
                                            ' at the end of the entries; an exception ends this
                                            ' block silently and keeps the entries already added.
                                            Do Until ptr >= EndOfEntries Or blnContinue = True
                                                blnContinue = AddIndexEntry(colIndexes, bytIndx, ptr)
                                            Loop
                                        Catch ex As Exception
                                        End Try
                                    Case Else
                                End Select
                            End If
                        Next
                    Next
                End If
            End If
        End If

        ' Keyed by the final file name, so only the first entry for each name is kept.
        Dim colDedupe As New Collection
        ' Each child record is read only when the directory flag or name replacement is wanted,
        ' since this costs one record read per entry.
        If AddDirectoryFlag Or ReplaceIndexNameWithMFRNameAndDedupe Then
            For Each indx As NTFSDrive.IndexEntry In colIndexes
                Try
                    Dim MFRChild As NTFSDrive.MFR = GetMFTRecord(indx.MFRNumber, 48) ' add StandardInfo, Name Info
                    If AddDirectoryFlag Then
                        If MFRChild.MFRHeader.Flags.Directory Then
                            indx.Directory = True
                        End If
                    End If
                    If ReplaceIndexNameWithMFRNameAndDedupe Then
                        Dim strName As String = ""
                        For Each a In MFRChild.colAttributes
                            If a.AttributeHeader.Description = "$FILE_NAME" Then
                                ' Names in namespace 2 are ignored. Among the rest the longest
                                ' name wins, and a tie keeps the first one seen.
                                If a.FilenameNamespace <> 2 Then
                                    If a.Name.Length > strName.Length Then
                                        strName = a.Name
                                    End If
                                End If
                            End If
                        Next
                        ' An entry whose record gives no usable name, or whose lookup throws, is
                        ' left out of colDedupe, so it drops out of the result when names are
                        ' replaced.
                        If strName <> "" Then
                            indx.Filename = strName
                            ' VB Collection keys compare without regard to case, so names that
                            ' differ only in case count as duplicates.
                            If colDedupe.Contains(indx.Filename) = False Then
                                colDedupe.Add(indx, indx.Filename)
                            End If
                        End If
                    End If
                Catch ex As Exception
                End Try
            Next
        End If
        If ReplaceIndexNameWithMFRNameAndDedupe Then
            colIndexes = colDedupe
        End If
        If Sort Then
            Return DirSort(colIndexes, DirectoriesFirst)
        Else
            Return colIndexes
        End If
    End Function

    ''' <summary>
    ''' Resolves a full file path to the sector ranges that hold the file's data. The path is walked
    ''' from record 5 through plain index listings, and then the file's $DATA attribute is read.
    ''' Non-resident data returns the attribute's extents, and resident data returns one extent
    ''' covering the MFT record itself. Any failure gives an empty Collection.
    ''' </summary>
    Public Function GetFileExtents(ByVal filespec As String) As Collection
        Dim col As New Collection
        Dim MFR As UInt64 = 0
        filespec = filespec.ToUpper
        Try
            ' Unlike in GetDirectory, element 0 keeps the drive part: C:\DIR\FILE.TXT splits into
            ' C:, DIR and FILE.TXT. A trailing backslash leaves an empty last component, which
            ' never matches.
            Dim strPath() As String = filespec.Split("\")
            If strPath(0).Substring(0, 1) <> _DriveLetter.ToUpper Then
                _Error.Add("GetFileExtents Filespec is not on this volume")
                Return col
            End If
            MFR = 5
            Dim i As Int64
            Dim blnFileFound As Boolean = False
            For i = 1 To strPath.Length - 1
                ' These listings skip the child-record lookups, so matching uses the names stored
                ' in the index entries themselves.
                Dim seg As Collection = GetDirectoryByMFR(MFR, False, False, False, False)
                Dim notFound As Boolean = True
                For Each ie As NTFSDrive.IndexEntry In seg
                    If ie.Filename.ToUpper = strPath(i) Then
                        notFound = False
                        MFR = ie.MFRNumber
                        If i <> strPath.Length - 1 Then
                            Exit For
                        Else
                            ' Only a match on the last component marks the file as found; a path
                            ' of just the drive has no components and returns empty.
                            blnFileFound = True
                            Exit For
                        End If
                    End If
                Next
                If notFound Then
                    Exit For
                End If
            Next
            If blnFileFound = False Then
                Return col
            End If
            Dim fileMFR As NTFSDrive.MFR = GetMFTRecord(MFR)
            Try
                ' Item throws when the record has no $DATA attribute, and the inner Catch turns
                ' that into an empty result.
                Dim datamfr As NTFSDrive.DataInformation = fileMFR.colAttributes.Item("$DATA")
                If datamfr.AttributeHeader.NonResidentFlag = 0 Then ' resident
                    Dim e As New NTFSDrive.Extent
                    e.DataIsResidentInMFR = True
                    ' Resident data lives inside the record, so the extent spans the record's own
                    ' sectors. A record at sector 6291460, with 1024-byte records and 512-byte
                    ' sectors, gives FirstSector 6291460 and LastSector 6291461.
                    e.FirstSector = fileMFR.LogicalSectorStart
                    e.LastSector = Math.Round(e.FirstSector + (BPD.MFTRecordSize / BPD.BytesPerSector) - 1)
                    e.dictPhysicalFirstSectorOffsets = _ds.LogicalSectorToPhysicalSector(e.FirstSector, BPD.BytesPerSector)
                    e.dictPhysicalLastSectorOffsets = _ds.LogicalSectorToPhysicalSector(e.LastSector, BPD.BytesPerSector)
                    col.Add(e)
                    Return col
                Else
                    ' Returns the attribute's own collection, not a copy.
                    Return datamfr.AttributeHeader.colExtents
                End If
            Catch ex As Exception
                Return col
            End Try
        Catch ex As Exception
        End Try
        Return col
    End Function

    ''' <summary>
    ''' Looks up a cluster's bit in the volume bitmap and returns 1 if it is set, 0 if it is clear,
    ''' and -1 if the bitmap extents are unknown or the sector translation fails. Each 512-byte
    ''' bitmap sector holds 4096 bits, so the VCN splits into a sector index, a byte within that
    ''' sector and a bit within that byte; VCN 10000 gives sector 2, byte 226 and bit 0.
    ''' </summary>
    Public Function IsVCNInUse(ByVal VCN As UInt64) As Int64
        Dim retVal As Int64 = -1
        Dim myVCN As UInt64 = VCN
        Dim ByteOffsetInUse As UInt64 = Math.Floor(myVCN / 4096)

        myVCN = System.Convert.ToUInt64(myVCN - (ByteOffsetInUse * 4096))
        Dim ByteOffsetInByteInUse As Int64 = Math.Floor(myVCN / 8)

        myVCN = System.Convert.ToUInt64(myVCN - (ByteOffsetInByteInUse * 8))
        Dim BitOffsetInByteInUse As Int64 = CLng(myVCN)

        If _colBitmapExtents IsNot Nothing Then
            Dim blnError As Boolean
            ' The sector index counts from the start of the bitmap's data, so it is mapped through
            ' the bitmap extents to a logical sector before the read.
            Dim TranslatedSector As UInt64 = TranslateExtentSector(ByteOffsetInUse, _colBitmapExtents, blnError)
            If blnError = False Then
                Dim b() As Byte = _ds.ReadSector(TranslatedSector, 1)
                Dim bInUse As Byte = b(ByteOffsetInByteInUse)
                Dim boolInUseVal As Boolean = True
                ' Bit offset 0 is tested against &H1, as the $Bitmap counts bits from the least
                ' significant end of each byte.
                Select Case BitOffsetInByteInUse
                    Case 0 : boolInUseVal = CBool(bInUse And &H1)
                    Case 1 : boolInUseVal = CBool(bInUse And &H2)
                    Case 2 : boolInUseVal = CBool(bInUse And &H4)
                    Case 3 : boolInUseVal = CBool(bInUse And &H8)
                    Case 4 : boolInUseVal = CBool(bInUse And &H10)
                    Case 5 : boolInUseVal = CBool(bInUse And &H20)
                    Case 6 : boolInUseVal = CBool(bInUse And &H40)
                    Case 7 : boolInUseVal = CBool(bInUse And &H80)
                End Select
                If boolInUseVal = True Then
                    retVal = 1
                Else
                    retVal = 0
                End If
            Else
                _Error.Add("Translate extent returned error in IsVCNInUse, most likely a VCN was requested that exceeded extents mapping.")
            End If
        End If
        Return retVal
    End Function

    ''' <summary>
    ''' Maps a sector counted from the start of an attribute's data to a logical sector by walking
    ''' the extents in order. The first extent adds its FirstSector. Each extent that misses adds
    ''' the gap from the previous extent's end, taken as its LastSector rounded down to even, minus
    ''' 2. With extents 100-199 and 300-399, sector 50 gives 150; sector 120 gives 220, misses, and
    ''' becomes 220 + (300 - 198) - 2 = 320.
    ''' </summary>
    Public Function TranslateExtentSector(ByVal sector As UInt64, ByVal colExtents As Collection, ByRef TranslateError As Boolean) As UInt64
        Dim retVal As UInt64 = sector
        Dim translatedSector As UInt64 = sector  ' Note: translated sector is the sector occurance over *all* extents.
        '                                               sector might be the occurance over one extent and no relation to
        '                                               translated sector.

        Try
            Dim blnSkip As Boolean = True
            Dim blnSkipped As Boolean = False
            Dim LastExtentSize As UInt64
            For Each ext As NTFSDrive.Extent In colExtents

                ' note that skip is just to check if the first pass is the partial partition
                If blnSkip Then
                    translatedSector += ext.FirstSector
                    blnSkip = False
                End If

                ' if a partial partition, determine if sector lands in it by virtue of 1) == (since it is size - 1)
                ' and 2) < the next full size extent (which always is a full extent since it is veritcal expanded)

                ' if so, return the translated sector taking into account the partial partition and continuation
                ' of full partition extents.
                If blnSkipped Then
                    translatedSector += ((ext.FirstSector - LastExtentSize) - 2)
                    blnSkipped = False
                End If

                ' Extent ranges are inclusive at both ends.
                If translatedSector >= ext.FirstSector And translatedSector <= ext.LastSector Then
                    Return translatedSector
                Else
                    blnSkipped = True
                    LastExtentSize = ext.LastSector
                    Do Until LastExtentSize Mod 2 = 0
                        LastExtentSize -= 1
                    Loop
                End If

            Next
            ' blnSkipped is True only when the last extent visited missed. When every extent
            ' misses, the error is raised and the input sector comes back unchanged; an empty
            ' collection gives no error and also returns the input sector.
            TranslateError = blnSkipped
        Catch ex As Exception
            ' A collection of Nothing throws on the loop and ends here, returning the input
            ' sector.
            TranslateError = True
        End Try
        Return retVal
    End Function

    ''' <summary>
    ''' Every record read other than record 0 goes through here, so each depends on GetMFTExtents
    ''' having filled _colMFTExtents.
    ''' </summary>
    Private Function TranslateMFTSector(ByVal sector As UInt64, ByRef TranslateError As Boolean) As UInt64
        Return TranslateExtentSector(sector, _colMFTExtents, TranslateError)
    End Function

    ''' <summary>
    ''' Reads a record and accepts it only if it starts with the FILE signature and, for records
    ''' above 16, stores its own record number. A rejected or failed read returns a new empty MFR
    ''' rather than Nothing, so callers can test colAttributes without a null check.
    ''' </summary>
    Public Function GetMFTRecord(ByVal recordNumber As UInt64, Optional ByVal attributeMask As UInt32 = &HFFFFUI) As NTFSDrive.MFR
        Try
            Dim mfr As NTFSDrive.MFR = Nothing
            Dim blnErr As Boolean
            mfr = GetMFTRecordInner(recordNumber, attributeMask)
            If mfr.MFRHeader.Type <> "FILE" Then
                blnErr = True
            ElseIf recordNumber > 16 Then
                If mfr.MFRHeader.MFTRecordNumber <> recordNumber Then
                    blnErr = True
                Else
                    blnErr = False
                End If
            Else
                blnErr = False
            End If
            ' If the check fails for a record other than 0, the MFT extents are rebuilt from record
            ' 0 and the read is tried once more. The retry checks the record number for every record.
            If blnErr And recordNumber <> 0 Then
                ' GetMFTExtents reads record 0, which never retries, so this cannot recurse
                ' further.
                GetMFTExtents()
                mfr = GetMFTRecordInner(recordNumber, attributeMask)
                If mfr.MFRHeader.Type <> "FILE" Then
                    blnErr = True
                Else
                    If mfr.MFRHeader.MFTRecordNumber <> recordNumber Then
                        blnErr = True
                    Else
                        blnErr = False
                    End If
                End If
            End If
            If blnErr Then
                Return New NTFSDrive.MFR
            Else
                Return mfr
            End If
        Catch ex As Exception
        End Try
        Return New NTFSDrive.MFR
    End Function

    ''' <summary>
    ''' Computes the record's logical sector, reads MFTRecordSize bytes, applies fixups, parses the
    ''' header and then walks the attributes. Problems are logged, and an MFR holding only the
    ''' fields filled so far is returned; GetMFTRecord does the validation.
    ''' </summary>
    Private Function GetMFTRecordInner(ByVal recordNumber As UInt64, Optional ByVal attributeMask As UInt32 = &HFFFFUI) As NTFSDrive.MFR
        Dim mfr As NTFSDrive.MFR = New NTFSDrive.MFR
        Try
            Dim mft As UInt64 = BPD.LCN_MFT * BPD.SectorsPerCluster
            Dim LogicalSector As UInt64
            Dim blnTransError As Boolean
            If recordNumber = 0 Then ' $MFT record 0 is on consecutive sectors because it requires an extents mapping which is what ultimately we are looking for...
                ' Record 0 starts at the MFT's first sector, the same sector GetMFTRecordSize
                ' read.
                LogicalSector = (mft + (recordNumber * (BPD.MFTRecordSize / BPD.BytesPerSector)))
            Else
                ' Other records translate their sector offset within the MFT; with 1024-byte
                ' records and 512-byte sectors, record 3 is sector 6 of the MFT's data.
                LogicalSector = TranslateMFTSector((recordNumber * (BPD.MFTRecordSize / BPD.BytesPerSector)), blnTransError)
            End If
            If blnTransError = False Then
                Dim ptr As Integer = 0
                Dim objdm As New System.Text.ASCIIEncoding
                mfr.LogicalSectorStart = LogicalSector
                mfr.dictPhysicalSectorStart = _ds.LogicalSectorToPhysicalSector(LogicalSector, BPD.BytesPerSector)
                ' The sector count comes from a floating-point division converted on assignment;
                ' it is a whole number when the record size is a multiple of the sector size.
                mfr.NumberOfSectors = (BPD.MFTRecordSize / BPD.BytesPerSector)
                Dim b() As Byte = _ds.ReadSector(LogicalSector, (BPD.MFTRecordSize / BPD.BytesPerSector))
                ApplyFixups(b)
                ' A short read is logged, and the record comes back with no header parsed, so
                ' GetMFTRecord rejects it.
                If b.Length = BPD.MFTRecordSize Then
                    Dim bytfileHeader() As Byte = PtrCopy(b, ptr, 4, BPD.MFTRecordSize)
                    mfr.MFRHeader.Type = objdm.GetString(bytfileHeader).Trim
                    Select Case mfr.MFRHeader.Type
                        Case "FILE"
                            mfr.MFRHeader.OffsetUpdateSequence = ToUInt16(b, ptr)
                            mfr.MFRHeader.SizeUpdateSequenceInWords = ToUInt16(b, ptr)
                            mfr.MFRHeader.LogFileSequenceNumberLSN = ToUInt64(b, ptr)
                            mfr.MFRHeader.SequenceNumber = ToUInt16(b, ptr)
                            mfr.MFRHeader.HardLinkCount = ToUInt16(b, ptr)
                            mfr.MFRHeader.OffsetUpdateSequenceArray = ToUInt16(b, ptr)
                            mfr.MFRHeader.FlagsRaw = ToUInt16(b, ptr)
                            ' Flag value 1 sets InUse and value 2 sets Directory; other bits are
                            ' kept only in FlagsRaw.
                            If mfr.MFRHeader.FlagsRaw And 1 Then
                                mfr.MFRHeader.Flags.InUse = True
                            End If
                            If mfr.MFRHeader.FlagsRaw And 2 Then
                                mfr.MFRHeader.Flags.Directory = True
                            End If
                            mfr.MFRHeader.FileSize = ToUInt32(b, ptr)
                            mfr.MFRHeader.AllocatedSize = ToUInt32(b, ptr)
                            mfr.MFRHeader.BaseFileRecord = ToUInt64(b, ptr)
                            mfr.MFRHeader.NextAttributeID = ToUInt16(b, ptr)
                            ' The fields before this end at byte 42, and rounding up to 4 puts the
                            ' record number at byte 44.
                            AlignToBoundary(ptr, 4)
                            mfr.MFRHeader.MFTRecordNumber = ToUInt32(b, ptr)
                            mfr.MFRHeader.UpdateSequenceNumber = ToUInt16(b, ptr)
                            mfr.MFRHeader.UpdateSequenceArray = PtrCopy(b, ptr, ((mfr.MFRHeader.SizeUpdateSequenceInWords - 1) * 2), BPD.MFTRecordSize)

                            ' The attribute walk starts at the offset read from bytes 20 and 21 of
                            ' the header.
                            ptr = mfr.MFRHeader.OffsetUpdateSequenceArray
                            Try
                                ' Stops when ptr passes the record size or the next four bytes are
                                ' all ones. An exception, such as a read past the buffer, also
                                ' ends the walk and keeps the attributes already added.
                                Do Until ptr > BPD.MFTRecordSize Or System.BitConverter.ToUInt32(b, ptr) = &HFFFFFFFFUI
                                    AddMFTAttribute(mfr, b, ptr, attributeMask)
                                Loop
                            Catch ex As Exception
                            End Try
                        Case Else
                    End Select
                Else
                    _Error.Add("Failed to get MFT record bytes")
                End If
            Else
                _Error.Add("Failed to get MFT record bytes, extent translate returned error, most likely request past extent mapping")
            End If
        Catch ex As Exception
        End Try
        Return mfr
    End Function

    ''' <summary>
    ''' Rounds ptr up to the next multiple of boundary, for example 42 to 44 for a boundary of 4. A
    ''' value already aligned is unchanged, and a boundary of 0 throws.
    ''' </summary>
    Private Sub AlignToBoundary(ByRef ptr As Integer, ByVal boundary As Integer)
        Do While (ptr Mod boundary) <> 0
            ptr += 1
        Loop
    End Sub

    ''' <summary>
    ''' Reads exactly NumberOfCharacters characters from ptr through ToChar; if a read throws, the
    ''' characters gathered so far are returned.
    ''' </summary>
    Function ToUnicodeString(ByRef bytes() As Byte, ByRef ptr As Integer, ByVal NumberOfCharacters As Integer)
        Dim strTmp As String = ""
        Try
            For c As Integer = 1 To NumberOfCharacters
                strTmp &= ToChar(bytes, ptr)
            Next
        Catch ex As Exception
        End Try
        Return strTmp
    End Function

    ''' <summary>
    ''' Reads characters until a NUL or until MaxCharacters reads; the NUL is consumed from ptr but
    ''' not added. With MaxCharacters of 0 or less, only a NUL or a failed read ends the loop, and a
    ''' failed read returns what was gathered.
    ''' </summary>
    Function ToNullTerminatedUnicodeString(ByRef bytes() As Byte, ByRef ptr As Integer, ByVal MaxCharacters As Long)
        Dim strTmp As String = ""
        Dim LoopCount As Long = 0
        Try
            Dim c As Char
            Do
                c = ToChar(bytes, ptr)
                If c <> Chr(0) Then
                    strTmp &= c
                End If
                LoopCount += 1
            Loop Until c = Chr(0) Or LoopCount = MaxCharacters
        Catch ex As Exception
        End Try
        Return strTmp
    End Function

#Region "Class Objects"
    ''' <summary>
    ''' Raw boot sector fields in on-disk order. BootSectorLoad fills them, and every field after
    ''' OEMID stays Nothing when the OEM ID is not NTFS.
    ''' </summary>
    Class clsBootsector
        Public JumpInstr() As Byte
        Public OEMID() As Byte
        Public OEMName As String
        Public BPDAndExtendedBPD() As Byte
        Public BootstrapCode() As Byte
        Public EOS() As Byte

        ''' <summary>
        ''' tabLevel is ByRef: it is raised for the body and lowered again, so the caller's value
        ''' ends unchanged. Every ToString in this file follows the same pattern and nests by
        ''' passing tabLevel down.
        ''' </summary>
        Function ToString(ByRef tabLevel As Long) As String
            Dim tmpstr As String = ""

            tmpstr &= Utility.AddToStringLine(tabLevel, "Boot Sector {")
            tabLevel += 1
            tmpstr &= Utility.AddToStringKVLine(tabLevel, "JumpInstr", JumpInstr)
            tmpstr &= Utility.AddToStringKVLine(tabLevel, "OEMID", OEMID)
            tmpstr &= Utility.AddToStringKVLine(tabLevel, "OEMName", OEMName)
            tmpstr &= Utility.AddToStringKVLine(tabLevel, "BPDAndExtendedBPD", BPDAndExtendedBPD)
            tmpstr &= Utility.AddToStringKVLine(tabLevel, "BootstrapCode", BootstrapCode)
            tmpstr &= Utility.AddToStringKVLine(tabLevel, "EOS", EOS)
            tabLevel -= 1
            tmpstr &= Utility.AddToStringLine(tabLevel, "}") & vbCrLf

            Return tmpstr
        End Function
    End Class

    ''' <summary>
    ''' Parsed BPD values; MFTRecordSize is not read from the BPD but measured by GetMFTRecordSize.
    ''' </summary>
    Class clsBPD
        Public BytesPerSector As UInt16                 ' BPD
        Public SectorsPerCluster As Byte                ' BPD
        Public ReservedSectors As UInt16                ' BPD
        Public MediaDescriptor As Byte                  ' BPD
        Public SectorsPerTrack As UInt16                ' BPD
        Public NumberOfHeads As UInt16                  ' BPD
        Public HiddenSectors As UInt32                  ' BPD
        Public TotalSectors As UInt64                   ' Extended
        Public LCN_MFT As UInt64                        ' Extended
        Public LCN_MFTMirror As UInt64                  ' Extended
        ''' <summary>
        ''' Kept as read. This file's record and index reads size themselves from MFTRecordSize and
        ''' SizeOfIndexAllocationBytes instead.
        ''' </summary>
        Public ClustersPerFileRecordSegment As UInt32   ' Extended
        Public ClustersPerIndexBlock As UInt32          ' Extended
        Public VolumeSerialNumberRaw() As Byte          ' Extended
        Public VolumeSerialNumberHex As String          ' Extended
        Public MFTRecordSize As UInt16

        ''' <summary>
        ''' Prints the BPD and the extended BPD as two braced blocks at the same level.
        ''' </summary>
        Function ToString(ByRef tabLevel As Long) As String
            Dim tmpstr As String = ""

            tmpstr &= Utility.AddToStringLine(tabLevel, "BIOS Parameter Block {")
            tabLevel += 1
            tmpstr &= Utility.AddToStringKVLine(tabLevel, "BytesPerSector", BytesPerSector)
            tmpstr &= Utility.AddToStringKVLine(tabLevel, "SectorsPerCluster", SectorsPerCluster)
            tmpstr &= Utility.AddToStringKVLine(tabLevel, "ReservedSectors", ReservedSectors)
            tmpstr &= Utility.AddToStringKVLine(tabLevel, "MediaDescriptor", MediaDescriptor)
            tmpstr &= Utility.AddToStringKVLine(tabLevel, "SectorsPerTrack", SectorsPerTrack)
            tmpstr &= Utility.AddToStringKVLine(tabLevel, "NumberOfHeads", NumberOfHeads)
            tmpstr &= Utility.AddToStringKVLine(tabLevel, "HiddenSectors", HiddenSectors)
            tabLevel -= 1
            tmpstr &= Utility.AddToStringLine(tabLevel, "}") & vbCrLf

            tmpstr &= Utility.AddToStringLine(tabLevel, "Extended BIOS Parameter Block {")
            tabLevel += 1
            tmpstr &= Utility.AddToStringKVLine(tabLevel, "TotalSectors", TotalSectors)
            tmpstr &= Utility.AddToStringKVLine(tabLevel, "LCN_MFT", LCN_MFT)
            tmpstr &= Utility.AddToStringKVLine(tabLevel, "LCN_MFTMirror", LCN_MFTMirror)
            tmpstr &= Utility.AddToStringKVLine(tabLevel, "ClustersPerFileRecordSegment", ClustersPerFileRecordSegment)
            tmpstr &= Utility.AddToStringKVLine(tabLevel, "ClustersPerIndexBlock", ClustersPerIndexBlock)
            tmpstr &= Utility.AddToStringKVLine(tabLevel, "VolumeSerialNumberRaw", VolumeSerialNumberRaw)
            tmpstr &= Utility.AddToStringKVLine(tabLevel, "VolumeSerialNumberHex", VolumeSerialNumberHex)
            tmpstr &= Utility.AddToStringKVLine(tabLevel, "MFTRecordSize", MFTRecordSize)

            tabLevel -= 1
            tmpstr &= Utility.AddToStringLine(tabLevel, "}") & vbCrLf

            Return tmpstr
        End Function
    End Class

    ''' <summary>
    ''' Decoded from the header's raw flags by GetMFTRecordInner; both stay False for a record that
    ''' failed to read.
    ''' </summary>
    Class MFRFlags
        Public InUse As Boolean
        Public Directory As Boolean
        Function ToString(ByRef tabLevel As Long) As String
            Dim tmpstr As String = ""
            tmpstr &= Utility.AddToStringLine(tabLevel, "Master File Record Flags {")
            tabLevel += 1
            tmpstr &= Utility.AddToStringKVLine(tabLevel, "InUse", InUse)
            tmpstr &= Utility.AddToStringKVLine(tabLevel, "Directory", Directory)
            tabLevel -= 1
            tmpstr &= Utility.AddToStringLine(tabLevel, "}") & vbCrLf

            Return tmpstr
        End Function
    End Class

    ''' <summary>
    ''' Header fields in the order GetMFTRecordInner reads them. Type stays Nothing when the record
    ''' bytes could not be read, and GetMFTRecord then rejects the record.
    ''' </summary>
    Class MFRHeader
        ' MFR Header
        Public Type As String
        Public OffsetUpdateSequence As UInt16
        Public SizeUpdateSequenceInWords As UInt16
        Public LogFileSequenceNumberLSN As UInt64
        Public SequenceNumber As UInt16
        Public HardLinkCount As UInt16
        Public OffsetUpdateSequenceArray As UInt16
        Public FlagsRaw As UInt16
        ''' <summary>
        ''' Created together with the header, so Flags is never Nothing, even on an empty MFR;
        ''' GetIsDirectoryByMFR relies on this.
        ''' </summary>
        Public Flags As NTFSDrive.MFRFlags = New NTFSDrive.MFRFlags
        Public FileSize As UInt32
        Public AllocatedSize As UInt32
        Public BaseFileRecord As UInt64
        Public NextAttributeID As UInt16

        ' from row 9
        Public MFTRecordNumber As UInt32
        Public UpdateSequenceNumber As UInt16

        Public UpdateSequenceArray() As Byte

        Function ToString(ByRef tabLevel As Long) As String
            Dim tmpstr As String = ""

            tmpstr &= Utility.AddToStringLine(tabLevel, "Master File Record Header {")
            tabLevel += 1
            tmpstr &= Utility.AddToStringKVLine(tabLevel, "Type", Type)
            tmpstr &= Utility.AddToStringKVLine(tabLevel, "OffsetUpdateSequence", OffsetUpdateSequence)
            tmpstr &= Utility.AddToStringKVLine(tabLevel, "SizeUpdateSequenceInWords", SizeUpdateSequenceInWords)
            tmpstr &= Utility.AddToStringKVLine(tabLevel, "LogFileSequenceNumberLSN", LogFileSequenceNumberLSN)
            tmpstr &= Utility.AddToStringKVLine(tabLevel, "SequenceNumber", SequenceNumber)
            tmpstr &= Utility.AddToStringKVLine(tabLevel, "HardLinkCount", HardLinkCount)
            tmpstr &= Utility.AddToStringKVLine(tabLevel, "OffsetUpdateSequenceArray", OffsetUpdateSequenceArray)
            tmpstr &= Utility.AddToStringKVLine(tabLevel, "FlagsRaw", FlagsRaw)
            tmpstr &= Flags.ToString(tabLevel)
            tmpstr &= Utility.AddToStringKVLine(tabLevel, "FileSize", FileSize)
            tmpstr &= Utility.AddToStringKVLine(tabLevel, "AllocatedSize", AllocatedSize)
            tmpstr &= Utility.AddToStringKVLine(tabLevel, "BaseFileRecord", BaseFileRecord)
            tmpstr &= Utility.AddToStringKVLine(tabLevel, "NextAttributeID", NextAttributeID)
            tmpstr &= Utility.AddToStringKVLine(tabLevel, "MFTRecordNumber", MFTRecordNumber)
            tmpstr &= Utility.AddToStringKVLine(tabLevel, "UpdateSequenceNumber", UpdateSequenceNumber)
            tmpstr &= Utility.AddToStringKVLine(tabLevel, "UpdateSequenceArray", UpdateSequenceArray)
            tabLevel -= 1
            tmpstr &= Utility.AddToStringLine(tabLevel, "}") & vbCrLf

            Return tmpstr
        End Function
    End Class

    ''' <summary>
    ''' One parsed record: where it sits on disk, its header and its attributes. colAttributes is
    ''' looked up throughout this file by attribute names such as $DATA and $INDEX_ROOT.
    ''' </summary>
    Class MFR
        Public LogicalSectorStart As UInt64
        ''' <summary>
        ''' Maps each physical disk number to the matching sector, as returned by
        ''' LogicalSectorToPhysicalSector.
        ''' </summary>
        Public dictPhysicalSectorStart As Dictionary(Of Integer, UInt64)
        Public NumberOfSectors As Byte

        Public MFRHeader As New NTFSDrive.MFRHeader
        Public colAttributes As New Microsoft.VisualBasic.Collection

        Function ToString(ByRef tabLevel As Long) As String
            Dim tmpstr As String = ""

            tmpstr &= Utility.AddToStringKVLine(tabLevel, "LogicalSectorStart", LogicalSectorStart)
            tmpstr &= Utility.AddToStringLine(tabLevel, "PhysicalFirstSectorOffsets {")
            If dictPhysicalSectorStart IsNot Nothing Then
                tabLevel += 1
                For Each kvp As KeyValuePair(Of Integer, UInt64) In dictPhysicalSectorStart
                    tmpstr &= Utility.AddToStringKVLine(tabLevel, "PhysicalDisk", kvp.Key)
                    tmpstr &= Utility.AddToStringKVLine(tabLevel, "PhysicalSector", kvp.Value)
                Next
                tabLevel -= 1
            End If
            tmpstr &= Utility.AddToStringLine(tabLevel, "}")
            tmpstr &= Utility.AddToStringKVLine(tabLevel, "NumberOfSectors", NumberOfSectors) & vbCrLf

            tmpstr &= Utility.AddToStringLine(tabLevel, "Master File Record {")
            tabLevel += 1

            tmpstr &= MFRHeader.ToString(tabLevel)

            tmpstr &= Utility.AddToStringKVLine(tabLevel, "NumberOfAttributes", colAttributes.Count) & vbCrLf

            For i As Int64 = 1 To colAttributes.Count
                ' Dispatch is on the runtime class name, so attribute types not listed here print
                ' nothing, and the root index dump is cut off at 5 entries.
                Dim typ As String = TypeName(colAttributes.Item(i)).ToUpper
                If typ = "STANDARDINFORMATION" Then
                    Dim si As NTFSDrive.StandardInformation = colAttributes.Item(i)
                    tmpstr &= si.ToString(tabLevel)

                ElseIf typ = "NAMEINFORMATION" Then
                    Dim na As NTFSDrive.NameInformation = colAttributes.Item(i)
                    tmpstr &= na.ToString(tabLevel)

                ElseIf typ = "VOLUMENAMEINFORMATION" Then
                    Dim vn As NTFSDrive.VolumeNameInformation = colAttributes.Item(i)
                    tmpstr &= vn.ToString(tabLevel)

                ElseIf typ = "VOLUMEINFORMATION" Then
                    Dim vi As NTFSDrive.VolumeInformation = colAttributes.Item(i)
                    tmpstr &= vi.ToString(tabLevel)

                ElseIf typ = "DATAINFORMATION" Then
                    Dim di As NTFSDrive.DataInformation = colAttributes.Item(i)
                    tmpstr &= di.ToString(tabLevel)

                ElseIf typ = "ROOTINDEXINFORMATION" Then
                    Dim ri As NTFSDrive.RootIndexInformation = colAttributes.Item(i)
                    tmpstr &= ri.ToString(tabLevel, 5)

                ElseIf typ = "INDEXALLOCATION" Then
                    Dim ia As NTFSDrive.IndexAllocation = colAttributes.Item(i)
                    tmpstr &= ia.ToString(tabLevel)

                ElseIf typ = "BITMAPINFORMATION" Then
                    Dim bi As NTFSDrive.BitmapInformation = colAttributes.Item(i)
                    tmpstr &= bi.ToString(tabLevel)

                ElseIf typ = "UTILITYSTREAMINFORMATION" Then
                    Dim usi As NTFSDrive.UtilityStreamInformation = colAttributes.Item(i)
                    tmpstr &= usi.ToString(tabLevel)

                End If
            Next

            tabLevel -= 1
            tmpstr &= Utility.AddToStringLine(tabLevel, "}") & vbCrLf

            Return tmpstr
        End Function
    End Class

    ''' <summary>
    ''' A run of sectors, inclusive at both ends. The index, bitmap and MFT lookups here use only
    ''' FirstSector and LastSector.
    ''' </summary>
    Class Extent
        Public LCNOffset As UInt64  ' cumulative physical base
        Public Clusters As UInt64
        Public Label As String = ""
        Public FirstSector As UInt64
        Public LastSector As UInt64
        ''' <summary>
        ''' Set by GetFileExtents for the extent it builds over a resident record.
        ''' </summary>
        Public DataIsResidentInMFR As Boolean
        Public dictPhysicalFirstSectorOffsets As Dictionary(Of Integer, UInt64)
        Public dictPhysicalLastSectorOffsets As Dictionary(Of Integer, UInt64)

        Function ToString(ByRef tabLevel As Long) As String
            Dim tmpstr As String = ""

            tmpstr &= Utility.AddToStringLine(tabLevel, "Extent {")
            tabLevel += 1
            tmpstr &= Utility.AddToStringKVLine(tabLevel, "LCNOffset", LCNOffset)
            tmpstr &= Utility.AddToStringKVLine(tabLevel, "Clusters", Clusters)
            tmpstr &= Utility.AddToStringKVLine(tabLevel, "Label", Label)
            tmpstr &= Utility.AddToStringKVLine(tabLevel, "FirstSector", FirstSector)
            tmpstr &= Utility.AddToStringKVLine(tabLevel, "LastSector", LastSector)
            tmpstr &= Utility.AddToStringKVLine(tabLevel, "DataIsResidentInMFR", DataIsResidentInMFR)
            tmpstr &= Utility.AddToStringLine(tabLevel, "PhysicalFirstSectorOffsets {")
            tabLevel += 1
            For Each kvp As KeyValuePair(Of Integer, UInt64) In dictPhysicalFirstSectorOffsets
                tmpstr &= Utility.AddToStringKVLine(tabLevel, "PhysicalDisk", kvp.Key)
                tmpstr &= Utility.AddToStringKVLine(tabLevel, "PhysicalSector", kvp.Value)
            Next
            tabLevel -= 1
            tmpstr &= Utility.AddToStringLine(tabLevel, "}")

            tmpstr &= Utility.AddToStringLine(tabLevel, "PhysicalLastSectorOffsets {")
            tabLevel += 1
            For Each kvp As KeyValuePair(Of Integer, UInt64) In dictPhysicalLastSectorOffsets
                tmpstr &= Utility.AddToStringKVLine(tabLevel, "PhysicalDisk", kvp.Key)
                tmpstr &= Utility.AddToStringKVLine(tabLevel, "PhysicalSector", kvp.Value)
            Next
            tabLevel -= 1
            tmpstr &= Utility.AddToStringLine(tabLevel, "}")

            tabLevel -= 1
            tmpstr &= Utility.AddToStringLine(tabLevel, "}") & vbCrLf

            Return tmpstr
        End Function
    End Class

    ''' <summary>
    ''' Filled by GetDirectoryByMFR from each INDX block; one instance is reused across all blocks
    ''' of a listing.
    ''' </summary>
    Class IndexBlockHeader
        Public Type As String
        Public OffsetUpdateSequence As UInt16
        Public SizeUpdateSequenceInWords As UInt16
        Public LogFileSequenceNumberLSN As UInt64
        Public VCNOfThisIndexBufferInTheIndexAllocation As UInt64

        ''' <summary>
        ''' GetDirectoryByMFR adds 24 to the stored value, so afterwards it counts from the start of
        ''' the INDX block.
        ''' </summary>
        Public OffsetToTheIndexEntries As UInt32 'from the beginning of this header
        Public SizeOfTheIndexEntries As UInt32
        Public AllocatedSizeOfTheIndexEntries As UInt32
        Public OneIfNotLeafNode As Byte

        Public UpdateSequenceNumber As UInt16
        Public UpdateSequenceArray() As Byte
    End Class

    ''' <summary>
    ''' One entry from a directory index. GetDirectoryByMFR may overwrite Filename with the child
    ''' record's longest name and sets Directory from the child record's flags.
    ''' </summary>
    Class IndexEntry
        Public MFTReferenceOfTheFile As UInt64 ' 0-5 = MFT record, 6-7 = Sequence Number of the file record
        Public MFRNumber As UInt64
        Public SizeOfThisIndexEntry As UInt16
        Public OffsetToFileName As UInt16
        Public IndexFlagsRaw As UInt16
        Public IndexEntryContainsSubNode As Boolean
        Public MFTReferenceParent As UInt64
        Public CTime As Date
        Public MTime As Date
        Public FileMTime As Date
        Public ATime As Date
        Public AllocatedSizeOfFile As UInt64
        Public RealSizeOfFile As UInt64
        Public RealSizeOfFileHumanReadable As String = ""
        Public FileFlagsRaw As UInt64
        Public LengthOfFilename As Byte
        Public FilenameNamespace As Byte
        Public Filename As String
        Public VCNofIndexBuffer As UInt64
        Public Directory As Boolean

        Function ToString(ByRef tabLevel As Int64) As String
            Dim tmpstr As String = ""

            tmpstr &= Utility.AddToStringLine(tabLevel, "Index Entry {")
            tabLevel += 1
            tmpstr &= Utility.AddToStringKVLine(tabLevel, "MFTReferenceOfTheFile", MFTReferenceOfTheFile)
            tmpstr &= Utility.AddToStringKVLine(tabLevel, "MFRNumber", MFRNumber)
            tmpstr &= Utility.AddToStringKVLine(tabLevel, "SizeOfThisIndexEntry", SizeOfThisIndexEntry)
            tmpstr &= Utility.AddToStringKVLine(tabLevel, "OffsetToFileName", OffsetToFileName)
            tmpstr &= Utility.AddToStringKVLine(tabLevel, "IndexFlagsRaw", IndexFlagsRaw)
            tmpstr &= Utility.AddToStringKVLine(tabLevel, "IndexEntryContainsSubNode", IndexEntryContainsSubNode)
            tmpstr &= Utility.AddToStringKVLine(tabLevel, "MFTReferenceParent", MFTReferenceParent)
            tmpstr &= Utility.AddToStringKVLine(tabLevel, "CTime", CTime)
            tmpstr &= Utility.AddToStringKVLine(tabLevel, "MTime", MTime)
            tmpstr &= Utility.AddToStringKVLine(tabLevel, "FileMTime", FileMTime)
            tmpstr &= Utility.AddToStringKVLine(tabLevel, "ATime", ATime)
            tmpstr &= Utility.AddToStringKVLine(tabLevel, "AllocatedSizeOfFile", AllocatedSizeOfFile)
            tmpstr &= Utility.AddToStringKVLine(tabLevel, "RealSizeOfFile", RealSizeOfFile)
            tmpstr &= Utility.AddToStringKVLine(tabLevel, "RealSizeOfFileHumanReadable", RealSizeOfFileHumanReadable)
            tmpstr &= Utility.AddToStringKVLine(tabLevel, "FileFlagsRaw", FileFlagsRaw)
            tmpstr &= Utility.AddToStringKVLine(tabLevel, "LengthOfFilename", LengthOfFilename)
            tmpstr &= Utility.AddToStringKVLine(tabLevel, "FilenameNamespace", FilenameNamespace)
            tmpstr &= Utility.AddToStringKVLine(tabLevel, "Filename", Filename)
            tmpstr &= Utility.AddToStringKVLine(tabLevel, "VCNofIndexBuffer", VCNofIndexBuffer)
            tmpstr &= Utility.AddToStringKVLine(tabLevel, "Directory", Directory)
            tabLevel -= 1
            tmpstr &= Utility.AddToStringLine(tabLevel, "}") & vbCrLf

            Return tmpstr
        End Function
    End Class

    ''' <summary>
    ''' Boolean view of file attribute bits, paired with a DOSFilePermissionsRaw value in
    ''' StandardInformation and NameInformation.
    ''' </summary>
    Class DOSFilePermissions
        Public Read_Only As Boolean
        Public Hidden As Boolean
        Public System As Boolean
        Public Archive As Boolean
        Public Device As Boolean
        Public Normal As Boolean
        Public Temporary As Boolean
        Public SparseFile As Boolean
        Public ReparsePoint As Boolean
        Public Compressed As Boolean
        Public Offline As Boolean
        Public NotContentIndexed As Boolean
        Public Encrypted As Boolean

        Function ToString(ByRef tabLevel As Long) As String
            Dim tmpstr As String = ""

            tmpstr &= Utility.AddToStringLine(tabLevel, "DOS File Permissions {")
            tabLevel += 1
            tmpstr &= Utility.AddToStringKVLine(tabLevel, "Read_Only", Read_Only)
            tmpstr &= Utility.AddToStringKVLine(tabLevel, "Hidden", Hidden)
            tmpstr &= Utility.AddToStringKVLine(tabLevel, "System", System)
            tmpstr &= Utility.AddToStringKVLine(tabLevel, "Archive", Archive)
            tmpstr &= Utility.AddToStringKVLine(tabLevel, "Device", Device)
            tmpstr &= Utility.AddToStringKVLine(tabLevel, "Normal", Normal)
            tmpstr &= Utility.AddToStringKVLine(tabLevel, "Temporary", Temporary)
            tmpstr &= Utility.AddToStringKVLine(tabLevel, "SparseFile", SparseFile)
            tmpstr &= Utility.AddToStringKVLine(tabLevel, "ReparsePoint", ReparsePoint)
            tmpstr &= Utility.AddToStringKVLine(tabLevel, "Compressed", Compressed)
            tmpstr &= Utility.AddToStringKVLine(tabLevel, "Offline", Offline)
            tmpstr &= Utility.AddToStringKVLine(tabLevel, "NotContentIndexed", NotContentIndexed)
            tmpstr &= Utility.AddToStringKVLine(tabLevel, "Encrypted", Encrypted)
            tabLevel -= 1
            tmpstr &= Utility.AddToStringLine(tabLevel, "}") & vbCrLf
            Return tmpstr
        End Function
    End Class

    ''' <summary>
    ''' Parsed standard information attribute; the MFR dump prints it through its own ToString.
    ''' </summary>
    Class StandardInformation
        Public AttributeHeader As New NTFSDrive.AttributeHeader
        Public CTime As Date
        Public ATime As Date
        Public MTime As Date
        Public RTime As Date
        Public DOSFilePermissionsRaw As UInt32
        Public DOSFilePermissions As New NTFSDrive.DOSFilePermissions
        Public MaximumNumberOfVersions As UInt32
        Public VersionNumber As UInt32
        Public ClassID As UInt32
        Public OwnerID As UInt32
        Public SecurityID As UInt32
        Public QuotaCharged As UInt64
        Public UpdateSequenceNumberUSN As UInt64

        Function ToString(ByRef tabLevel As Long) As String
            Dim tmpstr As String = ""

            tmpstr &= Utility.AddToStringLine(tabLevel, "Standard Attribute {")
            tabLevel += 1
            tmpstr &= AttributeHeader.ToString(tabLevel)
            tmpstr &= Utility.AddToStringKVLine(tabLevel, "CTime", CTime)
            tmpstr &= Utility.AddToStringKVLine(tabLevel, "ATime", ATime)
            tmpstr &= Utility.AddToStringKVLine(tabLevel, "MTime", MTime)
            tmpstr &= Utility.AddToStringKVLine(tabLevel, "RTime", RTime)
            tmpstr &= Utility.AddToStringKVLine(tabLevel, "DOSFilePermissionsRaw", DOSFilePermissionsRaw)
            tmpstr &= DOSFilePermissions.ToString(tabLevel)
            tmpstr &= Utility.AddToStringKVLine(tabLevel, "MaximumNumberOfVersions", MaximumNumberOfVersions)
            tmpstr &= Utility.AddToStringKVLine(tabLevel, "VersionNumber", VersionNumber)
            tmpstr &= Utility.AddToStringKVLine(tabLevel, "ClassID", ClassID)
            tmpstr &= Utility.AddToStringKVLine(tabLevel, "OwnerID", OwnerID)
            tmpstr &= Utility.AddToStringKVLine(tabLevel, "SecurityID", SecurityID)
            tmpstr &= Utility.AddToStringKVLine(tabLevel, "QuotaCharged", QuotaCharged)
            tmpstr &= Utility.AddToStringKVLine(tabLevel, "UpdateSequenceNumberUSN", UpdateSequenceNumberUSN)
            tabLevel -= 1
            tmpstr &= Utility.AddToStringLine(tabLevel, "}") & vbCrLf

            Return tmpstr
        End Function
    End Class

    ''' <summary>
    ''' Parsed file name attribute; GetDirectoryByMFR reads Name and FilenameNamespace from it when
    ''' replacing index names.
    ''' </summary>
    Class NameInformation
        Public AttributeHeader As New NTFSDrive.AttributeHeader
        Public FileReferenceToParentDirectory As UInt64
        Public MFRNumberOfParentDirectory As UInt64
        Public CTime As Date
        Public ATime As Date
        Public MTime As Date
        Public RTime As Date
        Public Size As UInt64
        Public AllocatedSize As UInt64
        Public DOSFilePermissionsRaw As UInt32
        Public DOSFilePermissions As New NTFSDrive.DOSFilePermissions
        Public UsedByEAAndReparse As UInt32
        Public FilenameLength As Byte
        Public FilenameNamespace As Byte
        Public Name As String

        Function ToString(ByRef tabLevel As Long) As String
            Dim tmpstr As String = ""

            tmpstr &= Utility.AddToStringLine(tabLevel, "Name Attribute {")
            tabLevel += 1
            tmpstr &= AttributeHeader.ToString(tabLevel)
            tmpstr &= Utility.AddToStringKVLine(tabLevel, "FileReferenceToParentDirectory", FileReferenceToParentDirectory)
            tmpstr &= Utility.AddToStringKVLine(tabLevel, "MFRNumberOfParentDirectory", MFRNumberOfParentDirectory)
            tmpstr &= Utility.AddToStringKVLine(tabLevel, "CTime", CTime)
            tmpstr &= Utility.AddToStringKVLine(tabLevel, "ATime", ATime)
            tmpstr &= Utility.AddToStringKVLine(tabLevel, "MTime", MTime)
            tmpstr &= Utility.AddToStringKVLine(tabLevel, "RTime", RTime)
            tmpstr &= Utility.AddToStringKVLine(tabLevel, "Size", Size)
            tmpstr &= Utility.AddToStringKVLine(tabLevel, "AllocatedSize", AllocatedSize)
            tmpstr &= Utility.AddToStringKVLine(tabLevel, "DOSFilePermissionsRaw", DOSFilePermissionsRaw)
            tmpstr &= DOSFilePermissions.ToString(tabLevel)
            tmpstr &= Utility.AddToStringKVLine(tabLevel, "UsedByEAAndReparse", UsedByEAAndReparse)
            tmpstr &= Utility.AddToStringKVLine(tabLevel, "FilenameLength", FilenameLength)
            tmpstr &= Utility.AddToStringKVLine(tabLevel, "FilenameNamespace", FilenameNamespace)
            tmpstr &= Utility.AddToStringKVLine(tabLevel, "Name", Name)
            tabLevel -= 1
            tmpstr &= Utility.AddToStringLine(tabLevel, "}") & vbCrLf

            Return tmpstr
        End Function
    End Class

    ''' <summary>
    ''' Attribute header plus raw bytes; DataInformation and UtilityStreamInformation have the same
    ''' shape.
    ''' </summary>
    Class BitmapInformation
        Public AttributeHeader As New NTFSDrive.AttributeHeader
        Public Data() As Byte

        Function ToString(ByRef tabLevel As Long) As String
            Dim tmpstr As String = ""

            tmpstr &= Utility.AddToStringLine(tabLevel, "Bitmap Attribute {")
            tabLevel += 1
            tmpstr &= AttributeHeader.ToString(tabLevel)
            tmpstr &= Utility.AddToStringKVLine(tabLevel, "Data", Data)
            tabLevel -= 1
            tmpstr &= Utility.AddToStringLine(tabLevel, "}") & vbCrLf

            Return tmpstr
        End Function
    End Class

    ''' <summary>
    ''' GetMFTExtents, GetBitmapExtents and GetFileExtents take the extents from this class's
    ''' AttributeHeader.
    ''' </summary>
    Class DataInformation
        Public AttributeHeader As New NTFSDrive.AttributeHeader
        Public Data() As Byte

        Function ToString(ByRef tabLevel As Long) As String
            Dim tmpstr As String = ""

            tmpstr &= Utility.AddToStringLine(tabLevel, "Data Attribute {")
            tabLevel += 1
            tmpstr &= AttributeHeader.ToString(tabLevel)
            tmpstr &= Utility.AddToStringKVLine(tabLevel, "Data", Data)
            tabLevel -= 1
            tmpstr &= Utility.AddToStringLine(tabLevel, "}") & vbCrLf

            Return tmpstr
        End Function
    End Class

    Class UtilityStreamInformation
        Public AttributeHeader As New NTFSDrive.AttributeHeader
        Public Data() As Byte

        Function ToString(ByRef tabLevel As Long) As String
            Dim tmpstr As String = ""

            tmpstr &= Utility.AddToStringLine(tabLevel, "Utility Stream Attribute {")
            tabLevel += 1
            tmpstr &= AttributeHeader.ToString(tabLevel)
            tmpstr &= Utility.AddToStringKVLine(tabLevel, "Data", Data)
            tabLevel -= 1
            tmpstr &= Utility.AddToStringLine(tabLevel, "}") & vbCrLf

            Return tmpstr
        End Function
    End Class

    ''' <summary>
    ''' Node header inside an index root attribute, printed as part of the RootIndexInformation
    ''' dump.
    ''' </summary>
    Class IndexHeader
        Public OffsetToFirstIndexEntry As UInt32 ' INDX
        Public TotalSizeOfIndexEntries As UInt32
        Public AllocatedSizeofIndexEntries As UInt32
        Public FlagsRaw As Byte
        Public LargeIndex As Boolean

        Function ToString(ByRef tabLevel As Long) As String
            Dim tmpstr As String = ""

            tmpstr &= Utility.AddToStringLine(tabLevel, "Index Header {")
            tabLevel += 1
            tmpstr &= Utility.AddToStringKVLine(tabLevel, "OffsetToFirstIndexEntry", OffsetToFirstIndexEntry)
            tmpstr &= Utility.AddToStringKVLine(tabLevel, "TotalSizeOfIndexEntries", TotalSizeOfIndexEntries)
            tmpstr &= Utility.AddToStringKVLine(tabLevel, "AllocatedSizeofIndexEntries", AllocatedSizeofIndexEntries)
            tmpstr &= Utility.AddToStringKVLine(tabLevel, "FlagsRaw", FlagsRaw)
            tmpstr &= Utility.AddToStringKVLine(tabLevel, "LargeIndex", LargeIndex)
            tabLevel -= 1
            tmpstr &= Utility.AddToStringLine(tabLevel, "}") & vbCrLf

            Return tmpstr
        End Function
    End Class

    ''' <summary>
    ''' Parsed $INDEX_ROOT attribute. SizeOfIndexAllocationBytes sets the block size that
    ''' GetDirectoryByMFR reads, and colIndexes seeds its listing.
    ''' </summary>
    Class RootIndexInformation
        Public AttributeHeader As New NTFSDrive.AttributeHeader
        Public AttributeType As UInt32
        Public CollationRule As UInt32
        Public SizeOfIndexAllocationBytes As UInt32
        Public ClustersPerIndexRecord As Byte
        Public HeaderIndex As New NTFSDrive.IndexHeader
        Public colIndexes As New Microsoft.VisualBasic.Collection

        ''' <summary>
        ''' A limit of 0 prints only a note that the entries are left out. Any other limit prints
        ''' entries until that many are printed and then adds the truncation note, even when no
        ''' entries remain after them.
        ''' </summary>
        Function ToString(ByRef tabLevel As Long, ByVal truncateIndexEntriesAtNumber As Long) As String
            Dim tmpstr As String = ""
            Dim cntIE As Long = 0

            tmpstr &= Utility.AddToStringLine(tabLevel, "Root Index Attribute {")
            tabLevel += 1
            tmpstr &= AttributeHeader.ToString(tabLevel)
            tmpstr &= Utility.AddToStringKVLine(tabLevel, "AttributeType", AttributeType)
            tmpstr &= Utility.AddToStringKVLine(tabLevel, "CollationRule", CollationRule)
            tmpstr &= Utility.AddToStringKVLine(tabLevel, "SizeOfIndexAllocationBytes", SizeOfIndexAllocationBytes)
            tmpstr &= Utility.AddToStringKVLine(tabLevel, "ClustersPerIndexRecord", ClustersPerIndexRecord)
            tmpstr &= HeaderIndex.ToString(tabLevel)

            tmpstr &= Utility.AddToStringKVLine(tabLevel, "NumberOfIndexEntries", colIndexes.Count) & vbCrLf
            If truncateIndexEntriesAtNumber = 0 Then
                tmpstr &= Utility.AddToStringLine(tabLevel, "*** INDEX ENTRIES OMMITED FOR REPORT ***") & vbCrLf
            Else
                For Each ie As NTFSDrive.IndexEntry In colIndexes
                    tmpstr &= ie.ToString(tabLevel)
                    cntIE += 1
                    If cntIE >= truncateIndexEntriesAtNumber Then
                        tmpstr &= Utility.AddToStringLine(tabLevel, "*** INDEX ENTRIES TRUNCATED FOR REPORT ***") & vbCrLf
                        Exit For
                    End If
                Next
            End If
            tabLevel -= 1
            tmpstr &= Utility.AddToStringLine(tabLevel, "}") & vbCrLf

            Return tmpstr
        End Function
    End Class

    ''' <summary>
    ''' Only the header is kept; its NonResidentFlag and colExtents tell GetDirectoryByMFR where the
    ''' INDX blocks lie.
    ''' </summary>
    Class IndexAllocation
        Public AttributeHeader As New NTFSDrive.AttributeHeader

        Function ToString(ByRef tabLevel As Long) As String
            Dim tmpstr As String = ""

            tmpstr &= Utility.AddToStringLine(tabLevel, "Index Allocation {")
            tabLevel += 1
            tmpstr &= AttributeHeader.ToString(tabLevel)
            tabLevel -= 1
            tmpstr &= Utility.AddToStringLine(tabLevel, "}") & vbCrLf

            Return tmpstr
        End Function
    End Class

    ''' <summary>
    ''' Volume label attribute, printed inside the MFR dump.
    ''' </summary>
    Class VolumeNameInformation
        Public AttributeHeader As New NTFSDrive.AttributeHeader
        Public VolumeName As String = ""

        Function ToString(ByRef tabLevel As Long) As String
            Dim tmpstr As String = ""

            tmpstr &= Utility.AddToStringLine(tabLevel, "Volume Name Attribute {")
            tabLevel += 1
            tmpstr &= AttributeHeader.ToString(tabLevel)
            tmpstr &= Utility.AddToStringKVLine(tabLevel, "VolumeName", VolumeName)
            tabLevel -= 1
            tmpstr &= Utility.AddToStringLine(tabLevel, "}") & vbCrLf

            Return tmpstr
        End Function
    End Class

    ''' <summary>
    ''' Shared header for every attribute class here. Description holds the text the code matches
    ''' on, such as $DATA or $FILE_NAME. GetFileExtents treats a NonResidentFlag of 0 as resident
    ''' data and otherwise returns colExtents.
    ''' </summary>
    Class AttributeHeader
        Public Type As UInt32 '0x0000
        Public Description As String = ""
        Public Length As UInt32
        Public NonResidentFlag As Byte
        Public NameLength As Byte
        Public OffsetToTheNameOrAttribute As UInt16
        Public FlagsRaw As UInt16
        Public Flags As New NTFSDrive.AttHeadFlags
        Public AttributeID As UInt16

        Public LengthOfTheAttribute As UInt32
        Public OffsetToTheAttribute As UInt16
        Public IndexedFlag As Byte

        Public AttributeName As String = ""

        ' non resident
        Public StartingVCN As UInt64
        Public LastVCN As UInt64
        Public OffsetDataRuns As UInt16 ' * cluster size
        Public CompressionUnitSize As UInt16
        Public Size As UInt64
        Public AllocatedSize As UInt64
        Public InitializedDataSize As UInt64
        ''' <summary>
        ''' Created together with the header, so an attribute without runs gives an empty collection
        ''' rather than Nothing.
        ''' </summary>
        Public colExtents As New Microsoft.VisualBasic.Collection


        Function ToString(ByRef tabLevel As Long) As String
            Dim tmpstr As String = ""

            tmpstr &= Utility.AddToStringLine(tabLevel, "Attribute Header {")
            tabLevel += 1
            tmpstr &= Utility.AddToStringKVLine(tabLevel, "Type", Type)
            tmpstr &= Utility.AddToStringKVLine(tabLevel, "Description", Description)
            tmpstr &= Utility.AddToStringKVLine(tabLevel, "Length", Length)
            tmpstr &= Utility.AddToStringKVLine(tabLevel, "NonResidentFlag", NonResidentFlag)
            tmpstr &= Utility.AddToStringKVLine(tabLevel, "NameLength", NameLength)
            tmpstr &= Utility.AddToStringKVLine(tabLevel, "OffsetToTheNameOrAttribute", OffsetToTheNameOrAttribute)
            tmpstr &= Utility.AddToStringKVLine(tabLevel, "FlagsRaw", FlagsRaw)
            tmpstr &= Flags.ToString(tabLevel)
            tmpstr &= Utility.AddToStringKVLine(tabLevel, "AttributeID", AttributeID)
            tmpstr &= Utility.AddToStringKVLine(tabLevel, "LengthOfTheAttribute", LengthOfTheAttribute)
            tmpstr &= Utility.AddToStringKVLine(tabLevel, "OffsetToTheAttribute", OffsetToTheAttribute)
            tmpstr &= Utility.AddToStringKVLine(tabLevel, "AttributeName", AttributeName)
            tmpstr &= Utility.AddToStringKVLine(tabLevel, "StartingVCN", StartingVCN)
            tmpstr &= Utility.AddToStringKVLine(tabLevel, "LastVCN", LastVCN)
            tmpstr &= Utility.AddToStringKVLine(tabLevel, "OffsetDataRuns", OffsetDataRuns)
            tmpstr &= Utility.AddToStringKVLine(tabLevel, "CompressionUnitSize", CompressionUnitSize)
            tmpstr &= Utility.AddToStringKVLine(tabLevel, "Size", Size)
            tmpstr &= Utility.AddToStringKVLine(tabLevel, "AllocatedSize", AllocatedSize)
            tmpstr &= Utility.AddToStringKVLine(tabLevel, "InitializedDataSize", InitializedDataSize)
            For Each ext As NTFSDrive.Extent In colExtents
                tmpstr &= ext.ToString(tabLevel)
            Next
            tabLevel -= 1
            tmpstr &= Utility.AddToStringLine(tabLevel, "}") & vbCrLf

            Return tmpstr
        End Function
    End Class

    ''' <summary>
    ''' Printed nested inside the attribute header dump.
    ''' </summary>
    Class AttHeadFlags
        Public Compressed As Boolean
        Public Encrypted As Boolean
        Public Sparse As Boolean

        Function ToString(ByRef tabLevel As Long) As String
            Dim tmpstr As String = ""

            tmpstr &= Utility.AddToStringLine(tabLevel, "Attribute Header Flags {")
            tabLevel += 1

            tmpstr &= Utility.AddToStringKVLine(tabLevel, "Compressed", Compressed)
            tmpstr &= Utility.AddToStringKVLine(tabLevel, "Encrypted", Encrypted)
            tmpstr &= Utility.AddToStringKVLine(tabLevel, "Sparse", Sparse)

            tabLevel -= 1
            tmpstr &= Utility.AddToStringLine(tabLevel, "}") & vbCrLf

            Return tmpstr
        End Function
    End Class

    ''' <summary>
    ''' Boolean view of the volume flags kept raw in VolumeInformation.FlagsRaw.
    ''' </summary>
    Class VolumeInfoFlags
        Public Dirty As Boolean
        Public ResizeLogFile As Boolean
        Public UpgradeOnMount As Boolean
        Public MountedOnNT4 As Boolean
        Public DeleteUSNUnderway As Boolean
        Public RepairObjectIDs As Boolean
        Public ModifiedByChkDsk As Boolean
        Function ToString(ByRef tabLevel As Long) As String
            Dim tmpstr As String = ""

            tmpstr &= Utility.AddToStringLine(tabLevel, "Volume Information Flags {")
            tabLevel += 1
            tmpstr &= Utility.AddToStringKVLine(tabLevel, "Dirty", Dirty)
            tmpstr &= Utility.AddToStringKVLine(tabLevel, "ResizeLogFile", ResizeLogFile)
            tmpstr &= Utility.AddToStringKVLine(tabLevel, "UpgradeOnMount", UpgradeOnMount)
            tmpstr &= Utility.AddToStringKVLine(tabLevel, "MountedOnNT4", MountedOnNT4)
            tmpstr &= Utility.AddToStringKVLine(tabLevel, "DeleteUSNUnderway", DeleteUSNUnderway)
            tmpstr &= Utility.AddToStringKVLine(tabLevel, "RepairObjectIDs", RepairObjectIDs)
            tmpstr &= Utility.AddToStringKVLine(tabLevel, "ModifiedByChkDsk", ModifiedByChkDsk)
            tabLevel -= 1
            tmpstr &= Utility.AddToStringLine(tabLevel, "}") & vbCrLf

            Return tmpstr
        End Function
    End Class

    ''' <summary>
    ''' Parsed volume information attribute; InitNTFS reads MajorVersion and MinorVersion from
    ''' record 3 to reject older volumes.
    ''' </summary>
    Class VolumeInformation
        Public AttributeHeader As New NTFSDrive.AttributeHeader
        Public First8Bytes() As Byte
        Public MajorVersion As Byte
        Public MinorVersion As Byte
        Public FlagsRaw As UInt16
        Public Flags As New NTFSDrive.VolumeInfoFlags
        Public Last4Bytes() As Byte

        Function ToString(ByRef tabLevel As Long) As String
            Dim tmpstr As String = ""
            tmpstr &= Utility.AddToStringLine(tabLevel, "Volume Information {")
            tabLevel += 1
            tmpstr &= AttributeHeader.ToString(tabLevel)
            tmpstr &= Utility.AddToStringKVLine(tabLevel, "First8Bytes", First8Bytes)
            tmpstr &= Utility.AddToStringKVLine(tabLevel, "MajorVersion", MajorVersion)
            tmpstr &= Utility.AddToStringKVLine(tabLevel, "MinorVersion", MinorVersion)
            tmpstr &= Utility.AddToStringKVLine(tabLevel, "FlagsRaw", FlagsRaw)
            tmpstr &= Flags.ToString(tabLevel)
            tmpstr &= Utility.AddToStringKVLine(tabLevel, "Last4Bytes", Last4Bytes)
            tabLevel -= 1
            tmpstr &= Utility.AddToStringLine(tabLevel, "}") & vbCrLf

            Return tmpstr
        End Function
    End Class
#End Region
End Class
End Namespace

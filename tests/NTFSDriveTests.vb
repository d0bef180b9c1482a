' NTFSDrive against ntfs-3g's own tools (ntfsinfo, ntfsls, ntfscat) run on the stand-in volume.
Namespace Tests
Public Class NTFSDriveTests
    ''' <summary>
    ''' VolumeFolder builds the volume on first use and points drive letters at its folder, so "N"
    ''' opens this image.
    ''' </summary>
    Private ReadOnly _img As String = Path.Combine(VolumeFolder(), "N.img")

    Private Function Tool(ByVal exe As String, ByVal args As String) As String
        ' Each IMG in args becomes the quoted image path, so a path with spaces stays one
        ' argument.
        Return Run(exe, args.Replace("IMG", """" & _img & """"))
    End Function

    ''' <summary>
    ''' Returns the text after the first colon on the first line whose trimmed text starts with
    ''' label and a colon, trimmed; Nothing if no line matches. For example, "  Cluster Size: 4096"
    ''' with label "Cluster Size" gives "4096".
    ''' </summary>
    Private Function InfoValue(ByVal info As String, ByVal label As String) As String
        For Each line As String In info.Split(ControlChars.Lf)
            If line.Trim.StartsWith(label & ":") Then Return line.Substring(line.IndexOf(":") + 1).Trim
        Next
        Return Nothing
    End Function

    <Fact>
    Public Sub OpensTheVolumeAndReadsItsBootSectorAndLabel()
        Dim nd As New SolroLin.NTFSDrive("N")
        Assert.Empty(nd.Errors)
        Dim info As String = Tool("ntfsinfo", "-m IMG")
        ' The first 512 bytes of the image are the boot sector.
        Dim boot() As Byte = File.ReadAllBytes(_img).Take(512).ToArray
        Assert.Equal("NTFS", nd.BootSector.OEMName)
        Assert.Equal(InfoValue(info, "Sector Size"), nd.BPD.BytesPerSector.ToString)
        ' ntfsinfo reports the cluster size in bytes; dividing by bytes per sector gives sectors
        ' per cluster, for example 4096 \ 512 = 8.
        Assert.Equal(CInt(InfoValue(info, "Cluster Size")) \ nd.BPD.BytesPerSector, CInt(nd.BPD.SectorsPerCluster))
        ' Offset &H28 of the boot sector holds the total sector count as a 64-bit little-endian
        ' value.
        Assert.Equal(BitConverter.ToUInt64(boot, &H28), nd.BPD.TotalSectors)
        Assert.Equal(InfoValue(info, "Volume Size in Clusters"), (nd.BPD.TotalSectors \ nd.BPD.SectorsPerCluster).ToString)
        Assert.Equal(InfoValue(info, "LCN of Data Attribute for FILE_MFT"), nd.BPD.LCN_MFT.ToString)
        Assert.Equal(InfoValue(info, "MFT Record Size"), nd.BPD.MFTRecordSize.ToString)
        ' MFT record 3 is the $Volume file, which carries the volume name attribute.
        Dim vn As SolroLin.NTFSDrive.VolumeNameInformation = nd.GetMFTRecord(3).colAttributes("$VOLUME_NAME")
        Assert.Equal(InfoValue(info, "Volume Name"), vn.VolumeName)
    End Sub

    <Theory>
    <InlineData("N:\", "/")>
    <InlineData("N:\Docs\Reports", "/Docs/Reports")>
    <InlineData("N:\Many", "/Many")>
    Public Sub GetDirectoryListsWhatNtfslsShowsSorted(ByVal folder As String, ByVal ntfsPath As String)
        ' ntfsls -l -F lines: size, date, name with "/" after a directory.
        Dim expected As List(Of String) = Tool("ntfsls", "-l -F -p """ & ntfsPath & """ IMG").Split(ControlChars.Lf) _
            .Select(Function(l) Text.RegularExpressions.Regex.Match(l, "^ *(\d+) \S+ +\d+ [\d:]+ \d+ (.*)$")) _
            .Where(Function(m) m.Success AndAlso m.Groups(2).Value <> "./" AndAlso m.Groups(2).Value <> "../" AndAlso Not m.Groups(2).Value.StartsWith("$")) _
            .OrderBy(Function(m) If(m.Groups(2).Value.EndsWith("/"), 0, 1)) _
            .ThenBy(Function(m) m.Groups(2).Value.TrimEnd("/"c), StringComparer.OrdinalIgnoreCase) _
            .Select(Function(m) m.Groups(2).Value & " " & m.Groups(1).Value).ToList
        ' The expected list keeps its ntfsls-derived order: directories first, then names compared
        ' case-insensitively, with $ entries, "./" and "../" left out. Comparing lists therefore
        ' checks GetDirectory's order as well as its "name[/] size" lines.
        Dim actual As New List(Of String)
        For Each ie As SolroLin.NTFSDrive.IndexEntry In New SolroLin.NTFSDrive("N").GetDirectory(folder, True, True, True)
            If Not ie.Filename.StartsWith("$") AndAlso ie.Filename <> "." Then
                actual.Add(ie.Filename & If(ie.Directory, "/", "") & " " & ie.RealSizeOfFile)
            End If
        Next
        ' The Many folder must hold at least 64 entries, so a short listing cannot pass by chance.
        If ntfsPath = "/Many" Then Assert.True(actual.Count >= 64)
        Assert.Equal(expected, actual)
    End Sub

    <Fact>
    Public Sub GetFileExtentsGivesResidentAndFragmentedExtentsThatHoldTheContent()
        Dim nd As New SolroLin.NTFSDrive("N")
        Dim ds As New DiskSector.Sector("N", True, False)

        ' The small file with the long name, whose index entry crosses a sector end of its block.
        Dim name As String = Tool("ntfsls", "-p /Many IMG").Split(ControlChars.Lf).First(Function(n) n.StartsWith("Minutes"))
        ' A resident file yields one extent: the sectors of its MFT record, where its bytes sit as
        ' ASCII text.
        Dim small As Collection = nd.GetFileExtents("N:\Many\" & name)
        Assert.Equal(1, small.Count)
        Dim e As SolroLin.NTFSDrive.Extent = small(1)
        Assert.True(e.DataIsResidentInMFR)
        Dim record As String = Text.Encoding.ASCII.GetString(ds.ReadSector(e.FirstSector, e.LastSector - e.FirstSector + 1))
        Assert.Contains(Tool("ntfscat", "IMG ""/Many/" & name & """"), record)
        Assert.Contains("PhysicalSector", e.ToString(0))

        Dim big As Collection = nd.GetFileExtents("N:\Docs\Reports\big.bin")
        Dim runs As String = Tool("ntfsinfo", "-v -F /Docs/Reports/big.bin IMG")
        ' "Total runs" starts with the count, and each run must give one extent.
        Assert.Equal(InfoValue(runs, "Total runs").Split(" "c)(0), big.Count.ToString)
        Dim expected() As Byte = RunBytes("ntfscat", """" & _img & """ /Docs/Reports/big.bin")
        Dim ms As New MemoryStream
        For Each ext As SolroLin.NTFSDrive.Extent In big
            ' Each extent is read whole at 512 bytes per sector, so the last one can run past the
            ' file's end. Only the first expected.Length bytes are compared; a 5000-byte file over
            ' 10 sectors gives 5120 bytes, and the last 120 are ignored.
            ms.Write(ds.ReadSector(ext.FirstSector, ext.LastSector - ext.FirstSector + 1), 0, (ext.LastSector - ext.FirstSector + 1) * 512)
        Next
        Assert.Equal(expected, ms.ToArray.Take(expected.Length).ToArray)
    End Sub

    <Fact>
    Public Sub IsVCNInUseFollowsTheBitmap()
        Dim nd As New SolroLin.NTFSDrive("N")
        Dim bitmap() As Byte = RunBytes("ntfscat", """" & _img & """ $Bitmap")
        Dim expected As New Text.StringBuilder, actual As New Text.StringBuilder
        For vcn As ULong = 0 To nd.BPD.TotalSectors \ nd.BPD.SectorsPerCluster - 1UL
            ' Cluster vcn is bit vcn Mod 8 of byte vcn \ 8, lowest bit first; vcn 10 is bit 2 of
            ' byte 1.
            expected.Append((bitmap(vcn \ 8) >> (vcn Mod 8)) And 1)
            actual.Append(nd.IsVCNInUse(vcn))
        Next
        ' At least one free cluster ensures the comparison is not against an all-used bitmap.
        Assert.Contains("0", expected.ToString)
        Assert.Equal(expected.ToString, actual.ToString)
    End Sub

    <Fact>
    Public Sub DriveReportPrintsAVolumeWithoutSectors()
        ' This volume has only a letter and a format, with no sector data, and both reports must
        ' still print their sections.
        Dim v As New SolroLin.DriveInformation.Volume With {.VolumeLetter = "R", .Format = "RAW"}
        Assert.Contains("PhysicalFirstSectorOffsets {", v.ToStringVolumePerspective(0))
        Assert.Contains("PhysicalLastSectorOffsets {", v.ToStringDiskPerspective(0))
    End Sub

    <Fact>
    Public Sub ReportsAVolumeThatIsNotNTFSOrCannotBeRead()
        ' The process id keeps this folder apart from other runs.
        Dim dir As String = Path.Combine(Path.GetTempPath(), "evlarel-notntfs-" & Process.GetCurrentProcess().Id)
        Directory.CreateDirectory(dir)
        ' X.img is 64 KiB of &H41 bytes with no NTFS boot sector. Y has no image at all. Z is a
        ' full copy of the real volume.
        File.WriteAllBytes(Path.Combine(dir, "X.img"), Enumerable.Repeat(CByte(&H41), 65536).ToArray)
        File.Copy(_img, Path.Combine(dir, "Z.img"))
        Try
            My.Settings.Item("VolumePathFormat") = Path.Combine(dir, "{0}.img")
            Assert.Equal({"Not a NTFS Drive"}, New SolroLin.NTFSDrive("X").Errors.Cast(Of String))
            Assert.Equal({"Unable to read boot sector"}, New SolroLin.NTFSDrive("Y").Errors.Cast(Of String))

            ' A volume cut short after it was opened: record 0 can no longer be read.
            Dim nd As New SolroLin.NTFSDrive("Z")
            Assert.Empty(nd.Errors)
            ' ReadWrite sharing allows other handles on the image to stay open. Cutting it to 512
            ' bytes leaves only the boot sector.
            Using fs As New FileStream(Path.Combine(dir, "Z.img"), FileMode.Open, FileAccess.Write, FileShare.ReadWrite)
                fs.SetLength(512)
            End Using
            ' The unreadable record comes back with no attributes instead of throwing, and the
            ' failure is added to Errors.
            Assert.Equal(0, nd.GetMFTRecord(0).colAttributes.Count)
            Assert.Equal({"Failed to get MFT record bytes"}, nd.Errors.Cast(Of String))
        Finally
            ' VolumeFolder points VolumePathFormat back at the shared volume before the temporary
            ' folder is deleted.
            VolumeFolder()
            Directory.Delete(dir, True)
        End Try
    End Sub
End Class
End Namespace

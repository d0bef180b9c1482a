Imports System.IO

Namespace DiskSector
''' <summary>
''' Reads, and when opened for writing writes, whole 512-byte sectors of one volume. The volume is
''' the file that My.Settings.VolumePathFormat names for the drive letter: the volume device on
''' Windows, an image file where the setting points at one.
''' </summary>
Public Class Sector
    Private Const SectorSize As Integer = 512
    Private _fs As FileStream = Nothing

    ''' <summary>
    ''' A volume that cannot be opened leaves the reader closed, so every read comes back empty.
    ''' </summary>
    Public Sub New(ByVal DriveLetter As String, ByVal Read As Boolean, ByVal Write As Boolean)
        Dim access As FileAccess = FileAccess.Read
        If Write Then
            access = If(Read, FileAccess.ReadWrite, FileAccess.Write)
        End If
        Try
            _fs = New FileStream(VolumePath(DriveLetter), FileMode.Open, access, FileShare.ReadWrite)
        Catch ex As Exception
            _fs = Nothing
        End Try
    End Sub

    Private Shared Function VolumePath(ByVal DriveLetter As String) As String
        Return String.Format(My.Settings.VolumePathFormat, DriveLetter.ToUpper)
    End Function

    ''' <summary>
    ''' Returns count sectors from sector on, or an empty array when they cannot all be read.
    ''' </summary>
    Public Function ReadSector(ByVal sector As UInt64, ByVal count As Integer) As Byte()
        Dim b(count * SectorSize - 1) As Byte
        Try
            _fs.Position = CLng(sector) * SectorSize
            Dim done As Integer = 0
            Do While done < b.Length
                Dim n As Integer = _fs.Read(b, done, b.Length - done)
                If n = 0 Then Return New Byte() {}
                done += n
            Loop
            Return b
        Catch ex As Exception
            Return New Byte() {}
        End Try
    End Function

    ''' <summary>
    ''' Writes whole sectors at sector. Returns False when the volume is not open for writing or the
    ''' write fails.
    ''' </summary>
    Public Function WriteSector(ByVal sector As UInt64, ByVal bytes() As Byte) As Boolean
        Try
            _fs.Position = CLng(sector) * SectorSize
            _fs.Write(bytes, 0, bytes.Length)
            _fs.Flush()
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Maps a volume sector to the sector of the disk that holds it, keyed by disk number. A volume
    ''' file is its own disk 0, so the sector maps onto itself.
    ''' </summary>
    Public Function LogicalSectorToPhysicalSector(ByVal sector As UInt64, ByVal bytesPerSector As Integer) As Dictionary(Of Integer, UInt64)
        Dim dict As New Dictionary(Of Integer, UInt64)
        dict.Add(0, sector * CULng(bytesPerSector) \ CULng(SectorSize))
        Return dict
    End Function

    ''' <summary>
    ''' The volume's size in bytes, 0 when it cannot be opened.
    ''' </summary>
    Public Function GetSize(ByVal DriveLetter As String) As ULong
        Try
            Return CULng(New FileInfo(VolumePath(DriveLetter)).Length)
        Catch ex As Exception
            Return 0
        End Try
    End Function

    ''' <summary>
    ''' The bytes of the volume's clusters that its $Bitmap marks free.
    ''' </summary>
    Public Function GetFreeSpace(ByVal DriveLetter As String) As ULong
        Dim nd As New SolroLin.NTFSDrive(DriveLetter)
        If nd.Errors.Count <> 0 Then Return 0
        Dim free As ULong = 0
        Dim clusters As UInt64 = nd.BPD.TotalSectors \ nd.BPD.SectorsPerCluster
        For vcn As UInt64 = 0 To clusters - 1UL
            If nd.IsVCNInUse(vcn) = 0 Then free += 1UL
        Next
        Return free * nd.BPD.SectorsPerCluster * nd.BPD.BytesPerSector
    End Function
End Class
End Namespace

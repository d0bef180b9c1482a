' The wipe window on a copy of the stand-in volume.
Imports System.Linq
Imports PrisaBex

Namespace Tests
Public Class WipeTests

    <Fact>
    Public Sub WipeZeroesTheDeletedFilesClustersAndKeepsLiveFilesAndTheVolume()
        Dim dir As String = VolumeFolder()
        ' Overwrites W.img from N.img on each run, so only the copy gets wiped and N.img stays the
        ' reference for the later byte comparison.
        Dim n As String = Path.Combine(dir, "N.img"), w As String = Path.Combine(dir, "W.img")
        File.Copy(n, w, True)
        ' The record number is taken before the wipe; the lambda reopens the volume on each call
        ' and finds the $DATA extents by this number.
        Dim record As UInt64 = DeletedFilesTests.Row(DeletedFilesTests.OpenDeleted("W"), "deleted-big.bin").Tag
        ' Whether every sector of the deleted file's former extents reads as zeros, read afresh.
        Dim zeros = Function()
                        Dim ds As New DiskSector.Sector("W", True, False)
                        Dim di As SolroLin.NTFSDrive.DataInformation = New SolroLin.NTFSDrive("W").GetMFTRecord(record).colAttributes.Item("$DATA")
                        ' The sector count is inclusive, so an extent from 100 to 107 reads 8
                        ' sectors. No extents gives False, so an empty All cannot pass.
                        Return di.AttributeHeader.colExtents.Count > 0 AndAlso di.AttributeHeader.colExtents.Cast(Of SolroLin.NTFSDrive.Extent)().All( _
                            Function(e) ds.ReadSector(e.FirstSector, e.LastSector - e.FirstSector + 1).All(Function(b) b = 0))
                    End Function
        ' The clusters must be nonzero before wiping, so the later True shows that the wipe
        ' changed them.
        Assert.False(zeros())

        Dim f As frmWipe = DeletedFilesTests.OpenChild(New frmWipe(), "Wipe portions of volume ", "W")
        Assert.True(f.WipeFreeClusters() > 0)

        Assert.True(zeros())
        ' The live file's bytes must match between the two images.
        Assert.Equal(RunBytes("ntfscat", """" & n & """ /Docs/Reports/big.bin"), RunBytes("ntfscat", """" & w & """ /Docs/Reports/big.bin"))
        Assert.Empty(New SolroLin.NTFSDrive("W").Errors)
        File.Delete(w)
    End Sub
End Class
End Namespace

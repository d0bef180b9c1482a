Imports GenericDialog.Dialogs
Imports SolroLin

Namespace PrisaBex
''' <summary>
''' Shows how many clusters of one volume $Bitmap marks free and overwrites them with zeros, so
''' that deleted files can no longer be recovered from them. Wiping is the paid feature "Wipe
''' portions of a NTFS volume".
''' </summary>
Public Class frmWipe

    Public DriveLetter As String = ""
    Public AppName As String = ""
    ''' <summary>
    ''' The main window's one Features instance. Wipe runs only while it reports the feature
    ''' available.
    ''' </summary>
    Public oFeatures As FeaturesOnDemand.Features
    Public Event ChildResized(ByVal f As Form)
    Public Event ChildClosing(ByVal f As Form)

    ''' <summary>
    ''' The FeatureGUID of "Wipe portions of a NTFS volume" in the product's feature set
    ''' (My.Settings).
    ''' </summary>
    Private Const WipeFeatureGUID As String = "42edd398-5275-46d3-8519-8180065b3bc5"

    Private _nd As NTFSDrive
    ''' <summary>
    ''' True once the count has ended, whether it read the volume or failed to open it.
    ''' </summary>
    Friend Ready As Boolean = False

    Private Sub frmWipe_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' The count runs on the first Timer1 tick, so the window is drawn first, and a failure's
        ' message box and Close happen outside the Load handler.
        Timer1.Enabled = True
    End Sub

    Private Sub Timer1_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        Timer1.Enabled = False
        _nd = New NTFSDrive(DriveLetter)
        Dim errs As ArrayList = _nd.Errors
        If errs.Count <> 0 Then
            Ready = True
            PrivateMsgBox(Me, Me.Icon, AppName, "Volume " & DriveLetter & " cannot be read:" & vbNewLine & vbNewLine _
                          & Join(errs.ToArray(), vbNewLine), "OK", "", "", 2, False)
            Me.Close()
            Exit Sub
        End If
        Dim free As Long = 0
        For c As UInt64 = 0 To Clusters() - 1UL
            If _nd.IsVCNInUse(c) = 0 Then
                free += 1
            End If
        Next
        lblFree.Text = "Volume " & DriveLetter & " has " & free & " free clusters of " & Clusters() & " (" _
                       & Utility.ConvertBytesToString(free * ClusterBytes()) & ")." & vbNewLine & vbNewLine _
                       & "Wiping overwrites every free cluster with zeros, so deleted files cannot be recovered from them. Files in use are not touched."
        btnWipe.Enabled = True
        Ready = True
    End Sub

    ''' <summary>
    ''' The volume's clusters, 0 to TotalSectors / SectorsPerCluster - 1.
    ''' </summary>
    Private Function Clusters() As UInt64
        Return _nd.BPD.TotalSectors \ _nd.BPD.SectorsPerCluster
    End Function

    Private Function ClusterBytes() As UInt64
        Return CULng(_nd.BPD.SectorsPerCluster) * _nd.BPD.BytesPerSector
    End Function

    Private Sub btnWipe_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnWipe.Click
        If oFeatures.FeatureAvailable(WipeFeatureGUID) = False Then
            PrivateMsgBox(Me, Me.Icon, AppName, "Wiping free clusters needs the feature ""Wipe portions of a NTFS volume""." & vbNewLine & vbNewLine _
                          & "You can buy it under Help > Features On Demand.", "OK", "", "", 0, False)
            Exit Sub
        End If
        Dim wiped As Long = WipeFreeClusters()
        If wiped < 0 Then
            PrivateMsgBox(Me, Me.Icon, AppName, "Volume " & DriveLetter & " could not be written; the wipe stopped.", "OK", "", "", 2, False)
        Else
            PrivateMsgBox(Me, Me.Icon, AppName, "Overwrote " & wiped & " free clusters (" & Utility.ConvertBytesToString(wiped * ClusterBytes()) _
                          & ") of volume " & DriveLetter & " with zeros.", "OK", "", "", 0, False)
        End If
    End Sub

    ''' <summary>
    ''' Overwrites with zeros every cluster that $Bitmap marks free (IsVCNInUse 0); clusters in use
    ''' or of unknown state are left alone. Returns how many clusters it overwrote, or -1 when a
    ''' write failed.
    ''' </summary>
    Friend Function WipeFreeClusters() As Long
        Dim ds As New DiskSector.Sector(DriveLetter, True, True)
        Dim spc As UInt64 = _nd.BPD.SectorsPerCluster
        Dim zeros(ClusterBytes() - 1) As Byte
        Dim wiped As Long = 0
        For c As UInt64 = 0 To Clusters() - 1UL
            If _nd.IsVCNInUse(c) = 0 Then
                If Not ds.WriteSector(c * spc, zeros) Then
                    Return -1
                End If
                wiped += 1
            End If
        Next
        Return wiped
    End Function

    Private Sub frmWipe_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        RaiseEvent ChildResized(Me)
    End Sub

    Private Sub frmWipe_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        RaiseEvent ChildClosing(Me)
    End Sub

End Class
End Namespace

Imports SolroLin

Namespace PrisaBex
''' <summary>
''' Lists the drive letters A to Z whose volume opens as NTFS and lets the user pick one or more.
''' The caller reads SelectedDrives and Cancelled after ShowDialog and then closes the dialog.
''' </summary>
Public Class frmOpenNTFSVolumeDialog

    ''' <summary>
    ''' Bare letters such as "N". Never Nothing; empty unless OK was clicked.
    ''' </summary>
    Public SelectedDrives As New ArrayList
    ''' <summary>
    ''' True unless the dialog was left with OK, so Cancel and the close box both count as cancel.
    ''' </summary>
    Public Cancelled As Boolean = True

    Private Sub frmOpenNTFSVolumeDialog_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Me.Cursor = Cursors.WaitCursor
        ' A letter is listed only when its volume opens with no errors, which also rules out
        ' letters with no volume behind them. Items are shown as "N:".
        For c As Integer = Asc("A") To Asc("Z")
            Dim drv As New NTFSDrive(Chr(c))
            If drv.Errors.Count = 0 Then
                lstVolumes.Items.Add(Chr(c) & ":")
            End If
        Next
        Me.Cursor = Cursors.Default
    End Sub

    Private Sub lstVolumes_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstVolumes.SelectedIndexChanged
        btnOK.Enabled = (lstVolumes.SelectedItems.Count > 0)
    End Sub

    Private Sub lstVolumes_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstVolumes.DoubleClick
        If lstVolumes.SelectedItems.Count > 0 Then
            btnOK.PerformClick()
        End If
    End Sub

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        SelectedDrives.Clear()
        For Each s As String In lstVolumes.SelectedItems
            SelectedDrives.Add(s.Substring(0, 1))
        Next
        Cancelled = False
        ' Setting DialogResult ends ShowDialog; the caller closes the form.
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
    End Sub

End Class
End Namespace

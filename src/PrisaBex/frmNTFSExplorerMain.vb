' Hosts an MDI window that opens per-volume child windows for browsing a volume, finding deleted
' files on it and wiping parts of it. Each of the three menu paths shows the volume picker dialog.
' For every selected drive it then either focuses a child that is already open or creates, wires
' and registers a new one. Open children are tracked in colChildForms under their window title;
' they raise ChildClosing to drop that entry and ChildResized to clear the menu icon. A one-shot
' timer runs the administrator check after loading, and a second timer closes the application when
' the feature object reports that this instance may not run.
Imports GenericDialog.Dialogs
Imports SolroLin
Imports FeaturesOnDemand

Namespace PrisaBex
Public Class frmNTFSExplorerMain

    'DO *NOT* CHANGE THIS:
    Private AppName As String = "Evlarel NTFS Explorer"
    Private AppVersion As String = "1.3"
    Private AppAuthor As String = "EvlarelPrime"
    Private AppCopyright As String = "© 2009 by EvlarelPrime, all rights reserved."
    Private AppWebLink As String = "http://evlarel.example"
    Private AppComment As String = ".NET DLL for accessing NTFS available separately."

    ''' <summary>
    ''' Open child windows keyed by their title text, e.g. "Volume " plus the drive string; the key
    ''' must equal the child's Text because ChildClosing removes entries by Text.
    ''' </summary>
    Private colChildForms As New Collection()
    ''' <summary>
    ''' Shared with the deleted-files and wipe children, so they see the same feature state as the
    ''' Features menu.
    ''' </summary>
    Private oFeatures As Features = New Features(My.Settings, AppName, True, "")

    Private Sub Form1_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Me.Text = AppName
        ' Defers Init to the first Timer1 tick, so the admin check and any Close happen after Load
        ' has returned rather than inside it.
        Me.Timer1.Enabled = True
    End Sub

    Private Sub Init()
        '1. Check for administrator privleges:
        If False = Utility.IsAdministrator() Then
            PrivateMsgBox(Me, Me.Icon, AppName, "Windows requires an application to have administrator rights to open a file handle on an entire disk volume." & vbNewLine & vbNewLine _
                          & "Log on as an administrator, or use 'Run as administrator'." & vbNewLine & vbNewLine _
                          & AppName & " will now close.", "OK", "", "", 0, False)
            Me.Close()
        End If
    End Sub

    ''' <summary>
    ''' Clears the image on the first menu strip item, where WinForms shows a maximized MDI child's
    ''' icon; it is called after every child show, child resize and main-window resize.
    ''' </summary>
    Public Sub ChildIconRemove()
        MenuStrip1.Items(0).Image = Nothing
    End Sub

    Private Sub OpenDialog()
        Dim f As New frmOpenNTFSVolumeDialog()
        f.Icon = Me.Icon
        f.ShowDialog()
        Me.Focus()
        ' The loop below needs a non-Nothing list; an empty list opens nothing.
        Dim ary As ArrayList = f.SelectedDrives
        Dim Cancel As Object = f.Cancelled
        f.Close()
        Me.Focus()
        Me.Focus()
        Me.Focus()

        For Each DriveLetterName As String In ary
            ' An existing title key means this volume is already open in this kind of window, so
            ' the matching MDI child is focused instead of opening a duplicate.
            If colChildForms.Contains("Volume " + DriveLetterName) Then
                For Each MDIChild As Form In Me.MdiChildren
                    If MDIChild.Text = ("Volume " + DriveLetterName) Then
                        MDIChild.Focus()
                        Exit For
                    End If
                Next
            Else
                Dim msg As New frmNTFSExplorerChild()
                msg.DriveLetter = DriveLetterName
                msg.Text = "Volume " + DriveLetterName
                msg.Icon = Me.Icon
                msg.AppName = AppName
                msg.MdiParent = Me
                ' ChildClosing keeps colChildForms in step with the windows that are actually
                ' open.
                AddHandler msg.ChildResized, AddressOf ChildResized
                AddHandler msg.ChildClosing, AddressOf ChildClosing
                ' Registered with the same string just set as Text, which keeps the key/title
                ' pairing that ChildClosing relies on.
                colChildForms.Add(msg, "Volume " + DriveLetterName)
                msg.Show()
                ChildIconRemove()
            End If
        Next
    End Sub

    ''' <summary>
    ''' Follows the same flow as OpenDialog, but with frmDeletedFiles and a different title prefix;
    ''' because the keys differ, one drive can be open in both kinds of window at once.
    ''' </summary>
    Private Sub SearchForDeletedFilesOnNTFSVolumeToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SearchForDeletedFilesOnNTFSVolumeToolStripMenuItem.Click
        Dim f As New frmOpenNTFSVolumeDialog()
        f.Icon = Me.Icon
        f.ShowDialog()
        Dim ary As ArrayList = f.SelectedDrives
        Dim Cancel As Object = f.Cancelled
        f.Close()
        Me.Focus()

        For Each DriveLetterName As String In ary
            If colChildForms.Contains("Find deleted files on volume " + DriveLetterName) Then
                For Each MDIChild As Form In Me.MdiChildren
                    If MDIChild.Text = ("Find deleted files on volume " + DriveLetterName) Then
                        MDIChild.Focus()
                        Exit For
                    End If
                Next
            Else
                Dim msg As New frmDeletedFiles()
                msg.DriveLetter = DriveLetterName
                msg.Text = "Find deleted files on volume " + DriveLetterName
                msg.Icon = Me.Icon
                ' Unlike the volume browser, this child is given the shared feature object.
                msg.oFeatures = oFeatures
                msg.AppName = AppName
                msg.MdiParent = Me
                AddHandler msg.ChildResized, AddressOf ChildResized
                AddHandler msg.ChildClosing, AddressOf ChildClosing
                colChildForms.Add(msg, "Find deleted files on volume " + DriveLetterName)
                msg.Show()
                ChildIconRemove()
            End If
        Next
    End Sub

    Private Sub OpenNTFSVolumeToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OpenNTFSVolumeToolStripMenuItem.Click
        OpenDialog()
    End Sub

    ''' <summary>
    ''' Removal uses the closing form's Text; if no such key exists, the Collection throws and the
    ''' exception is ignored, so closing always proceeds.
    ''' </summary>
    Private Sub ChildClosing(ByVal f As Form)
        Try
            colChildForms.Remove(f.Text)
        Catch ex As Exception
        End Try
    End Sub

    Private Sub ChildResized(ByVal f As Form)
        ChildIconRemove()
    End Sub

    ''' <summary>
    ''' Clears the menu icon again on every main-window resize.
    ''' </summary>
    Private Sub frmNTFSExplorerMain_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        ChildIconRemove()
    End Sub

    Private Sub ExitToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ExitToolStripMenuItem.Click
        Me.Close()
    End Sub

    Private Sub Timer1_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        ' Disabled first, so Init runs only once even though the timer would otherwise keep
        ' ticking.
        Me.Timer1.Enabled = False
        Init()
    End Sub

    Private Sub AboutToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AboutToolStripMenuItem.Click
        ' Builds the about text from the App* fields, with a blank line between each part.
        PrivateMsgBox(Me, Me.Icon, AppName, AppName + " Version " + AppVersion + " by " + AppAuthor + vbNewLine + vbNewLine _
                      + AppWebLink + vbNewLine + vbNewLine _
                      + AppCopyright + vbNewLine + vbNewLine _
                      + AppComment, _
                      "OK", "", "", 0, False)
    End Sub

    Private Sub FeaturesOnDemandToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FeaturesOnDemandToolStripMenuItem.Click
        oFeatures.ShowFeaturesDialog()
    End Sub

    Private Sub timerInstanceGUIDRevoke_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles timerInstanceGUIDRevoke.Tick
        If oFeatures.InstanceGUIDAllowedToRun = False Then
            ' The timer is stopped before the message box, so a later tick cannot show a second
            ' box while this one is still open.
            Me.timerInstanceGUIDRevoke.Enabled = False
            PrivateMsgBox(Me, Me.Icon, AppName, "This instance of this application is not allowed to run due to fraud.", "OK", "", "", 1, False)
            Me.Close()
        End If
    End Sub

    ''' <summary>
    ''' Uses the open flow a third time, with frmWipe and the "Wipe portions of volume " prefix;
    ''' this child also gets the shared feature object.
    ''' </summary>
    Private Sub WipePortionsOfANTFSVolumeToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles WipePortionsOfANTFSVolumeToolStripMenuItem.Click
        Dim f As New frmOpenNTFSVolumeDialog()
        f.Icon = Me.Icon
        f.ShowDialog()
        Dim ary As ArrayList = f.SelectedDrives
        Dim Cancel As Object = f.Cancelled
        f.Close()
        Me.Focus()

        For Each DriveLetterName As String In ary
            If colChildForms.Contains("Wipe portions of volume " + DriveLetterName) Then
                For Each MDIChild As Form In Me.MdiChildren
                    If MDIChild.Text = ("Wipe portions of volume " + DriveLetterName) Then
                        MDIChild.Focus()
                        Exit For
                    End If
                Next
            Else
                Dim msg As New frmWipe()
                msg.DriveLetter = DriveLetterName
                msg.Text = "Wipe portions of volume " + DriveLetterName
                msg.Icon = Me.Icon
                msg.oFeatures = oFeatures
                msg.AppName = AppName
                msg.MdiParent = Me
                AddHandler msg.ChildResized, AddressOf ChildResized
                AddHandler msg.ChildClosing, AddressOf ChildClosing
                colChildForms.Add(msg, "Wipe portions of volume " + DriveLetterName)
                msg.Show()
                ChildIconRemove()
            End If
        Next
    End Sub
End Class
End Namespace

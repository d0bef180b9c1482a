' Shows the application's optional features with their activation state, lets the user buy, buy
' again, or reset them from a right-click menu, and saves or restores their registration through a
' .fod text file. Loading only starts Timer1; its first tick runs Init, which builds the scaled
' image lists and then calls UpdateFeatures to rebuild ListView1 from colFeatures. Each action
' that changes state (purchase, reset, server refresh, restore) edits or replaces colFeatures and
' then calls UpdateFeatures again, so the list is redrawn from the collection rather than patched.
' The right-click handler stores the clicked row's UniqueGUID in ContextMenuStrip1.Tag and
' SelectedUniqueGUID, the menu handlers look the feature up again by that Tag, and UpdateFeatures
' reselects the row matching SelectedUniqueGUID.
Imports System.IO

Namespace FeaturesOnDemand
Public Class frmFeatures

    ''' <summary>
    ''' Feature objects the list is built from; refresh, clone and restore each replace the whole
    ''' collection, so code must not hold on to the old one after those calls.
    ''' </summary>
    Public colFeatures As Collection
    ''' <summary>
    ''' Never assigned in this form, so it must be set from outside before the form loads; counter
    ''' totals, purchase URLs, server refresh, the refresh cooldown, backup and restore all go
    ''' through it.
    ''' </summary>
    Public oFeatures As Features
    ''' <summary>
    ''' UniqueGUID of the row last right-clicked or newly cloned; UpdateFeatures compares each
    ''' feature with it to keep that row selected and scrolled into view after every rebuild.
    ''' </summary>
    Private SelectedUniqueGUID = ""

    ''' <summary>
    ''' Turns an ImageList entry into the form's icon by copying it to a Bitmap and wrapping its
    ''' HICON; any exception, such as an index out of range, is swallowed and the form keeps its
    ''' current icon.
    ''' </summary>
    Private Sub SetFormIconFromImageList(ByVal frmTemp As Form, ByVal il As ImageList, ByVal index As Integer)

        Try
            Dim img As Image = il.Images.Item(index)
            Dim bmp As New Bitmap(img)
            Dim ico As Icon = Icon.FromHandle(bmp.GetHicon)
            frmTemp.Icon = ico
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Init runs on the first timer tick rather than here, so the image scaling and the list fill
    ''' happen after Load has returned; index 1 is the same image UpdateFeatures uses for activated
    ''' rows.
    ''' </summary>
    Private Sub frmFeatures_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load


        Timer1.Enabled = True

        SetFormIconFromImageList(Me, ImageList1, 1)

    End Sub

    ''' <summary>
    ''' For each image in ImageList1 it makes a same-size copy and bicubic-scales it to 128x128 for
    ''' ilLargeImages and 24x24 for ilSmallImages, so both lists keep ImageList1's index order: 0
    ''' for not activated, failed or error, 1 for activated and 2 for pending. Because it appends to
    ''' those lists, it must run only once.
    ''' </summary>
    Private Sub Init()

        ' Disabled first so a later tick cannot call Init again and append a second set of images.
        Timer1.Enabled = False

        For i = 0 To ImageList1.Images.Count - 1
            Dim img As Image = ImageList1.Images.Item(i)
            ' Drawing onto a new bitmap gives a copy separate from ImageList1's image, so the copy
            ' can be disposed at the end of each pass.
            Dim bmp As New Bitmap(img.Width, img.Height)

            Dim g As Graphics = Graphics.FromImage(bmp)
            g.DrawImageUnscaled(img, New System.Drawing.Point(0, 0))
            g.Dispose()

            ' The whole copy is the source rectangle, so a 16x16 image is enlarged eight times to
            ' fill 128x128.
            Dim bmpLarge As New Bitmap(128, 128)
            g = Graphics.FromImage(bmpLarge)
            g.InterpolationMode = Drawing2D.InterpolationMode.HighQualityBicubic
            g.DrawImage(bmp, _
              New System.Drawing.Rectangle(0, 0, 128, 128), _
              New System.Drawing.Rectangle(0, 0, bmp.Width, bmp.Height), _
              GraphicsUnit.Pixel)
            g.Dispose()

            ilLargeImages.Images.Add(bmpLarge)

            Dim bmpMed As New Bitmap(48, 48)
            g = Graphics.FromImage(bmpMed)
            g.InterpolationMode = Drawing2D.InterpolationMode.HighQualityBicubic
            g.DrawImage(bmp, _
              New System.Drawing.Rectangle(0, 0, 48, 48), _
              New System.Drawing.Rectangle(0, 0, bmp.Width, bmp.Height), _
              GraphicsUnit.Pixel)
            g.Dispose()
            bmpMed.Dispose()

            Dim bmpSmall As New Bitmap(24, 24)
            g = Graphics.FromImage(bmpSmall)
            g.InterpolationMode = Drawing2D.InterpolationMode.HighQualityBicubic
            g.DrawImage(bmp, _
              New System.Drawing.Rectangle(0, 0, 24, 24), _
              New System.Drawing.Rectangle(0, 0, bmp.Width, bmp.Height), _
              GraphicsUnit.Pixel)
            g.Dispose()
            ilSmallImages.Images.Add(bmpSmall)

            g.Dispose()
            bmp.Dispose()

        Next


        UpdateFeatures()

    End Sub

    ''' <summary>
    ''' Clears ListView1 and adds one item per feature in colFeatures, with the description as text,
    ''' the status and UniqueGUID as subitems, and a tooltip built from fragments chosen by the
    ''' upper-cased status. A status outside the four cases keeps the default image and leaves the
    ''' tooltip as just ".".
    ''' </summary>
    Private Sub UpdateFeatures()

        ListView1.Items.Clear()

        For Each F As Feature In colFeatures

            Dim li As New ListViewItem
            li.Text = F.Description
            ' The right-click handler reads Name back as the lookup key, so it must stay the
            ' UniqueGUID.
            li.Name = F.UniqueGUID

            Dim sTempDescription = ""
            Dim TempStatus = ""

            ' The status column mirrors F.Status except on the activated path whose key fails
            ' verification, where it becomes "Error".
            TempStatus = F.Status

            Select Case F.Status.ToUpper
                Case "NOT ACTIVATED"
                    li.ImageIndex = 0
                    sTempDescription = sTempDescription & "Right click to check pricing or buy. "
                    Dim sTempReason = F.FailureOrPendingReason
                    ' A reason that equals the text "FailureOrPendingReason" in any case is
                    ' treated as empty and not shown.
                    If sTempReason.ToUpper = "FAILUREORPENDINGREASON" Then sTempReason = ""
                    If sTempReason <> "" Then
                        sTempDescription = sTempDescription & "Not Activated Reason: " & sTempReason & ". "
                    End If
                Case "ACTIVATED"
                    li.ImageIndex = 1
                    ' When the key does not verify, the row gets the not-activated image and
                    ' status "Error", but the registered user is still appended below.
                    If F.CryptoPassed = True Then
                        If F.CounterGUID <> "" Then
                            ' Counter features show the value oFeatures.CounterSum returns for the
                            ' row's CounterGUID instead of "Ready to use".
                            sTempDescription = sTempDescription & "Total available: " & oFeatures.CounterSum(F.CounterGUID) & ". "
                        Else
                            sTempDescription = sTempDescription & "Ready to use. "
                        End If

                    Else
                        TempStatus = "Error"
                        sTempDescription = sTempDescription & "Registration key is corrupt. "
                        li.ImageIndex = 0
                    End If
                    sTempDescription = sTempDescription & "Registered user: " & F.User & ". "
                Case "FAILED"
                    li.ImageIndex = 0
                    sTempDescription = sTempDescription & "Failure reason: " & F.FailureOrPendingReason & ". "
                Case "PENDING"
                    li.ImageIndex = 2
                    sTempDescription = sTempDescription & "Pending since: " & F.Timestamp & ". "
                    If F.FailureOrPendingReason = "" Then
                        sTempDescription = sTempDescription & "If you close this window, the application will continue checking. "
                    Else
                        sTempDescription = sTempDescription & F.FailureOrPendingReason & " "
                    End If
            End Select

            li.SubItems.Add(TempStatus)
            li.SubItems.Add(F.UniqueGUID)

            ' Each fragment ends in a space, so the text is trimmed and a final period forced; a
            ' pending row with reason "Waiting" goes from "Pending since: X. Waiting " to "Pending
            ' since: X. Waiting.".
            sTempDescription = sTempDescription.Trim
            If sTempDescription.EndsWith(".") = False Then
                sTempDescription = sTempDescription & "."
            End If

            If sTempDescription <> "" Then
                li.ToolTipText = sTempDescription
            End If

            If F.UniqueGUID = SelectedUniqueGUID Then
                li.Selected = True
            End If

            ListView1.Items.Add(li)

            ' Scrolling is done after Add, since EnsureVisible needs the item to already belong to
            ' the ListView.
            If F.UniqueGUID = SelectedUniqueGUID Then
                li.EnsureVisible()
            End If

        Next


    End Sub

    Private Sub WebBrowser1_Navigated(ByVal sender As System.Object, ByVal e As System.Windows.Forms.WebBrowserNavigatedEventArgs)

    End Sub

    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        Init()
    End Sub

    ''' <summary>
    ''' Acts on right clicks only: finds the row under the cursor, remembers its UniqueGUID in the
    ''' menu's Tag for the menu handlers and in SelectedUniqueGUID for reselection, then enables
    ''' only the actions valid for that feature's status before showing the menu.
    ''' </summary>
    Private Sub ListView1_MouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles ListView1.MouseClick

        If e.Button = Windows.Forms.MouseButtons.Right Then
            Dim li = ListView1.GetItemAt(e.X, e.Y)
            If Not li Is Nothing Then

                Dim sTag = ""
                sTag = li.Name

                ContextMenuStrip1.Tag = sTag
                SelectedUniqueGUID = sTag

                Dim bCounter = False
                Dim TempStatus = ""
                Dim TempCounterGUID = ""
                For Each F As Feature In colFeatures
                    If F.UniqueGUID = sTag Then
                        If F.CounterGUID <> "" Then
                            bCounter = True
                        End If
                        TempStatus = F.Status.ToUpper
                        TempCounterGUID = F.CounterGUID
                        Exit For
                    End If
                Next

                ' All three items start disabled so nothing stays enabled from an earlier click.
                ' Failed or not activated enables Purchase, pending enables Reset, and activated
                ' enables Purchase Another only for counter features; if no feature matches the
                ' Tag, TempStatus stays empty and all three remain disabled.
                PurchaseToolStripMenuItem.Enabled = False
                PurchaseAnotherToolStripMenuItem.Enabled = False
                ResetToolStripMenuItem.Enabled = False

                If bCounter = True Then
                    Select Case TempStatus
                        Case "FAILED"
                            PurchaseToolStripMenuItem.Enabled = True
                        Case "NOT ACTIVATED"
                            PurchaseToolStripMenuItem.Enabled = True
                        Case "ACTIVATED"
                            PurchaseAnotherToolStripMenuItem.Enabled = True
                        Case "PENDING"
                            ResetToolStripMenuItem.Enabled = True
                    End Select
                Else
                    Select Case TempStatus
                        Case "FAILED"
                            PurchaseToolStripMenuItem.Enabled = True
                        Case "NOT ACTIVATED"
                            PurchaseToolStripMenuItem.Enabled = True
                        Case "PENDING"
                            ResetToolStripMenuItem.Enabled = True
                    End Select
                End If


                ContextMenuStrip1.Show(ListView1, e.X, e.Y)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Opens frmPurchase modally on an order page whose URL carries the product, instance, feature
    ''' and unique GUIDs plus the sandbox argument, and returns whether Buy was pressed. BuyClicked
    ''' is read after ShowDialog returns and before Close.
    ''' </summary>
    Private Function PurchaseDialog(ByVal FeatureGUID As String, ByVal UniqueGUID As String) As Boolean

        Dim fPurchase As New frmPurchase
        fPurchase.Icon = Me.Icon
        fPurchase.URL = oFeatures.GetBaseURL() & "/orderbyproductguid.aspx?productguid=" & oFeatures.ProductGUID & "&instanceguid=" & oFeatures.InstanceGUID & "&featureguid=" & FeatureGUID & "&uniqueguid=" & UniqueGUID & oFeatures.GetSandBoxURLArg
        fPurchase.ShowDialog()

        Dim bDialogResultSave As Boolean = False
        bDialogResultSave = fPurchase.BuyClicked
        fPurchase.Close()

        Return bDialogResultSave

    End Function

    ''' <summary>
    ''' Looks the feature up by the menu's Tag; with no match nothing happens. On confirmation the
    ''' feature's UniqueGUID is passed to RefreshFromServer, which hands it on to
    ''' GetFeatureStatusFromWeb.
    ''' </summary>
    Private Sub ResetToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ResetToolStripMenuItem.Click

        Dim TempFeature As Feature = Nothing
        For Each F As Feature In colFeatures
            If F.UniqueGUID = ContextMenuStrip1.Tag Then
                TempFeature = F
                Exit For
            End If
        Next

        If Not TempFeature Is Nothing Then

            ' The answer is compared with the "Yes" button text in upper case, so only that button
            ' goes on to reset.
            Dim answer = Me.PrivateFeaturesMsgBox(Me, Me.Icon, "Reset Status", "When you clicked the 'Buy' button in the Purchase window, this features status was set to pending." & vbCrLf & vbCrLf & _
                                          "As long as this features status is set to pending it will check for payment completion and a registration key." & vbCrLf & vbCrLf & _
                                          "If you did purchase this feature, PayPal will eventually notify our servers and registration will complete." & _
                                          vbCrLf & vbCrLf & "If you did not actually purchase this feature, you can reset its status back to 'Not Avtivated' to allow you to purchase the feature." & vbCrLf & vbCrLf & "Do you want to reset this features status to 'Not Activated'?" _
                                          , "Cancel", "Yes", "", 1, True, -1, False)
            If answer.ToUpper = "YES" Then

                ' The local status is changed before the server call, so the list shows it even
                ' when the refresh returns Nothing and colFeatures is kept.
                TempFeature.Status = "Not Activated"
                RefreshFromServer(TempFeature.UniqueGUID)
                oFeatures._CheckStatusIntervalMinutes = 2
                UpdateFeatures()
            End If
        End If

    End Sub

    ''' <summary>
    ''' When the purchase page reports Buy, the feature is marked Pending locally, a refresh without
    ''' a reset GUID is requested, and the list is redrawn.
    ''' </summary>
    Private Sub PurchaseToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PurchaseToolStripMenuItem.Click

        Dim TempFeature As Feature = Nothing
        For Each F As Feature In colFeatures
            If F.UniqueGUID = ContextMenuStrip1.Tag Then
                TempFeature = F
                Exit For
            End If
        Next

        If Not TempFeature Is Nothing Then

            If PurchaseDialog(TempFeature.FeatureGUID, TempFeature.UniqueGUID) = True Then
                TempFeature.Status = "Pending"
                RefreshFromServer("")
                oFeatures._CheckStatusIntervalMinutes = 2
                UpdateFeatures()
            End If
        End If

    End Sub

    ''' <summary>
    ''' Buys one more unit of a counter feature. The loop below looks for the copy by
    ''' sNewUniqueGUID, so CloneCounter must fill that argument as well as returning the new
    ''' collection.
    ''' </summary>
    Private Sub PurchaseAnotherToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PurchaseAnotherToolStripMenuItem.Click

        Dim TempFeature As Feature = Nothing
        For Each F As Feature In colFeatures
            If F.UniqueGUID = ContextMenuStrip1.Tag Then
                TempFeature = F
                Exit For
            End If
        Next

        If Not TempFeature Is Nothing Then

            Dim NewFeature As Feature = Nothing
            Dim sNewUniqueGUID = ""
            Dim colNew = oFeatures.CloneCounter(TempFeature, sNewUniqueGUID)

            Dim sNewFeatureGUID = ""
            Dim bFound = False
            For Each F As Feature In colNew
                If F.UniqueGUID = sNewUniqueGUID Then
                    sNewFeatureGUID = F.FeatureGUID
                    TempFeature = F
                    bFound = True
                    Exit For
                End If
            Next

            ' The new collection is installed and its row selected before the purchase page opens,
            ' so the new row stays listed even if the user does not buy.
            If bFound = True Then


                SelectedUniqueGUID = TempFeature.UniqueGUID

                colFeatures = colNew
                UpdateFeatures()

                If PurchaseDialog(TempFeature.FeatureGUID, TempFeature.UniqueGUID) = True Then
                    TempFeature.Status = "Pending"
                    RefreshFromServer("")
                    oFeatures._CheckStatusIntervalMinutes = 2
                    UpdateFeatures()
                End If


            End If

        End If

    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        ' Closing a modal dialog only hides it, so this instance and its collection are kept for
        ' the next time the dialog is shown. Hide would leave the other windows disabled under Mono.
        Me.Close()
    End Sub

    ''' <summary>
    ''' Disables Button3 and starts its countdown timer, asks the server for current status (passing
    ''' a UniqueGUID to reset from pending, or an empty one for none), and sets the check interval
    ''' to two minutes. A returned collection replaces colFeatures and the list is rebuilt; on
    ''' Nothing both stay as they were.
    ''' </summary>
    Private Sub RefreshFromServer(ByVal sResetUniqueGUIDFromPendingToNotAvtivated As String)
        timerRefreshButton.Enabled = True
        Button3.Enabled = False
        Dim colFeatureUpdated As Collection = Nothing
        colFeatureUpdated = oFeatures.GetFeatureStatusFromWeb(sResetUniqueGUIDFromPendingToNotAvtivated)
        oFeatures._CheckStatusIntervalMinutes = 2
        If Not colFeatureUpdated Is Nothing Then
            colFeatures = colFeatureUpdated
            UpdateFeatures()
        End If
    End Sub

    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button3.Click
        RefreshFromServer("")

    End Sub

    ''' <summary>
    ''' Button3 stays disabled until one minute after oFeatures._LastRegistrationRefresh. For
    ''' example, 35 seconds after the last refresh TS is 25 seconds and the button reads "Check
    ''' Status 25"; once the minute passes it is re-enabled and this timer stops.
    ''' </summary>
    Private Sub timerRefreshButton_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles timerRefreshButton.Tick

        If oFeatures._LastRegistrationRefresh.AddMinutes(1) <= Now Then
            Button3.Text = "Check Status"
            Button3.Enabled = True
            timerRefreshButton.Enabled = False
        Else
            Dim TS = oFeatures._LastRegistrationRefresh.AddMinutes(1) - Now
            Button3.Text = "Check Status " & TS.Seconds
        End If

    End Sub

    ''' <summary>
    ''' Writes "KEY|value" lines for APPNAME, PRODUCTGUID and INSTANCEGUID, a FEATURES marker, then
    ''' the serialized collection. Button5 takes everything after the marker as feature data, so the
    ''' marker has to come after the headers.
    ''' </summary>
    Private Sub Button4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button4.Click
        Dim sFileName As String = oFeatures.AppName & " " & oFeatures.InstanceGUID & " Features On Demand Backup.fod"
        SaveFileDialog1.DefaultExt = "fod"
        SaveFileDialog1.Filter = "Features On Demand Backup Files (*.fod)|*.fod"
        SaveFileDialog1.FileName = sFileName
        SaveFileDialog1.OverwritePrompt = True
        If SaveFileDialog1.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
            Try
                ' Errors from deleting the old file, such as it not existing, are ignored.
                Kill(SaveFileDialog1.FileName)
            Catch ex As Exception

            End Try

            Dim sw As StreamWriter = File.CreateText(SaveFileDialog1.FileName)

            sw.WriteLine("APPNAME|" & oFeatures.AppName)
            sw.WriteLine("PRODUCTGUID|" & oFeatures.ProductGUID)
            sw.WriteLine("INSTANCEGUID|" & oFeatures.InstanceGUID)

            sw.WriteLine("FEATURES")
            sw.WriteLine(oFeatures.FeatureCollectionToString(colFeatures))
            sw.Flush()
            sw.Close()
        End If
    End Sub

    ''' <summary>
    ''' Reads the header lines until FEATURES and takes the rest of the file as the feature string.
    ''' The product GUID must match; for the same instance the user confirms, and for another
    ''' instance the server is asked about instance resets first. colFeatures is replaced only after
    ''' a confirmed restore.
    ''' </summary>
    Private Sub Button5_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button5.Click

        Dim sFileName As String = oFeatures.AppName & " " & oFeatures.InstanceGUID & " Features On Demand Backup.fod"
        OpenFileDialog1.DefaultExt = "fod"
        OpenFileDialog1.Filter = "Features On Demand Backup Files (*.fod)|*.fod"
        OpenFileDialog1.FileName = sFileName
        If OpenFileDialog1.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then


            Dim sr As StreamReader = File.OpenText(OpenFileDialog1.FileName)
            Dim sInstanceGUID = ""
            Dim sProductGUID = ""
            Dim sFeatureCollectionString = ""
            Dim sLine = ""
            Dim b As Boolean = False
            Try
                ' The loop ends at the FEATURES line; if the file ends first, ReadLine gives
                ' Nothing, StartsWith throws, and the outer Catch leaves the values read so far
                ' with no feature string.
                Do
                    sLine = sr.ReadLine
                    If sLine.StartsWith("PRODUCTGUID|") Then
                        Try
                            Dim a() As String = Nothing
                            a = sLine.Split("|"c)
                            ' Only the text between the first and second "|" is kept as the value.
                            sProductGUID = a(1)
                        Catch ex As Exception

                        End Try
                    End If
                    If sLine.StartsWith("INSTANCEGUID|") Then
                        Try
                            Dim a() As String = Nothing
                            a = sLine.Split("|"c)
                            sInstanceGUID = a(1)
                        Catch ex As Exception

                        End Try
                    End If


                    If sLine.StartsWith("FEATURES") Then
                        Try
                            sFeatureCollectionString = sr.ReadToEnd
                            Exit Do
                        Catch ex As Exception

                        End Try
                    End If

                Loop


                sr.Close()
            Catch ex As Exception

            End Try

            If oFeatures.ProductGUID <> sProductGUID Then
                Me.PrivateFeaturesMsgBox(Me, Me.Icon, Me.Text, "The backup file you selected is for a different application, unable to restore.", "OK", "", "", 1, False, -1, False)
                Exit Sub
            End If

            Dim colRestored As New Collection

            colRestored = oFeatures.FeatureStringSetToCollection(sProductGUID, sInstanceGUID, sFeatureCollectionString)
            Dim sCurrentRegisteredFeatures = ""
            ' Both lists name only features whose key verifies, so the confirmation shows what
            ' will be replaced and by what, with "none" when a list is empty.
            For Each F As Feature In colFeatures
                If F.CryptoPassed = True Then
                    sCurrentRegisteredFeatures = sCurrentRegisteredFeatures & F.Description & vbCrLf
                End If
            Next
            If sCurrentRegisteredFeatures = "" Then sCurrentRegisteredFeatures = "none"

            Dim sCurrentRegisteredBackupFeatures = ""
            For Each F As Feature In colRestored
                If F.CryptoPassed = True Then
                    sCurrentRegisteredBackupFeatures = sCurrentRegisteredBackupFeatures & F.Description & vbCrLf
                End If
            Next
            If sCurrentRegisteredBackupFeatures = "" Then sCurrentRegisteredBackupFeatures = "none"

            ' b stays False unless the user confirms here or the instance reset below succeeds.
            If oFeatures.InstanceGUID = sInstanceGUID Then
                Dim answer = Me.PrivateFeaturesMsgBox(Me, Me.Icon, Me.Text, "The Activated features in the backup will replace the current Activated features." & vbCrLf & vbCrLf & "Current Activated features:" & vbCrLf & sCurrentRegisteredFeatures & vbCrLf & "Backup Activated features:" & vbCrLf & sCurrentRegisteredBackupFeatures & vbCrLf & vbCrLf & "Do you want to restore the backup?" _
                                          , "Cancel", "Yes", "", 1, True, -1, False)
                If answer.ToUpper = "YES" Then
                    b = True
                End If
            End If

            'check instance resets if file is not for this instance
            If oFeatures.InstanceGUID <> sInstanceGUID Then
                Dim i As Long = 0
                i = oFeatures.GetInstanceResetsAvailable(sInstanceGUID, False)
                ' -1 and 0 each stop with their own message; any other value is shown to the user
                ' as the number of resets left.
                Select Case i
                    Case -1
                        Me.PrivateFeaturesMsgBox(Me, Me.Icon, Me.Text, "The backup file you selected is for a different installation of this application. It is possible to reset the instance identifier of this installation if there are resets available, however that functionality is not available at this time. Please try again later, or connect to the internet.", "OK", "", "", 1, False, -1, False)
                        Exit Sub
                    Case 0
                        Me.PrivateFeaturesMsgBox(Me, Me.Icon, Me.Text, "The backup file you selected is for a different installation of this application. There are no instance resets remaining.", "OK", "", "", 1, False, -1, False)
                        Exit Sub
                    Case Else
                        Dim answer = Me.PrivateFeaturesMsgBox(Me, Me.Icon, Me.Text, "The backup file you selected is for a different installation of this application. It is possible to reset the instance identifier of this installation to the same one that created the backup. This feature can be used " & i & " time(s)." & vbCrLf & vbCrLf & "The Activated features in the backup will replace the current Activated features." & vbCrLf & vbCrLf & "Current Activated features:" & vbCrLf & sCurrentRegisteredFeatures & vbCrLf & "Backup Activated features:" & vbCrLf & sCurrentRegisteredBackupFeatures & vbCrLf & vbCrLf & "Do you want to restore the backup?" _
                                              , "Cancel", "Yes", "", 1, True, -1, False)
                        If answer.ToUpper = "YES" And i > -1 Then
                            ' Only a successful reset to the backup's instance GUID allows the
                            ' restore; on False nothing changes and no message is shown.
                            If oFeatures.ResetInstanceGUID(sInstanceGUID) = True Then
                                b = True
                            End If

                        End If
                End Select

            End If

            'set this collection
            If b = True Then
                ' The collection ReplaceFeaturesCollection returns becomes colFeatures, and the
                ' list is rebuilt from it.
                colFeatures = oFeatures.ReplaceFeaturesCollection(colRestored)
                UpdateFeatures()
            End If

        End If

    End Sub

End Class
End Namespace

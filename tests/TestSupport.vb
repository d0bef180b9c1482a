' Helpers shared by the tests: the repository's folders, the stand-in volume, commands, and the
' message loop of the windows a test opens.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Namespace Tests
Public Module TestSupport
    Private _volumeFolder As String = Nothing

    Public Function RepoRoot() As String
        Dim d As New DirectoryInfo(AppDomain.CurrentDomain.BaseDirectory)
        Do Until File.Exists(Path.Combine(d.FullName, "stubs", "make-volume.sh"))
            d = d.Parent
        Loop
        Return d.FullName
    End Function

    ''' <summary>
    ''' Makes the stand-in volume once a run with stubs/make-volume.sh and points the drive letters
    ''' at it, so "N" opens N.img. Returns the folder that holds N.img and expected/.
    ''' </summary>
    Public Function VolumeFolder() As String
        If _volumeFolder Is Nothing Then
            Dim dir As String = Path.Combine(Path.GetTempPath(), "evlarel-tests")
            Run("bash", """" & Path.Combine(RepoRoot(), "stubs", "make-volume.sh") & """ """ & dir & """")
            _volumeFolder = dir
        End If
        My.Settings.Item("VolumePathFormat") = Path.Combine(_volumeFolder, "{0}.img")
        Return _volumeFolder
    End Function

    ''' <summary>
    ''' Runs a command and returns what it printed; a non-zero exit fails the test.
    ''' </summary>
    Public Function Run(ByVal exe As String, ByVal args As String) As String
        Return Text.Encoding.UTF8.GetString(RunBytes(exe, args))
    End Function

    Public Function RunBytes(ByVal exe As String, ByVal args As String) As Byte()
        Dim psi As New ProcessStartInfo(exe, args)
        psi.UseShellExecute = False
        psi.RedirectStandardOutput = True
        psi.RedirectStandardError = True
        Using p As Process = Process.Start(psi)
            Dim ms As New MemoryStream()
            Dim errTask = p.StandardError.ReadToEndAsync()
            p.StandardOutput.BaseStream.CopyTo(ms)
            p.WaitForExit()
            If p.ExitCode <> 0 Then
                Throw New Exception(exe & " " & args & " exited " & p.ExitCode & ": " & errTask.Result)
            End If
            Return ms.ToArray()
        End Using
    End Function

    ''' <summary>
    ''' Runs the message loop until cond holds or timeoutMs passes; returns cond's last value.
    ''' </summary>
    Public Function PumpUntil(ByVal cond As Func(Of Boolean), Optional ByVal timeoutMs As Integer = 20000) As Boolean
        Dim sw As Stopwatch = Stopwatch.StartNew()
        Do Until cond()
            If sw.ElapsedMilliseconds > timeoutMs Then Return False
            Application.DoEvents()
            Threading.Thread.Sleep(10)
        Loop
        Return True
    End Function

    ''' <summary>
    ''' Answers each message box the program shows while the test runs: it records the box's
    ''' message in Messages and clicks the button captioned answer (or the first one).
    ''' </summary>
    Public Class MessageBoxAnswerer
        Implements IDisposable
        Public ReadOnly Messages As New List(Of String)
        Private ReadOnly _answer As String
        Private WithEvents _timer As New Timer() With {.Interval = 50}

        Public Sub New(Optional ByVal answer As String = "")
            _answer = answer
            _timer.Start()
        End Sub

        Private Sub _timer_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles _timer.Tick
            For Each f As Form In Application.OpenForms
                Dim mb = TryCast(f, GenericDialog.frmMsgBox)
                If mb IsNot Nothing AndAlso mb.Visible AndAlso mb.Tag Is Nothing Then
                    mb.Tag = "answered"
                    Messages.Add(mb.Message)
                    Dim caption As String = If(_answer = "", mb.Button1Caption, _answer)
                    For Each c As Control In mb.Controls
                        If TypeOf c Is Button AndAlso c.Text = caption Then
                            CType(c, Button).PerformClick()
                            Exit Sub
                        End If
                    Next
                    Exit Sub
                End If
            Next
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            _timer.Stop()
            _timer.Dispose()
        End Sub
    End Class
End Module
End Namespace

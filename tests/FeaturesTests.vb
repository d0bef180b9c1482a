' Tests of Features On Demand: the feature set's text, the registration key check, the answers of
' the licence stand-in (stubs/LicenceServer), and the main window closing on a revoked instance.
Imports System.Net
Imports System.Net.Sockets
Imports System.Security.Principal
Imports FeaturesOnDemand

Namespace Tests
''' <summary>
''' Starts stubs/LicenceServer (built with the tests) on a free loopback port and points
''' FeaturesBaseURL at it; Dispose stops it, so the port then answers nothing.
''' </summary>
Public Class LicenceStandIn
    Implements IDisposable
    Private ReadOnly _process As Process

    Public Sub New()
        Dim l As New TcpListener(IPAddress.Loopback, 0)
        l.Start()
        Dim port As Integer = CType(l.LocalEndpoint, IPEndPoint).Port
        l.Stop()
        Dim psi As New ProcessStartInfo("mono", """" & Path.Combine(RepoRoot(), "stubs", "LicenceServer", "bin", "Debug", "net48", "LicenceServer.exe") & """ " & port)
        psi.UseShellExecute = False
        psi.RedirectStandardOutput = True
        _process = Process.Start(psi)
        ' Its first line says it is listening.
        _process.StandardOutput.ReadLine()
        My.Settings.Item("FeaturesBaseURL") = "http://127.0.0.1:" & port
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' WaitForExit makes sure the process has ended before Dispose returns.
        _process.Kill()
        _process.WaitForExit()
        _process.Dispose()
    End Sub
End Class

Public Class FeaturesTests

    ''' <summary>
    ''' Puts the feature settings back to their defaults and makes a Features on them.
    ''' </summary>
    Private Shared Function NewFeatures() As Features
        ' Settings are shared by every test, and tests run one at a time. Resetting them here
        ' means each test starts from the default two-entry set with no instance GUID and no
        ' revocation.
        My.Settings.FeaturesCollection = CStr(My.Settings.Properties("FeaturesCollection").DefaultValue)
        My.Settings.FeaturesInstanceGUID = ""
        My.Settings.FeaturesInstanceRevoked = False
        Return New Features(My.Settings, "Tests", True, "")
    End Function

    Private Shared Function DefaultSet(ByVal f As Features) As Collection
        ' This parses whatever FeaturesCollection holds now, so after ReplaceFeaturesCollection it
        ' reflects the stored set.
        Return f.FeatureStringSetToCollection(f.ProductGUID, f.InstanceGUID, My.Settings.FeaturesCollection)
    End Function

    <Fact>
    Public Sub FeatureSetTextRoundTrip()
        Dim f = NewFeatures()
        Dim col = DefaultSet(f)
        ' The result is a 1-based VB Collection, so col(1) is the first of the two default
        ' entries.
        Assert.Equal(2, col.Count)
        Assert.Equal("Recover deleted files", col(1).Description)
        ' Serialising the parsed default set must give back exactly the stored text.
        Assert.Equal(My.Settings.FeaturesCollection, f.FeatureCollectionToString(col))
    End Sub

    <Fact>
    Public Sub MadeUpKeyDoesNotPass()
        Dim f = NewFeatures()
        Dim col = DefaultSet(f)
        Dim fRecover As Feature = col(1)
        ' key(255) declares 256 bytes. Seed 7 gives the same bytes on every run.
        Dim key(255) As Byte
        Call New Random(7).NextBytes(key)
        fRecover.Status = "Activated"
        fRecover.Count = 5
        fRecover.User = "Test User"
        fRecover.RegistrationKey = Convert.ToBase64String(key)
        ' Setting Status to Activated is not enough: a key that fails the crypto check makes the
        ' entry count for nothing once it is stored.
        Assert.False(fRecover.CryptoPassed)
        f.ReplaceFeaturesCollection(col)
        Assert.Equal(0L, f.CounterSum(fRecover.CounterGUID))
        Assert.False(f.FeatureAvailable(fRecover.FeatureGUID))
    End Sub

    <Fact>
    Public Sub CloneCounterAddsAnEntryOfTheSameCounter()
        Dim f = NewFeatures()
        Dim fRecover As Feature = DefaultSet(f)(1)
        Dim sNew = ""
        ' sNew is filled with the new entry's GUID. The returned set has the clone appended as a
        ' third entry, and the settings text already holds it.
        Dim col = f.CloneCounter(fRecover, sNew)
        Assert.Equal(3, col.Count)
        Dim fNew As Feature = col(3)
        Assert.Equal(sNew, fNew.UniqueGUID)
        Assert.NotEqual(fRecover.UniqueGUID, sNew)
        Assert.Equal(fRecover.FeatureGUID, fNew.FeatureGUID)
        Assert.Equal(fRecover.CounterGUID, fNew.CounterGUID)
        Assert.Equal("Not Activated", fNew.Status)
        Assert.Contains(sNew, My.Settings.FeaturesCollection)
    End Sub

    <Fact>
    Public Sub StatusRefreshKeepsPendingAndResetsTheNamedEntry()
        Using New LicenceStandIn()
            Dim f = NewFeatures()
            Dim col = DefaultSet(f)
            col(1).Status = "Pending"
            col(2).Status = "Pending"
            col = f.ReplaceFeaturesCollection(col)
            Dim colNew = f.GetFeatureStatusFromWeb(col(2).UniqueGUID)
            Assert.NotNull(colNew)
            Assert.Equal("Pending", colNew(1).Status)
            Assert.NotEqual("", colNew(1).Timestamp)
            Assert.Equal("Not Activated", colNew(2).Status)
        End Using
    End Sub

    <Fact>
    Public Sub InstanceResetsAreZeroFromTheStandInAndMinusOneWithNoServer()
        Dim f = NewFeatures()
        Using New LicenceStandIn()
            Assert.Equal(0L, f.GetInstanceResetsAvailable(Guid.NewGuid().ToString(), False))
        End Using
        Assert.Equal(-1L, f.GetInstanceResetsAvailable(Guid.NewGuid().ToString(), False))
        Assert.Null(f.GetFeatureStatusFromWeb(""))
    End Sub

    <Fact>
    Public Sub RevokedInstanceClosesTheMainWindow()
        Dim f = NewFeatures()
        ' This is set after NewFeatures, which resets it to False.
        My.Settings.FeaturesInstanceRevoked = True
        Assert.False(f.InstanceGUIDAllowedToRun())
        ' The Administrators role gets past the rights check, so the revocation alone must close
        ' the window.
        Threading.Thread.CurrentPrincipal = New GenericPrincipal(New GenericIdentity("tester"), New String() {"Administrators"})
        Using answerer As New MessageBoxAnswerer()
            Dim fMain As New PrisaBex.frmNTFSExplorerMain()
            fMain.Show()
            Assert.True(PumpUntil(Function() fMain.IsDisposed, 20000))
            Assert.Contains("This instance of this application is not allowed to run due to fraud.", answerer.Messages)
        End Using
    End Sub

End Class
End Namespace

Imports System.Configuration
Imports System.IO
Imports System.Net
Imports System.Text

Namespace FeaturesOnDemand
''' <summary>
''' The feature set of this installation and the calls to the maker's licence server. The set and
''' the instance GUID live in the settings given to New (FeaturesCollection, FeaturesInstanceGUID,
''' FeaturesInstanceRevoked, FeaturesProductGUID, FeaturesBaseURL), saved after every change.
''' Every server call is a POST of URL-encoded fields to GetBaseURL() & "/" & page, answered in
''' plain text; no answer within WebTimeoutMilliseconds counts as offline.
''' </summary>
Public Class Features

    ''' <summary>
    ''' While an entry is Pending, InstanceGUIDAllowedToRun asks the server for its status once
    ''' this many minutes have passed since _LastRegistrationRefresh.
    ''' </summary>
    Public _CheckStatusIntervalMinutes As Integer = 60
    ''' <summary>
    ''' When GetFeatureStatusFromWeb was last called, answered or not.
    ''' </summary>
    Public _LastRegistrationRefresh As Date = Date.MinValue

    Friend Const WebTimeoutMilliseconds As Integer = 5000

    Private _Settings As ApplicationSettingsBase
    Private _AppName As String
    Private _Live As Boolean
    Private _SandBoxURLArg As String
    Private colFeatures As Collection
    Private fFeatures As frmFeatures

    ''' <summary>
    ''' Live False makes GetSandBoxURLArg return SandBoxURLArg (appended to the order page URL);
    ''' on the first run a new instance GUID is made and saved.
    ''' </summary>
    Public Sub New(ByVal Settings As ApplicationSettingsBase, ByVal AppName As String, ByVal Live As Boolean, ByVal SandBoxURLArg As String)
        _Settings = Settings
        _AppName = AppName
        _Live = Live
        _SandBoxURLArg = SandBoxURLArg
        If CStr(_Settings("FeaturesInstanceGUID")) = "" Then
            _Settings("FeaturesInstanceGUID") = Guid.NewGuid().ToString()
            SaveSettings()
        End If
        colFeatures = FeatureStringSetToCollection(ProductGUID, InstanceGUID, CStr(_Settings("FeaturesCollection")))
    End Sub

    Public ReadOnly Property AppName() As String
        Get
            Return _AppName
        End Get
    End Property

    Public ReadOnly Property ProductGUID() As String
        Get
            Return CStr(_Settings("FeaturesProductGUID"))
        End Get
    End Property

    Public ReadOnly Property InstanceGUID() As String
        Get
            Return CStr(_Settings("FeaturesInstanceGUID"))
        End Get
    End Property

    ''' <summary>
    ''' Shows the one Features On Demand dialog modally with the current set. Its Close button only
    ''' hides it, so the same instance is shown again next time.
    ''' </summary>
    Public Sub ShowFeaturesDialog()
        If fFeatures Is Nothing Then fFeatures = New frmFeatures
        fFeatures.oFeatures = Me
        fFeatures.colFeatures = colFeatures
        fFeatures.ShowDialog()
    End Sub

    ''' <summary>
    ''' Called by the main window every 5 seconds. While an entry is Pending and the dialog is not
    ''' open, it refreshes the status from the server every _CheckStatusIntervalMinutes. False
    ''' once the server has revoked this instance.
    ''' </summary>
    Public Function InstanceGUIDAllowedToRun() As Boolean
        If fFeatures Is Nothing OrElse Not fFeatures.Visible Then
            For Each F As Feature In colFeatures
                If F.Status.ToUpper = "PENDING" Then
                    If _LastRegistrationRefresh.AddMinutes(_CheckStatusIntervalMinutes) <= Now Then
                        GetFeatureStatusFromWeb("")
                    End If
                    Exit For
                End If
            Next
        End If
        Return Not CBool(_Settings("FeaturesInstanceRevoked"))
    End Function

    ''' <summary>
    ''' The sum of Count over the Activated entries of CounterGUID whose key passed.
    ''' </summary>
    Public Function CounterSum(ByVal CounterGUID As String) As Long
        Dim lSum As Long = 0
        For Each F As Feature In colFeatures
            If CounterGUID <> "" AndAlso F.CounterGUID = CounterGUID AndAlso F.Status.ToUpper = "ACTIVATED" AndAlso F.CryptoPassed Then
                lSum = lSum + F.Count
            End If
        Next
        Return lSum
    End Function

    ''' <summary>
    ''' True when the feature may be used: an Activated entry of FeatureGUID whose key passed, and
    ''' for a counter feature a CounterSum above 0.
    ''' </summary>
    Public Function FeatureAvailable(ByVal FeatureGUID As String) As Boolean
        For Each F As Feature In colFeatures
            If F.FeatureGUID = FeatureGUID AndAlso F.Status.ToUpper = "ACTIVATED" AndAlso F.CryptoPassed Then
                If F.CounterGUID = "" Then Return True
                Return CounterSum(F.CounterGUID) > 0
            End If
        Next
        Return False
    End Function

    Public Function GetBaseURL() As String
        Return CStr(_Settings("FeaturesBaseURL"))
    End Function

    Public Function GetSandBoxURLArg() As String
        If _Live Then Return ""
        Return _SandBoxURLArg
    End Function

    ''' <summary>
    ''' Sends the set to featurestatus.aspx and takes the server's answer as the new set. The
    ''' answer is "INSTANCE|OK" or "INSTANCE|REVOKED", a line "FEATURES", then the set. Returns
    ''' the new set, or Nothing when the server cannot be reached (the local set stays, saved).
    ''' ResetUniqueGUID names an entry the server is to reset from Pending to Not Activated.
    ''' </summary>
    Public Function GetFeatureStatusFromWeb(ByVal ResetUniqueGUID As String) As Collection
        _LastRegistrationRefresh = Now
        SaveFeatures()
        Dim sAnswer = PostToServer("featurestatus.aspx", "resetuniqueguid=" & Uri.EscapeDataString(ResetUniqueGUID & "") & "&features=" & Uri.EscapeDataString(FeatureCollectionToString(colFeatures)))
        If sAnswer Is Nothing Then Return Nothing
        Dim iFeatures = sAnswer.IndexOf("FEATURES" & vbLf)
        If Not sAnswer.StartsWith("INSTANCE|") OrElse iFeatures < 0 Then Return Nothing
        If sAnswer.StartsWith("INSTANCE|REVOKED") Then
            _Settings("FeaturesInstanceRevoked") = True
        End If
        colFeatures = FeatureStringSetToCollection(ProductGUID, InstanceGUID, sAnswer.Substring(iFeatures + 9))
        SaveFeatures()
        Return colFeatures
    End Function

    ''' <summary>
    ''' One line per entry, joined by vbCrLf, in the layout Feature describes.
    ''' </summary>
    Public Function FeatureCollectionToString(ByVal col As Collection) As String
        Dim lines As New List(Of String)
        For Each F As Feature In col
            lines.Add(String.Join("|", New String() {F.FeatureGUID, F.UniqueGUID, F.CounterGUID, F.Description, F.Status, F.FailureOrPendingReason, F.User, F.Timestamp, F.Count.ToString(Globalization.CultureInfo.InvariantCulture), F.RegistrationKey}))
        Next
        Return String.Join(vbCrLf, lines.ToArray())
    End Function

    ''' <summary>
    ''' Reads FeatureCollectionToString's text back into entries of the given product and
    ''' instance. Blank lines and lines without a FeatureGUID are skipped.
    ''' </summary>
    Public Function FeatureStringSetToCollection(ByVal ProductGUID As String, ByVal InstanceGUID As String, ByVal s As String) As Collection
        Dim col As New Collection
        For Each sLine As String In (s & "").Replace(vbCr, "").Split(CChar(vbLf))
            Dim a() As String = (sLine & "|||||||||").Split("|"c)
            If a(0).Trim = "" Then Continue For
            Dim F As New Feature
            F.ProductGUID = ProductGUID
            F.InstanceGUID = InstanceGUID
            F.FeatureGUID = a(0)
            F.UniqueGUID = a(1)
            F.CounterGUID = a(2)
            F.Description = a(3)
            F.Status = a(4)
            F.FailureOrPendingReason = a(5)
            F.User = a(6)
            F.Timestamp = a(7)
            Long.TryParse(a(8), F.Count)
            F.RegistrationKey = a(9)
            col.Add(F)
        Next
        Return col
    End Function

    ''' <summary>
    ''' How many times this installation may take over InstanceGUID (the instance of a backup),
    ''' from instanceresets.aspx; -1 when the server cannot be reached. Reserved is not used.
    ''' </summary>
    Public Function GetInstanceResetsAvailable(ByVal InstanceGUID As String, ByVal Reserved As Boolean) As Long
        Dim sAnswer = PostToServer("instanceresets.aspx", "newinstanceguid=" & Uri.EscapeDataString(InstanceGUID))
        Dim lResets As Long
        If sAnswer Is Nothing OrElse Not Long.TryParse(sAnswer.Trim, lResets) Then Return -1
        Return lResets
    End Function

    ''' <summary>
    ''' Asks resetinstance.aspx to let this installation become InstanceGUID. Only on the answer
    ''' "OK" is the new instance GUID saved and True returned.
    ''' </summary>
    Public Function ResetInstanceGUID(ByVal InstanceGUID As String) As Boolean
        Dim sAnswer = PostToServer("resetinstance.aspx", "newinstanceguid=" & Uri.EscapeDataString(InstanceGUID))
        If sAnswer Is Nothing OrElse sAnswer.Trim <> "OK" Then Return False
        _Settings("FeaturesInstanceGUID") = InstanceGUID
        ReplaceFeaturesCollection(colFeatures)
        Return True
    End Function

    ''' <summary>
    ''' Makes col, read again as entries of this product and instance, the set; saves and returns
    ''' it.
    ''' </summary>
    Public Function ReplaceFeaturesCollection(ByVal col As Collection) As Collection
        colFeatures = FeatureStringSetToCollection(ProductGUID, InstanceGUID, FeatureCollectionToString(col))
        SaveFeatures()
        Return colFeatures
    End Function

    ''' <summary>
    ''' Adds a Not Activated entry of F's feature and counter with a new UniqueGUID (returned in
    ''' NewUniqueGUID) to the set, saves, and returns the set.
    ''' </summary>
    Public Function CloneCounter(ByVal F As Feature, ByRef NewUniqueGUID As String) As Collection
        NewUniqueGUID = Guid.NewGuid().ToString()
        Dim FNew As New Feature
        FNew.ProductGUID = ProductGUID
        FNew.InstanceGUID = InstanceGUID
        FNew.FeatureGUID = F.FeatureGUID
        FNew.UniqueGUID = NewUniqueGUID
        FNew.CounterGUID = F.CounterGUID
        FNew.Description = F.Description
        colFeatures.Add(FNew)
        SaveFeatures()
        Return colFeatures
    End Function

    ''' <summary>
    ''' Stamps entries that turned Pending (Pending without a Timestamp; a Not Activated entry
    ''' keeps none) and saves the set.
    ''' </summary>
    Private Sub SaveFeatures()
        For Each F As Feature In colFeatures
            Select Case F.Status.ToUpper
                Case "PENDING"
                    If F.Timestamp = "" Then F.Timestamp = Now.ToString("yyyy-MM-dd HH:mm:ss")
                Case "NOT ACTIVATED"
                    F.Timestamp = ""
            End Select
        Next
        _Settings("FeaturesCollection") = FeatureCollectionToString(colFeatures)
        SaveSettings()
    End Sub

    ''' <summary>
    ''' Saves the settings. Mono writes a user setting that still holds its default value as an
    ''' empty value, so the user settings kept here are first assigned their own values.
    ''' </summary>
    Private Sub SaveSettings()
        For Each sName As String In New String() {"FeaturesInstanceGUID", "FeaturesInstanceRevoked", "FeaturesCollection"}
            _Settings(sName) = _Settings(sName)
        Next
        _Settings.Save()
    End Sub

    ''' <summary>
    ''' POSTs productguid, instanceguid and the given URL-encoded fields to the page and returns
    ''' the answer's text with line ends as vbLf, or Nothing on any failure.
    ''' </summary>
    Private Function PostToServer(ByVal sPage As String, ByVal sFields As String) As String
        Try
            Dim req As HttpWebRequest = CType(WebRequest.Create(GetBaseURL() & "/" & sPage), HttpWebRequest)
            req.Method = "POST"
            req.Timeout = WebTimeoutMilliseconds
            req.ReadWriteTimeout = WebTimeoutMilliseconds
            req.ContentType = "application/x-www-form-urlencoded"
            Dim b = Encoding.UTF8.GetBytes("productguid=" & Uri.EscapeDataString(ProductGUID) & "&instanceguid=" & Uri.EscapeDataString(InstanceGUID) & "&" & sFields)
            Using s = req.GetRequestStream()
                s.Write(b, 0, b.Length)
            End Using
            Using resp = req.GetResponse(), sr As New StreamReader(resp.GetResponseStream(), Encoding.UTF8)
                Return sr.ReadToEnd().Replace(vbCr, "")
            End Using
        Catch ex As Exception
            Return Nothing
        End Try
    End Function
End Class
End Namespace

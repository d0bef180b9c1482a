Namespace FeaturesOnDemand
' STUB: to be written.
Public Class Features
    Public _CheckStatusIntervalMinutes As Integer = 60
    Public _LastRegistrationRefresh As Date = Date.MinValue
    Public Sub New(ByVal Settings As System.Configuration.ApplicationSettingsBase, ByVal AppName As String, ByVal Live As Boolean, ByVal SandBoxURLArg As String)
    End Sub
    Public ReadOnly Property AppName() As String
        Get
            Return ""
        End Get
    End Property
    Public ReadOnly Property ProductGUID() As String
        Get
            Return ""
        End Get
    End Property
    Public ReadOnly Property InstanceGUID() As String
        Get
            Return ""
        End Get
    End Property
    Public Sub ShowFeaturesDialog()
    End Sub
    Public Function InstanceGUIDAllowedToRun() As Boolean
        Return True
    End Function
    Public Function CounterSum(ByVal CounterGUID As String) As Long
        Return 0
    End Function
    Public Function GetBaseURL() As String
        Return ""
    End Function
    Public Function GetSandBoxURLArg() As String
        Return ""
    End Function
    Public Function GetFeatureStatusFromWeb(ByVal ResetUniqueGUID As String) As Collection
        Return Nothing
    End Function
    Public Function FeatureCollectionToString(ByVal col As Collection) As String
        Return ""
    End Function
    Public Function FeatureStringSetToCollection(ByVal ProductGUID As String, ByVal InstanceGUID As String, ByVal s As String) As Collection
        Return New Collection
    End Function
    Public Function GetInstanceResetsAvailable(ByVal InstanceGUID As String, ByVal b As Boolean) As Long
        Return -1
    End Function
    Public Function ResetInstanceGUID(ByVal InstanceGUID As String) As Boolean
        Return False
    End Function
    Public Function ReplaceFeaturesCollection(ByVal col As Collection) As Collection
        Return col
    End Function
    Public Function FeatureAvailable(ByVal FeatureGUID As String) As Boolean
        Return False
    End Function
    Public Function CloneCounter(ByVal F As Feature, ByRef NewUniqueGUID As String) As Collection
        Return New Collection
    End Function
End Class
End Namespace

Namespace FeaturesOnDemand
' STUB: to be written.
Public Class Feature
    Public FeatureGUID As String = ""
    Public UniqueGUID As String = ""
    Public CounterGUID As String = ""
    Public Description As String = ""
    Public Status As String = "Not Activated"
    Public FailureOrPendingReason As String = ""
    Public User As String = ""
    Public Timestamp As String = ""
    Public ReadOnly Property CryptoPassed() As Boolean
        Get
            Return False
        End Get
    End Property
End Class
End Namespace

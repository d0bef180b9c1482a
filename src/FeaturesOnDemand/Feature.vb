Imports System.Security.Cryptography
Imports System.Text

Namespace FeaturesOnDemand
''' <summary>
''' One entry of the feature set: one purchase of one feature. Features stores it as one line,
''' FeatureGUID|UniqueGUID|CounterGUID|Description|Status|FailureOrPendingReason|User|Timestamp|Count|RegistrationKey.
''' </summary>
Public Class Feature
    Public FeatureGUID As String = ""
    ''' <summary>
    ''' Identifies this one purchase. Several entries of a counter feature share FeatureGUID and
    ''' CounterGUID but each has its own UniqueGUID.
    ''' </summary>
    Public UniqueGUID As String = ""
    ''' <summary>
    ''' "" for a one-off feature. Entries with the same CounterGUID add their Count together.
    ''' </summary>
    Public CounterGUID As String = ""
    Public Description As String = ""
    ''' <summary>
    ''' "Not Activated", "Pending", "Activated" or "Failed".
    ''' </summary>
    Public Status As String = "Not Activated"
    Public FailureOrPendingReason As String = ""
    Public User As String = ""
    ''' <summary>
    ''' For a Pending entry, when it turned Pending.
    ''' </summary>
    Public Timestamp As String = ""
    ''' <summary>
    ''' The purchased count of a counter feature.
    ''' </summary>
    Public Count As Long = 0
    ''' <summary>
    ''' Base64 RSA signature (SHA256, PKCS#1 v1.5) by the licence server over SignedText.
    ''' </summary>
    Public RegistrationKey As String = ""
    ''' <summary>
    ''' The product and instance this entry belongs to. Not stored in the entry's line: they come
    ''' from the set the entry is read into, and are part of the signed text.
    ''' </summary>
    Public ProductGUID As String = ""
    Public InstanceGUID As String = ""

    ''' <summary>
    ''' The licence server's public key. Only the server holds the private key, so no key made
    ''' here can pass.
    ''' </summary>
    Private Const PublicKeyXml As String = "<RSAKeyValue><Modulus>" & _
        "z1jMxMCDxhAVHwRzWUVWFzDBZig9ztOo9I92MtijK5Lr4lhrl4vB8ePwVuDM2h8jPCwE6H8vYUo6MNiayapjy6VjbOCyxNZ0MqNlGEvfsi1sPbP+wmDJF9mGRix4WIYM+OfZNSGcjgEy+kUXL8Np3RZtoVdEbGwb6/dhiWW1uG2Bi9u6x3QwPobN5JgBl5FeGNyUK1qUyt0Sx1moD7cHnKFXhOQch0DrNvUMvHh3afM1bYQFjYhFxnFPsKeWLK9yYLCFvTgQupP9Uhdu/BTKcZWObFpaWmhxRX4O4Kfb5wQhwwKZ1O/oOO5OIlOOsLrUCCBJXVBhzOXXsfafoT0Rew==" & _
        "</Modulus><Exponent>AQAB</Exponent></RSAKeyValue>"

    ''' <summary>
    ''' The fields the registration key signs, joined by "|": ProductGUID, InstanceGUID,
    ''' FeatureGUID, UniqueGUID, CounterGUID, Count, User.
    ''' </summary>
    Private Function SignedText() As String
        Return String.Join("|", New String() {ProductGUID, InstanceGUID, FeatureGUID, UniqueGUID, CounterGUID, Count.ToString(Globalization.CultureInfo.InvariantCulture), User})
    End Function

    ''' <summary>
    ''' True only when RegistrationKey is a valid signature of SignedText under PublicKeyXml.
    ''' Computed on every read, never stored. Any failure gives False.
    ''' </summary>
    Public ReadOnly Property CryptoPassed() As Boolean
        Get
            Try
                If RegistrationKey = "" Then Return False
                Using rsa As New RSACryptoServiceProvider()
                    rsa.FromXmlString(PublicKeyXml)
                    Return rsa.VerifyData(Encoding.UTF8.GetBytes(SignedText()), Convert.FromBase64String(RegistrationKey), HashAlgorithmName.SHA256, RSASignaturePadding.Pkcs1)
                End Using
            Catch ex As Exception
                Return False
            End Try
        End Get
    End Property
End Class
End Namespace

' Shared helpers: a role check on the current user, a byte-count formatter, and two line builders
' used to assemble plain-text reports. Each line builder indents four spaces per tab level and
' ends its line with CRLF, so callers concatenate their results in order.
Namespace SolroLin
Public Module Utility
#Region "Me.User.IsInRole(""Administrators"")"
  ''' <summary>
  ''' Returns True only when the user is both authenticated and in the "Administrators" role.
  ''' </summary>
  Public Function IsAdministrator() As Boolean
    If My.User.IsAuthenticated AndAlso My.User.IsInRole("Administrators") Then
      Return True
    End If
    Return False
  End Function
#End Region

#Region "Function ConvertBytesToString(ByVal Bytes As ULong)"
  ''' <summary>
  ''' Tests units from largest to smallest, so the first match picks the unit and the `/` operator
  ''' gives a fractional result. For example, 1536 is below 1 MB but at least 1024, so it becomes
  ''' 1.5 and returns "1.50 KB". Zero falls through to "0 Bytes".
  ''' </summary>
  Public Function ConvertBytesToString(ByVal Bytes As ULong) As String
    ' The `L` suffix keeps this in Long, because 1024^4 overflows Integer. The lower thresholds
    ' still fit in Integer.
    If Bytes >= (1024L * 1024 * 1024 * 1024) Then
      Return Format(Bytes / 1024 / 1024 / 1024 / 1024, "#0.00") & " TB"
    ElseIf Bytes >= (1024 * 1024 * 1024) Then
      Return Format(Bytes / 1024 / 1024 / 1024, "#0.00") & " GB"
    ElseIf Bytes >= (1024 * 1024) Then
      Return Format(Bytes / 1024 / 1024, "#0.00") & " MB"
    ElseIf Bytes >= (1024) Then
      Return Format(Bytes / 1024, "#0.00") & " KB"
    ElseIf Bytes > 0 And Bytes < (1024) Then
      Return Fix(Bytes) & " Bytes"
    End If
    Return "0 Bytes"
  End Function
#End Region

#Region "To String Helper Functions: AddToStringLine() & AddToStringKVLine()"
  Public Function AddToStringLine(ByVal tabLevel As Long, ByVal label As String) As String
    If tabLevel > 0 Then
      Return New String(" "c, tabLevel * 4) & label & vbCrLf
    End If
    Return label & vbCrLf
  End Function

  ''' <summary>
  ''' A Nothing value prints as "NULL". A byte array prints as "0x" plus two hex digits per byte.
  ''' The label is padded so values line up at column 55.
  ''' </summary>
  Public Function AddToStringKVLine(ByVal tabLevel As Long, ByVal label As String, ByVal value As Object) As String
    Dim rString As String = ""
    Dim ii As Long = 0
    If value Is Nothing Then
      value = "NULL"
    End If
    Dim truncated As Boolean
    If TypeName(value).ToUpper() = "BYTE()" Then
      Dim str As String = ""
      Dim i2 As Long = 0
      For i2 = 0 To value.length - 1
        str = str & String.Format("{0:X2}", value(i2))
        ii = ii + 1
        ' This stops after 450 bytes only when more bytes remain, so an array of exactly 450 bytes
        ' is not marked as truncated.
        If ii >= 450 And i2 < value.length - 1 Then
          truncated = True
          Exit For
        End If
      Next
      value = "0x" & str
    End If
    rString = New String(" "c, tabLevel * 4) & label & ": "
    If rString.Length < 55 Then
      rString = rString & New String(" "c, 55 - rString.Length)
    End If
    rString = rString & value.ToString()
    If truncated Then
      rString = rString & " *** TRUNCATED DATA FOR REPORT ***"
    End If
    rString = rString & vbCrLf
    Return rString
  End Function
#End Region

End Module
End Namespace

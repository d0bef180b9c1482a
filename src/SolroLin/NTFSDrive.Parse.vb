Option Strict Off
Option Explicit On

Namespace SolroLin
Partial Public Class NTFSDrive
    ' STUB: to be written.
    Function PtrCopy(ByRef bytes() As Byte, ByRef ptr As Integer, ByVal count As Integer, ByVal limit As Integer) As Byte()
        Throw New NotImplementedException()
    End Function
    Function ToByte(ByRef bytes() As Byte, ByRef ptr As Integer) As Byte
        Throw New NotImplementedException()
    End Function
    Function ToUInt16(ByRef bytes() As Byte, ByRef ptr As Integer) As UInt16
        Throw New NotImplementedException()
    End Function
    Function ToUInt32(ByRef bytes() As Byte, ByRef ptr As Integer) As UInt32
        Throw New NotImplementedException()
    End Function
    Function ToUInt64(ByRef bytes() As Byte, ByRef ptr As Integer) As UInt64
        Throw New NotImplementedException()
    End Function
    Function ToChar(ByRef bytes() As Byte, ByRef ptr As Integer) As Char
        Throw New NotImplementedException()
    End Function
    Private Sub AddMFTAttribute(ByVal mfr As NTFSDrive.MFR, ByRef bytes() As Byte, ByRef ptr As Integer, ByVal attributeMask As UInt32)
        Throw New NotImplementedException()
    End Sub
    Private Function AddIndexEntry(ByVal colIndexes As Collection, ByRef bytes() As Byte, ByRef ptr As Integer) As Boolean
        Throw New NotImplementedException()
    End Function
    Function DirSort(ByVal colIndexes As Collection, ByVal DirectoriesFirst As Boolean) As Collection
        Throw New NotImplementedException()
    End Function
End Class
End Namespace

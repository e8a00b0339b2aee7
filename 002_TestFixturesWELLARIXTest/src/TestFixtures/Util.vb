' Writes a byte array to a fresh temporary file and returns its path; the caller must delete the
' file.
Imports TestFixtures.WELLARIX.Test
Imports System.IO

Namespace Global.TestFixtures
Public Class Util
    Public Shared Function ByteArrayToTempFile(ByVal byteArray As Byte()) As String
        Dim myFileStream As FileStream

        Dim tempFile = System.IO.Path.GetTempFileName()

        ' GetTempFileName already creates the empty file, so Open succeeds. Only the raw bytes are
        ' written, with no length prefix.
        myFileStream = New FileStream(tempFile, FileMode.Open)

        Dim writer As New BinaryWriter(myFileStream)
        writer.Write(byteArray)
        writer.Close()
        myFileStream.Close()

        Return tempFile
    End Function
End Class
End Namespace

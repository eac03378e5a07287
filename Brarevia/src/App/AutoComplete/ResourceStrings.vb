' Builds a string table once, in the shared constructor. It turns a Base64 text into a manifest
' resource name, opens that embedded stream and passes it to StreamDecompressor.Decompress,
' keeping the resulting bytes in StringData. ReadString treats an offset into those bytes as a
' length-prefixed record and returns its UTF-16 text, interned. The offset a caller passes must
' point at the start of a record.
Imports System.IO
Imports System.Reflection
Imports System.Text


Namespace App.AutoComplete
Friend Class ResourceStrings

    Shared Sub New()
        If StringData Is Nothing Then
            Dim asmData As String = "U29mdGdyb3VwLk5ldFJlc2l6ZTQ3MiQ="

            Dim blob As Byte() = Convert.FromBase64String(asmData)
            Dim s As String = Encoding.UTF8.GetString(blob, 0, blob.Length)
            Dim stream As Stream = Assembly.GetExecutingAssembly().GetManifestResourceStream(s)
            StringData = StreamDecompressor.Decompress(97L, stream)
        End If
    End Sub

    Public Sub New()
    End Sub

    Friend Shared Function ReadString(offset As Integer) As String
        Dim length As Integer = 0
        ' The top bits of the first byte pick the prefix size: 0 gives a one-byte length of 0 to
        ' 127, 10 gives 14 bits over two bytes, and 11 gives 30 bits over four bytes. The length
        ' counts bytes, not characters. For example, bytes 0x81 0x04 give (0x01 << 8) Or 4 = 260,
        ' and the text starts at offset + 2.
        If (StringData(offset) And 128) = 0 Then
            length = StringData(offset)
            offset += 1
        ElseIf (StringData(offset) And 64) = 0 Then
            length = (StringData(offset) And -129) << 8
            length = length Or CInt(StringData(offset + 1))
            offset += 2
        Else
            length = (StringData(offset) And -193) << 24
            length = length Or CInt(StringData(offset + 1)) << 16
            length = length Or CInt(StringData(offset + 2)) << 8
            length = length Or CInt(StringData(offset + 3))
            offset += 4
        End If

        ' A zero length returns Empty without reading any text bytes.
        If length < 1 Then
            Return String.Empty
        End If

        Dim s As String = Encoding.Unicode.GetString(StringData, offset, length)
        ' Interning means repeated reads of the same offset return the same string instance.
        Return String.Intern(s)
    End Function

    Friend Shared ReadOnly StringData As Byte()


End Class
End Namespace

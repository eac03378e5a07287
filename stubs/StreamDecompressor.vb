' Stand-in for the hidden string table's decoder. The resource it would read is not part of
' this source, so nothing is decoded: the table comes back zeroed and every string that
' ResourceStrings.ReadString reads from it is empty.
Namespace App.AutoComplete
Friend Class StreamDecompressor

    ''' <summary>
    ''' Returns a zeroed table large enough for every offset read (the largest is 9292). The key
    ''' and the stream are not read.
    ''' </summary>
    Friend Shared Function Decompress(key As Long, stream As System.IO.Stream) As Byte()
        Return New Byte(9295) {}
    End Function

End Class
End Namespace

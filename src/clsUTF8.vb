''' <summary>
''' Converts between text and strings that hold one byte per character. Encode stores each UTF-8
''' byte of the text as a character. Decode packs the characters back into bytes and decodes them as
''' UTF-8. Conveer decodes the same bytes as code page 1252. For example, "é" encodes to two
''' characters and decodes back to "é".
''' </summary>
Public Class clsUTF8

    Public Function Decode(ByVal strUTFString As String) As String
        Dim bytBuffer() As Byte = StringToByteArray(strUTFString)
        Dim chrBuffer() As Char
        Dim strString As String = ""
        Dim i As Object

        chrBuffer = System.Text.Encoding.UTF8.GetChars(bytBuffer)

        For i = 0 To UBound(chrBuffer)
            strString = strString & chrBuffer(i)
        Next i

        Decode = strString
    End Function

    Public Function Encode(ByVal strString) As String
        Dim bytBuffer() As Byte
        Dim sngBuffer As String = ""
        Dim i As Object

        bytBuffer = System.Text.Encoding.UTF8.GetBytes(strString)

        For i = 0 To UBound(bytBuffer)
            sngBuffer = sngBuffer & Chr(bytBuffer(i))
        Next i

        Encode = sngBuffer

    End Function

    Public Function Conveer(ByVal Strin As String) As String
        Dim bytBuffer() As Byte = StringToByteArray(Strin)
        Dim chrBuffer As String
        Dim Enc As System.Text.Encoding
        Enc = System.Text.Encoding.GetEncoding(1252)
        chrBuffer = Enc.GetString(bytBuffer)

        Conveer = chrBuffer
    End Function

    ''' <summary>
    ''' Each character becomes one byte through Asc. An empty string has Len 0, so the upper bound
    ''' is -1 and the array is empty.
    ''' </summary>
    Private Function StringToByteArray(ByVal strString As String) As Byte()
        Dim bytBuffer(Len(strString) - 1) As Byte
        Dim i As Object

        For i = 0 To UBound(bytBuffer)
            bytBuffer(i) = Asc(Mid$(strString, i + 1, 1))
        Next i

        StringToByteArray = bytBuffer
    End Function

End Class

''' <summary>
''' Converts a Single to and from an 8-digit hex string with the most significant byte first, so the
''' text reads as the value's IEEE bit pattern.
''' </summary>
Module modHexSingle
    Public Function Single2Hex(ByVal var As Single) As String
        Dim stream As System.IO.MemoryStream
        Dim writer As System.IO.BinaryWriter
        Dim bytearr As Byte()
        Dim i As Integer
        Dim hexstr As String = ""

        stream = New System.IO.MemoryStream()
        writer = New System.IO.BinaryWriter(stream)
        writer.Write(var)
        writer.Flush()
        bytearr = stream.ToArray()

        ' BinaryWriter writes little-endian bytes, so walking them backwards yields big-endian
        ' hex; for 1.0 the bytes 00 00 80 3F become "3F800000".
        For i = UBound(bytearr) To 0 Step -1
            hexstr &= Hex(bytearr(i)).PadLeft(2, CChar("0"))
        Next

        Return hexstr
    End Function

    Public Function Hex2Single(ByVal var As String) As Single
        Dim reader As System.IO.BinaryReader
        Dim bytearr(3) As Byte

        Dim singleval As Single
        Dim ptr As New IntPtr(CType(singleval, Long))

        ' Expects at least 8 hex digits; the first pair goes into the highest byte, mirroring the
        ' order Single2Hex produces.
        bytearr(3) = CType("&H" & Mid(var, 1, 2), Byte)
        bytearr(2) = CType("&H" & Mid(var, 3, 2), Byte)
        bytearr(1) = CType("&H" & Mid(var, 5, 2), Byte)
        bytearr(0) = CType("&H" & Mid(var, 7, 2), Byte)

        reader = New System.IO.BinaryReader(New System.IO.MemoryStream(bytearr))
        singleval = reader.ReadSingle

        Return singleval
    End Function
End Module

Module Crc
    ''' <summary>
    ''' DF1 CRC-16 (reflected polynomial &amp;HA001, start value 0) over bytes(1) to bytes(count).
    ''' Returns the CRC, with its high byte in crch and its low byte in crcl.
    ''' </summary>
    Function crc_verABVb(ByRef bytes() As Byte, ByRef count As Short, ByRef crch As Byte, ByRef crcl As Byte) As Integer
        Dim crc As Integer
        Dim i As Short
        Dim j As Short

        For i = 1 To count
            crc = crc Xor bytes(i)
            For j = 1 To 8
                If (crc And 1) <> 0 Then
                    crc = (crc >> 1) Xor &HA001
                Else
                    crc = crc >> 1
                End If
            Next j
        Next i
        crch = crc >> 8
        crcl = crc And &HFF
        crc_verABVb = crc
    End Function
End Module

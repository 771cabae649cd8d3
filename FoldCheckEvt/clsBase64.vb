''' <summary>
''' Converts between byte arrays and Base64 text with the standard alphabet and "=" padding: three
''' bytes are packed as 24 bits in a Long and read out as four six-bit characters, and decoding
''' reverses this. Errors are logged through WriteTraceLog instead of raised.
''' </summary>
Public Class clsBase64

    ''' <summary>
    ''' A character's zero-based position here is its six-bit value, so InStr and Mid positions are
    ''' shifted by one.
    ''' </summary>
    Private Const Base64Chars As String = "ABCDEFGHIJKLMNOPQRSTUVWXYZabcdefghijklmnopqrstuvwxyz0123456789+/"

    Public Shared Function Base64Encode(ByRef byteData() As Byte) As String

        On Error GoTo ErrorHandle

        Dim strData As String = ""
        Dim strTemp As String = ""
        Dim lngData As Long
        Dim i As Long

        For i = 0 To UBound(byteData)

            If (i Mod 3) = 0 Then lngData = 0

            lngData = lngData * 256 + byteData(i)

            If i = UBound(byteData) Then
                ' On the last byte, a short group is shifted up to 24 bits with one "=" per
                ' missing byte; a lone byte 77 becomes 5046272, which encodes as "TQAA" and is
                ' trimmed to "TQ==".
                For j As Long = 0 To (1 - (i Mod 3))
                    lngData = lngData * 256
                    strData = strData & "="
                Next
            End If

            If (i Mod 3 = 2) Or (i = UBound(byteData)) Then
                strTemp = strTemp & Mid(Base64Chars, ((lngData \ 262144) And 63) + 1, 1)
                strTemp = strTemp & Mid(Base64Chars, ((lngData \ 4096) And 63) + 1, 1)
                strTemp = strTemp & Mid(Base64Chars, ((lngData \ 64) And 63) + 1, 1)
                strTemp = strTemp & Mid(Base64Chars, ((lngData \ 1) And 63) + 1, 1)
            End If

        Next

        Base64Encode = Left(strTemp, Len(strTemp) - Len(strData)) & strData

        Exit Function

ErrorHandle:

        WriteTraceLog("System Error" & vbCrLf & Err.Description, Nothing)
        Base64Encode = strTemp
        Exit Function

    End Function

    Public Shared Function Base64Decode(strData As String) As Byte()

        On Error GoTo ErrorHandle

        Dim strTemp As String = ""
        Dim bytTemp(-1) As Byte
        Dim i As Long
        Dim lngTemp As Long
        Dim bytData(-1) As Byte

        For i = 0 To Len(strData) - 1

            If (i Mod 4) = 0 Then lngTemp = 0 : strTemp = ""

            ' Characters outside the alphabet, such as "=", count as zero and are kept so that one
            ' output byte per such character is dropped after the group.
            If InStr(Base64Chars, Mid(strData, i + 1, 1)) > 0 Then
                lngTemp = lngTemp * 64 + (InStr(Base64Chars, Mid(strData, i + 1, 1)) - 1)
            Else
                lngTemp = lngTemp * 64
                strTemp = strTemp & Mid(strData, i + 1, 1)
            End If

            If (i Mod 4 = 3) Or (i = (Len(strData) - 1)) Then
                If UBound(bytData) < 0 Then
                    ReDim bytData(2)
                Else
                    ReDim Preserve bytData(UBound(bytData) + 3)
                End If

                bytData(UBound(bytData) - 2) = (lngTemp \ 65536) Mod 256
                bytData(UBound(bytData) - 1) = (lngTemp \ 256) Mod 256
                bytData(UBound(bytData) - 0) = (lngTemp \ 1) Mod 256

                ' For "TQ==", the value 5046272 gives bytes 77, 0, 0, and the two pads cut this
                ' back to 77.
                ReDim Preserve bytData(UBound(bytData) - Len(strTemp))

            End If

        Next

        Return bytData

ErrorHandle:

        WriteTraceLog("System Error" & vbCrLf & Err.Description, Nothing)
        Return bytTemp

    End Function
End Class

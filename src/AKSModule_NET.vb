''' <summary>
''' Converts between text, bytes and uppercase hexadecimal strings, with small padding and timing
''' helpers. Text is encoded to bytes and each byte becomes two hex digits through ItoHb, while the
''' parsers read a hex string two characters at a time back into bytes or text. ItoH builds hex for
''' larger numbers by repeatedly dividing their decimal text by 16 through StrMod, and Shr shifts a
''' hex string right bit by bit. The module holds no state, so its functions can be called in any
''' order.
''' </summary>
Module AKSModule_NET

    Public Function TimerStamp()
        ' Environment.TickCount counts milliseconds since system start, so dividing by 1000 gives
        ' seconds with up to three decimal places.
        TimerStamp = Format(Environment.TickCount / 1000, ".###")
    End Function

    Public Function FreeRepeat(ByVal Value As String, ByVal RepValue As String, ByVal Count As Integer)
        ' Prepends RepValue until Value has at least Count characters, so ("7", "0", 3) gives
        ' "007". A value that is already long enough comes back unchanged, and a multi-character
        ' RepValue can overshoot Count.
        Do While Value.Length < Count
            Value = RepValue & Value
        Loop
        FreeRepeat = Value
    End Function

    Public Function ChrStringToEncodeHex(ByVal StrData As String, ByVal Encode As System.Text.Encoding, _
                                         Optional ByVal ByteLength As Integer = -1, _
                                         Optional ByVal fill As String = " ") As String
        Dim bFillByte As Byte()
        Dim bData As Byte()
        Dim bResult As Byte()
        If StrData Is Nothing Then StrData = ""
        ' Nothing is treated as empty text, and empty text with no fixed length gives "".
        If StrData.Length = 0 And ByteLength = -1 Then Return ""
        ' A positive ByteLength forces exactly that many bytes. Longer data is cut off and shorter
        ' data is padded with the first encoded byte of fill, so "AB" in ASCII with length 4 gives
        ' 41 42 20 20, or "41422020".
        If ByteLength > 0 Then
            bFillByte = Encode.GetBytes(fill)
            bData = Encode.GetBytes(StrData)
            ReDim bResult(ByteLength - 1)
            For i = 0 To bResult.Length - 1
                If i > bData.Length - 1 Then
                    bResult(i) = bFillByte(0)
                Else
                    bResult(i) = bData(i)
                End If
            Next

            Return ArrayDecByteToHexCharString(bResult)
        Else
            bResult = Encode.GetBytes(StrData)
            Return ArrayDecByteToHexCharString(bResult)
        End If
    End Function
    Public Function ItoHb(ByVal dec As Byte, Optional ByVal l As Integer = 2) As String

        ' Always two uppercase digits, so 10 becomes "0A".
        Return dec.ToString("X2")
    End Function
    Public Function ItoH(ByVal dec As Double, ByVal l As Integer) As String
        Dim MD As Double
        Dim H As Double
        Dim a() As String
        Dim Temp As String
        H = dec
        Temp = ""
        ' Each pass divides the decimal text of H by 16 and prepends the remainder as a hex digit.
        ' Trim drops the leading space that Str puts before positive numbers. For 300, StrMod
        ' gives 18 remainder 12 ("C"), then 1 remainder 2, which leaves H = 1 and the digits
        ' "12C".
        Do While H >= 16
            a = Split(StrMod(Trim(Str(H))), ";")
            H = a(0)
            MD = a(1)
            Select Case MD
                Case 0, 1, 2, 3, 4, 5, 6, 7, 8, 9
                    Temp = Trim(Str(MD)) & Trim(Temp)
                Case 10
                    Temp = "A" & Trim(Temp)
                Case 11
                    Temp = "B" & Trim(Temp)
                Case 12
                    Temp = "C" & Trim(Temp)
                Case 13
                    Temp = "D" & Trim(Temp)
                Case 14
                    Temp = "E" & Trim(Temp)
                Case 15
                    Temp = "F" & Trim(Temp)
            End Select
        Loop
        Select Case H
            Case 0, 1, 2, 3, 4, 5, 6, 7, 8, 9
                Temp = Trim(Str(H)) & Trim(Temp)
            Case 10
                Temp = "A" & Trim(Temp)
            Case 11
                Temp = "B" & Trim(Temp)
            Case 12
                Temp = "C" & Trim(Temp)
            Case 13
                Temp = "D" & Trim(Temp)
            Case 14
                Temp = "E" & Trim(Temp)
            Case 15
                Temp = "F" & Trim(Temp)
        End Select
        ' Left-pads with zeros to width l, reusing H as the loop counter because its value is no
        ' longer needed. 300 with l = 4 gives "012C".
        If Len(Temp) < l Then For H = 1 To l - Len(Temp) : Temp = "0" & Trim(Temp) : Next H
        Return Temp
    End Function

    ''' <summary>
    ''' Long division of the decimal digit string S by 16, returning "quotient;remainder".
    ''' </summary>
    Public Function StrMod(ByVal S As String) As String
        Dim Ganti As Integer
        Dim Maks As Integer
        Dim St As String
        Dim Konversi As String
        Ganti = 1
        Konversi = ""
        St = ""
        ' Each digit is appended to the carried remainder and divided by 16. For "300" the steps
        ' are 3, 30 and 140, which give quotient digits 0, 1 and 8 and a final remainder of 12.
        Do While (Ganti <= Len(S))
            Maks = Val(Konversi & Mid(S, Ganti, 1))
            St = St & Trim(Str(Maks \ 16))
            Konversi = Trim(Str(Maks Mod 16))
            Ganti = Ganti + 1
        Loop
        ' Strips the quotient's leading zeros, so "018" becomes "18" and the result is "18;12".
        Do While (Mid(St, 1, 1) = "0")
            St = Mid(St, 2, Len(St) - 1)
        Loop
        Dim output As String = St + ";" + Konversi
        Return output
    End Function


    Public Function strAsciiTostrHex(ByVal S As String) As String
        ' Encodes with the system default code page and writes two hex digits per byte. An empty
        ' string leaves the result as Nothing, not "".
        Dim by() As Byte = System.Text.Encoding.Default.GetBytes(S)
        Dim i As Integer
        For i = 0 To by.Length - 1
            strAsciiTostrHex = strAsciiTostrHex & by(i).ToString("X2")
        Next
    End Function

    Public Function strHexTostrAscii(ByVal s As String) As String
        Dim a As New ArrayList
        Dim i As Integer
        ' Reads two characters per byte, so the length must be even. An odd length makes Substring
        ' throw on the last digit.
        For i = 0 To s.Length - 1 Step 2
            a.Add(Convert.ToByte(s.Substring(i, 2), 16))
        Next
        Dim b() As Byte = New Byte(a.Count - 1) {}
        a.CopyTo(b)
        Return New String(System.Text.Encoding.Default.GetChars(b))
    End Function

    Public Function Shr(ByVal S As String, ByVal N As Integer) As String
        Dim Current As String
        Dim NewVal As String
        Dim Temp As String
        Dim Temp2 As String
        Dim Shift As Integer
        Dim I As Integer
        Dim Sign As Boolean
        Dim CarryOn As Boolean
        NewVal = S
        Sign = False
        CarryOn = False
        ' Each pass shifts the whole hex string right by one bit, and the string keeps its length.
        For Shift = 1 To N

            For I = 1 To Len(S)
                Temp = Mid(NewVal, I, 1)
                If Len(Current) = 1 Then
                    Temp = Hex(Val("&H" & Temp) \ 2)
                Else
                    ' The digit's low bit becomes Sign and is carried into the next digit to the
                    ' right as its high bit (+8), while the rightmost low bit is dropped. For
                    ' example, "A5" shifted once gives "52".
                    If Val("&H" & Temp) Mod 2 = 0 Then
                        Sign = False

                    Else
                        Sign = True
                    End If
                    Temp = Hex(Val("&H" & Temp) \ 2)

                End If

                If I = 1 Then
                    Temp2 = Temp
                    CarryOn = Sign

                Else
                    If CarryOn = True Then
                        Temp2 = Temp2 & Hex(Val("&H" & Temp) + 8)
                        CarryOn = Sign

                    Else
                        Temp2 = Temp2 & Temp
                        CarryOn = Sign
                    End If

                End If

            Next

            NewVal = Temp2
        Next
        Return NewVal

    End Function

    Public Function ArrayDecByteToHexCharString(buff As Byte()) As String
        Dim a As Integer
        Dim s As String = ""
        For a = 0 To buff.Length - 1
            s += ItoHb(buff(a), 2)
        Next
        Return s
    End Function

    Public Function StringHexToArrayDec(ByVal shex As String) As Byte()

        Dim i As Integer

        Dim bytes As Byte()
        ' Walks the string in 1-based steps of two and grows the array by one byte per pair. An
        ' empty string returns Nothing, and an odd trailing digit is parsed on its own.
        For i = 1 To shex.Length Step 2
            If i = 1 Then
                ReDim bytes(0)
                bytes(0) = Val("&H" & Mid$(shex, i, 2))
            Else
                ReDim Preserve bytes(bytes.Length)
                bytes(bytes.Length - 1) = Val("&H" & Mid$(shex, i, 2))
            End If
        Next

        StringHexToArrayDec = bytes
    End Function


End Module

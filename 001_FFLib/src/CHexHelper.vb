Imports IKS.DTM.PrivateFunctions

Class CHexHelper

    ''' <summary>
    ''' converts Unsigned Short value in Hexadecimal String to String, max FFFF -> 65535
    ''' </summary>
    ''' <param name="a_HexStr">String to extract Value from</param>
    ''' <param name="a_StartPos">begin of extraction</param>
    ''' <returns></returns>
    ''' <remarks>Attention! StartIndex is 0-based, Length could be order of magnitude slower than StartIndex</remarks>
    Friend Shared Function HexTo_U16(ByVal a_HexStr As String, ByVal a_StartPos As Integer) As String


        'Pre check
        If (a_StartPos >= 0 And a_StartPos <= a_HexStr.Length - 4) Then
            Try
                ' The first byte is the high byte: "1234" gives &H12 * 256 + &H34 = 4660. Starts
                ' without four characters give "0".
                Return (HexToByte(a_HexStr, a_StartPos) * &H100 + HexToByte(a_HexStr, a_StartPos + 2)).ToString
            Catch ex As Exception
                Return "0"
            End Try
        Else
            Return "0"
        End If


    End Function

    ''' <summary>
    ''' Converts HexValue of 2 Char to Byte Value
    ''' </summary>
    ''' <param name="a_HexStr">String to extract Value from</param>
    ''' <param name="a_StartPos">begin of extraction</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Shared Function HexToByte(ByVal a_HexStr As String, ByVal a_StartPos As Integer) As Byte


        'Pre check
        If (a_StartPos >= 0 And a_StartPos <= a_HexStr.Length - 2) Then
            Try
                ' "A5" gives 10 * 16 + 5 = 165. Non-hex characters count as 0, and a start without
                ' two characters returns the Byte default 0.
                Return CType(DecodeNibble(a_HexStr(a_StartPos)) * 16 + DecodeNibble(a_HexStr(a_StartPos + 1)), Byte)
            Catch ex As Exception
                Return 0
            End Try
        End If


    End Function

    Friend Shared Function GetHexFromLong(ByVal a_Long As Long, ByVal a_StrLen As Integer, ByVal a_MSB_First As Boolean) As String
        Dim l_hexstr As New ICS.DTM.Comm_PB.BMCP.CHexString()
        l_hexstr.ConvertFromNumber(a_Long, 0)

        Dim l_str As String = l_hexstr.Value
        ' A longer value keeps only its last a_StrLen characters. A shorter one is left-padded
        ' from 32 zeros, so it can gain at most 32.
        If (l_str.Length >= a_StrLen) Then
            l_str = l_str.Remove(0, l_str.Length - a_StrLen)
        Else
            Dim l_0 As String = "00000000000000000000000000000000"
            l_0 = l_0.Substring(0, a_StrLen - l_str.Length)
            l_str = l_0 & l_str
        End If
        ' Byte order is reversed only after the length is fixed, so padding zeros end up in the
        ' last bytes.
        If (Not a_MSB_First) Then
            l_str = RotateHexString(l_str)
        End If
        Return l_str
    End Function


    ''' <summary>
    ''' Reverses the order of character pairs: "A1B2C3" gives "C3B2A1". With odd length the first
    ''' character is dropped, and an empty input gives "".
    ''' </summary>
    Friend Shared Function RotateHexString(ByVal a_str As String) As String
        Dim l_retstr As String = ""
        For i As Integer = a_str.Length - 2 To 0 Step -2
            l_retstr = l_retstr & a_str.Substring(i, 2)
        Next
        Return l_retstr
    End Function


    ''' <summary>
    ''' converts Unsigned Long value in Hexadecimal String to String, max F-FFFFFFFF
    ''' </summary>
    ''' <param name="a_HexStr">String to extract Value from</param>
    ''' <param name="a_StartPos">begin of extraction</param>
    ''' <returns></returns>
    ''' <remarks>Attention! StartIndex is 0-based, Length could be order of magnitude slower than StartIndex</remarks>
    Friend Shared Function HexTo_U32(ByVal a_HexStr As String, ByVal a_StartPos As Integer) As String


        'Pre check
        If (a_StartPos >= 0 And a_StartPos <= a_HexStr.Length - 8) Then
            Try
                ' CLng on the first term makes the sum a Long, so "FFFFFFFF" yields 4294967295
                ' rather than a negative value.
                Return (CLng(HexToByte(a_HexStr, a_StartPos)) * &H1000000 + HexToByte(a_HexStr, a_StartPos + 2) * &H10000 + _
                        HexToByte(a_HexStr, a_StartPos + 4) * &H100 + HexToByte(a_HexStr, a_StartPos + 6)).ToString
            Catch ex As Exception
                Return "0"
            End Try
        Else
            Return "0"
        End If


    End Function


    Friend Shared Function GetLongFromHex(ByVal a_Hex As String, ByVal a_MSB_First As Boolean) As Long
        ' Puts least-significant-first input into most-significant-first order before parsing, the
        ' reverse of GetHexFromLong.
        If (Not a_MSB_First) Then
            a_Hex = RotateHexString(a_Hex)
        End If

        Dim l_hexstr As New ICS.DTM.Comm_PB.BMCP.CHexString(a_Hex)
        Dim l_long As Long
        l_hexstr.ConvertToNumber(l_long)
        Return l_long

    End Function


    Private Shared Function DecodeNibble(ByVal a_c As Char) As Byte
        Dim ln As Byte = 0

        Try
            ' Any character outside 0-9, A-F and a-f decodes to 0 instead of failing. 'c' gives
            ' &H63 - &H61 + 10 = 12.
            Select Case a_c
                Case "0"c To "9"c
                    ln = CByte(AscW(a_c) - &H30)
                Case "A"c To "F"c
                    ln = CByte(AscW(a_c) - &H41 + &HA)
                Case "a"c To "f"c
                    ln = CByte(AscW(a_c) - &H61 + &HA)
                Case Else
                    Return 0
            End Select
            Return ln
        Catch e As Exception
            Return ln
        End Try
    End Function


End Class

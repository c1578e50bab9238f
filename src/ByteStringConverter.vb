Imports System.Windows.Forms

Public Class ByteStringConverter

#Region " Shared FUNC "
    ''' <summary>
    ''' Return HEX Value Ex - 0x01 0x08 0x02 0xac ---> "010802AC"
    ''' </summary>
    ''' <param name="bytearr">byte Array</param>
    ''' <returns>HEX String </returns>
    Public Shared Function Byte2HexChar(ByVal bytearr As Byte()) As String
        Byte2HexChar = ""
        '; 배열 유효성 검사
        If (IsNothing(bytearr)) Then Exit Function
        For i As Int64 = LBound(bytearr) To UBound(bytearr)
            ' Hex drops the leading zero below 0x10, so "0" is prefixed and the last two kept: 0x8
            ' -> "08", 0xAC -> "AC".
            Byte2HexChar = Byte2HexChar & Right(("0" & Hex(bytearr(i))), 2)
        Next

    End Function

    ''' <summary>
    ''' Return Byte Value Ex - "0A5C" ---> byte Array(0x0a, 0x5c)
    ''' </summary>
    ''' <param name="hexString">HEX String</param>
    ''' <returns>byte Array()</returns>
    Public Shared Function HexChar2Byte(ByVal hexString As String) As Byte()
        Dim returnBytes = New Byte(-1) {}
        Dim i As Int64
        ' Input must have even length; a lone last character makes Substring throw.
        For i = 0 To (hexString.Length - 1) Step 2
            ' Grows by one element per pair.
            If UBound(returnBytes) < i / 2 Then ReDim Preserve returnBytes(CInt(i / 2))
            returnBytes(CInt(i / 2)) = CByte(Convert.ToInt16(hexString.Substring(CInt(i), 2), 16))
        Next
        HexChar2Byte = returnBytes
    End Function

    ''' <summary>
    ''' Return String Value Ex - byte Array(0x38, 0x39, 0x57) --> "89W"
    ''' </summary>
    ''' <param name="bytearr">byte Array</param>
    ''' <returns>Converted String</returns>
    Public Shared Function Byte2String(ByVal bytearr As Byte()) As String
        Byte2String = ""
        '; 배열 유효성 검사
        If (IsNothing(bytearr)) Then Exit Function
        For i As Int64 = LBound(bytearr) To UBound(bytearr)
            ' Chr maps bytes above 0x7F through the current ANSI code page.
            Byte2String = Byte2String & Chr(bytearr(i))
        Next
    End Function

    ''' <summary>
    ''' Return byte Value Ex - "Wow." --> byte Array(0x57, 0x6f, 0x77, 0x2e)
    ''' </summary>
    ''' <param name="Value">target String</param>
    ''' <returns>byte Array()</returns>
    Public Shared Function String2Byte(ByVal Value As String) As Byte()
        String2Byte = Nothing

        Dim aAry(0) As Byte

        ' An empty string yields Nothing, not an empty array.
        If Value.Length = 0 Then Exit Function

        For I As Integer = 1 To Value.Length
            ReDim Preserve aAry(I - 1)
            ' A character whose Asc code falls outside 0-255 makes CByte throw.
            aAry(I - 1) = CByte(Asc(Value.Substring(I - 1, 1)))
        Next

        String2Byte = aAry
    End Function

    ''' <summary>
    ''' Sleep with Application.DoEvents
    ''' </summary>
    ''' <param name="msec">millisecond</param>
    Public Shared Sub Wait(ByVal msec As Int64)
        Dim targetTime As DateTime

        targetTime = DateTime.Now.AddMilliseconds(msec)

        ' Pumps messages while waiting, so UI events, including re-entry into the caller, can run
        ' before this returns.
        Do
            Application.DoEvents()
        Loop Until DateTime.Now > targetTime
    End Sub

#End Region

End Class

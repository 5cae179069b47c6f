Imports System.Text.RegularExpressions

Namespace Global

    ''' <summary>
    ''' Text helpers shared by both libraries and the programs. It sits in the global namespace so
    ''' that callers reach it without an Imports line.
    ''' </summary>
    Public Class utils1
        Private strConnectionString As String = ""

        Public Property ConnectionString() As String
            Get
                Return strConnectionString
            End Get
            Set(ByVal Value As String)
                strConnectionString = Value
            End Set
        End Property

        ''' <summary>
        ''' True when the text holds at least one HTML tag, such as "&lt;br&gt;" or "&lt;p class=x&gt;".
        ''' </summary>
        Public Function HTMLCheck(ByVal strText As String) As Boolean
            If strText Is Nothing Then Return False
            Return Regex.IsMatch(strText, "<\s*/?\s*[a-zA-Z][^<>]*>")
        End Function

        ''' <summary>
        ''' Encodes the characters that HTML treats as markup: &amp; &lt; &gt; and the quotes.
        ''' </summary>
        Public Function ConvertToSpecialChars(ByVal strText As String) As String
            If strText Is Nothing Then Return ""
            Return System.Net.WebUtility.HtmlEncode(strText)
        End Function

        Public Function RemoveNulls(ByVal strText As String) As String
            If strText Is Nothing Then Return ""
            Return strText.Replace(Chr(0), "")
        End Function

        Public Function IsValidEmail(ByVal strEmail As String) As Boolean
            If strEmail Is Nothing Then Return False
            Return Regex.IsMatch(strEmail.Trim, "^[^@\s;,<>""]+@[^@\s;,<>""]+\.[^@\s;,<>""]+$")
        End Function

        ''' <summary>
        ''' Shifts each printable ASCII character (32 to 126) by the key plus its position, forward
        ''' for mode 1 (encrypt) and back for mode 2 (decrypt), so mode 2 undoes mode 1 with the same
        ''' key. Other characters pass through and the length never changes.
        ''' </summary>
        Public Function SimpleEncryptDecrypt(ByVal strText As String, ByVal intKey As Integer, ByVal intMode As Integer) As String
            Dim objResult As New System.Text.StringBuilder
            Dim intShift As Integer
            Dim intCode As Integer

            If strText Is Nothing Then Return ""
            For i As Integer = 0 To strText.Length - 1
                intCode = AscW(strText.Chars(i))
                If intCode >= 32 And intCode <= 126 Then
                    intShift = (intKey + i) Mod 95
                    If intMode = 2 Then intShift = 95 - intShift
                    intCode = 32 + ((intCode - 32 + intShift) Mod 95)
                End If
                objResult.Append(ChrW(intCode))
            Next
            Return objResult.ToString
        End Function

        Public Function EncryptString(ByVal strText As String) As String
            Return SimpleEncryptDecrypt(strText, 7, 1)
        End Function

        Public Function DecryptString(ByVal objText As Object) As String
            If objText Is Nothing OrElse IsDBNull(objText) Then Return ""
            Return SimpleEncryptDecrypt(CStr(objText), 7, 2)
        End Function

        ''' <summary>
        ''' A four-digit check number (0 to 9999): the sum of each character code times its
        ''' position, so the same characters in another order give another number.
        ''' </summary>
        Public Function CalcCheckSum(ByVal strText As String) As Integer
            Dim lngSum As Long = 0
            If strText Is Nothing Then Return 0
            For i As Integer = 0 To strText.Length - 1
                lngSum += CLng(AscW(strText.Chars(i))) * (i + 1)
            Next
            Return CInt(lngSum Mod 10000)
        End Function
    End Class

End Namespace

Imports System.Text
Imports System.Security
Imports System.Security.Cryptography
Public Class LicenseVerifier

#Region "文字列(byte())配列 => 文字列(string)"
    ''' <summary>
    ''' Writes each byte as two uppercase hex characters, high nibble first. Values 0 to 9 map to
    ''' Chr(48+n) and 10 to 15 map to Chr(55+n); for example, byte &amp;HAF becomes "A" (10+55=65)
    ''' followed by "F" (15+55=70).
    ''' </summary>
    Function ArrayToStr(ByVal myarray) As String
        Dim htext As String
        Dim i, n As Integer
        Dim text4 As String

        text4 = ""
        For i = 0 To myarray.Length - 1
            n = Int(myarray(i) And &HF0)
            n = n >> 4
            If n > 9 Then
                htext = Chr(n + 55)
            Else
                htext = Chr(n + 48)
            End If
            text4 = text4 + htext
            n = Int(myarray(i) And &HF)
            If n > 9 Then
                htext = Chr(n + 55)
            Else
                htext = Chr(n + 48)
            End If
            text4 = text4 + htext
        Next
        ArrayToStr = text4
    End Function
#End Region

#Region "文字列(string) => 文字列(byte())配列"
    ''' <summary>
    ''' Does the reverse of ArrayToStr and expects uppercase hex in pairs. For example, "1F" gives
    ''' (49-48)*16 = 16, plus 70-55 = 15, which is 31.
    ''' </summary>
    Function StrToArray(ByVal text1 As String) As System.Array
        Dim i, j As Integer
        Dim result1 As Byte
        Dim resultarray As System.Array
        Dim myarray(200) As Byte
        Dim text2, text3 As String

        ' j is the index of the last pair; "1F2A" has length 4, so j = 1 and two bytes are
        ' produced.
        j = CInt(Len(text1) / 2 - 1)
        text2 = ""
        For i = 0 To j
            text3 = Mid(text1, i + i + 1, 1)
            If text3 > "9" Then
                result1 = (Asc(text3) - 55) * 16
            Else
                result1 = (Asc(text3) - 48) * 16
            End If
            text3 = Mid(text1, i + i + 2, 1)
            If text3 > "9" Then
                result1 = result1 + (Asc(text3) - 55)
            Else
                result1 = result1 + (Asc(text3) - 48)
            End If
            myarray(i) = result1
            text2 = text2 + Chr(result1)
        Next

        ' text2 holds one character per decoded byte, so its length sizes the returned Byte array.
        resultarray = Array.CreateInstance(GetType(Byte), Len(text2))
        For i = 0 To Len(text2) - 1
            resultarray.SetValue(myarray(i), i)
        Next

        StrToArray = resultarray
    End Function
#End Region

    'ユーザー名とパスワードからシリアルナンバー確認
    Public Function UserCheck(ByVal UserName2 As String, ByVal PassWd As String, ByVal DSAKey As String)
        ' The DSA public key comes from DSAKey wrapped in DSAKeyValue tags. The signed data is "Q"
        ' plus UserName2 as UTF-16 bytes, and PassWd is the hex signature; the result is True only
        ' when the signature verifies.
        Dim dsa As New DSACryptoServiceProvider()
        Dim ByEncode As Object = New UnicodeEncoding()
        Dim dsaKeyInfo As DSAParameters
        Dim key31E As String = "<DSAKeyValue>" & DSAKey & "</DSAKeyValue>"
        Dim bstr2() As Byte
        Dim key1 As String = "Q" & UserName2
        ' An empty PassWd returns False without any cryptographic work.
        If 0 < PassWd.Length Then
            bstr2 = CType(StrToArray(PassWd), Byte())
            Try
                dsa.FromXmlString(key31E)
                ' Only the public parameters are exported (False), and DSAVerifyData imports them
                ' into a fresh provider.
                dsaKeyInfo = dsa.ExportParameters(False)
                If DSAVerifyData(CType(ByEncode.GetBytes(key1), Byte()), bstr2, dsaKeyInfo) Then
                    UserCheck = True
                Else
                    UserCheck = False
                End If

            Catch excep1 As CryptographicException
                MsgBox(excep1.ToString, , "Button2")
            End Try
        Else
            UserCheck = False
        End If
    End Function
    '認証ﾁｪｯｸサブ
    Public Function DSAVerifyData(ByVal Data() As Byte, ByVal SignedData() As Byte, ByVal DSAKeyInfo As DSAParameters) As Boolean
        ' VerifyData on DSACryptoServiceProvider hashes Data with SHA-1 and checks SignedData
        ' against that hash.
        Try
            Dim DSA2 As New DSACryptoServiceProvider

            ' Import the DSA Key information. This only needs
            ' to include the public key information.
            DSA2.ImportParameters(DSAKeyInfo)

            ' Verify the data using the signature.
            Return DSA2.VerifyData(Data, SignedData)
        Catch e As CryptographicException
            ' A malformed key or signature is reported as a failed verification rather than thrown
            ' to the caller.
            Console.WriteLine(e.Message)
            Return False
        End Try

    End Function


End Class

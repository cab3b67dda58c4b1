Imports System.Security.Cryptography
Imports System.Text

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Public Class RulesTests
    <Fact>
    Public Sub EncodedDateDecodesToTheSameDate()
        Dim day As Date = #2026-03-09#
        Dim encoded As String = EncodeDateABC(day)
        ' Ten characters for this date, and the round trip through DecodeABCDate and CDate must
        ' return the same day.
        Assert.Equal(10, encoded.Length)
        Assert.Equal(day, CDate(DecodeABCDate(encoded)))
    End Sub

    <Fact>
    Public Sub MidDSwapsCharacters5And24AndDropsTheLastFive()
        Dim text As String = "abcdefghijklmnopqrstuvwxyz0123456"
        ' From 33 characters, positions 5 ('e') and 24 ('x') swap and the last five drop, leaving
        ' 28.
        Assert.Equal("abcdxfghijklmnopqrstuvweyz01", MidD(text))
        ' A 29-character input yields an empty string.
        Assert.Equal("", MidD(text.Substring(0, 29)))
    End Sub

    <Fact>
    Public Sub SearchXFindsTheFirstFullMatch()
        Assert.Equal(1, SearchX("==", "==1+2", 1))
        Assert.Equal(4, SearchX("==", "abc==1", 1))
        Assert.Equal(0, SearchX("==", "abc=1", 1))
        ' Returns the 1-based start of the first full match, or 0 if there is none; in "axaab" the
        ' lone "a" at 3 is passed over and the match is found at 4.
        Assert.Equal(4, SearchX("ab", "axaab", 1))
    End Sub

    <Fact>
    Public Sub UserCheckVerifiesASerialAgainstTheGivenKey()
        Dim verifier As New LicenseVerifier
        Dim pair As New DSACryptoServiceProvider
        ' Strips the outer XML element, giving the key form UserCheck takes.
        Dim publicKey As String = pair.ToXmlString(False).Replace("<DSAKeyValue>", "").Replace("</DSAKeyValue>", "")
        ' Signs the UTF-16 bytes of "Q" followed by the user name, and ArrayToStr turns the
        ' signature into the serial text.
        Dim serial As String = verifier.ArrayToStr(pair.SignData(New UnicodeEncoding().GetBytes("Quser1")))
        Assert.True(verifier.UserCheck("user1", serial, publicKey))
        ' Changing only the first character must be enough to fail verification.
        Dim changed As String = If(serial(0) = "0"c, "1", "0") & serial.Substring(1)
        Assert.False(verifier.UserCheck("user1", changed, publicKey))
        Assert.False(verifier.UserCheck("user1", "", publicKey))
    End Sub
End Class

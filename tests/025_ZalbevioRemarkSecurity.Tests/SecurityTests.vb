Imports System.Reflection

Public Class SecurityTests

    ''' <summary>
    ''' The three key parts given to Encrypt and Decrypt; the round-trip test changes only the third
    ''' to show that every part affects the result.
    ''' </summary>
    Private Const Key1 As String = "CHANGE01", Key2 As String = "CHANGE02", Key3 As String = "CHANGE03"

    ' Begins behind the licence check: sets the state a passed Authenticate leaves.
    Private Shared Function OpenTDes() As TDes
        Dim des As New TDes("test")
        ' Reflection sets the private _Authenticated flag so that the tests reach Encrypt and
        ' Decrypt without Authenticate; renaming that field breaks every test that uses OpenTDes.
        GetType(TDes).GetField("_Authenticated", BindingFlags.Instance Or BindingFlags.NonPublic).SetValue(des, True)
        Return des
    End Function

    <Fact>
    Public Sub TDesRoundTripsTextWithThreeKeys()
        Dim des = OpenTDes()
        Dim cipher = des.Encrypt("mail.user@example.org", Key1, Key2, Key3)
        Assert.NotEqual("mail.user@example.org", cipher)
        Assert.Equal("mail.user@example.org", des.Decrypt(cipher, Key1, Key2, Key3, False))
        ' Decrypting with a wrong third part must not give back the original text.
        Assert.NotEqual("mail.user@example.org", des.Decrypt(cipher, Key1, Key2, "CHANGE04", False))
    End Sub

    <Fact>
    Public Sub UnicodeTextRoundTripsThroughHexAndDefaultKeys()
        ' As the analysis reports store database credentials: hex of the Unicode text, encrypted
        ' with no key parts given.
        Dim des = OpenTDes()
        Dim text = "Mot de passe: ünï 日本 ✓"
        Dim cipher = des.Encrypt(TDes.UnicodeToHex(text), Nothing, Nothing, Nothing)
        Assert.Equal(text, TDes.HexToUnicode(des.Decrypt(cipher, Nothing, Nothing, Nothing, False)))
    End Sub

    <Fact>
    Public Sub TDesStaysClosedWithoutALicence()
        Dim des As New TDes("any key")
        Assert.False(des.Authenticated)
        ' While the flag is unset, Encrypt throws UnauthorizedAccessException instead of returning
        ' a value.
        Assert.Throws(Of UnauthorizedAccessException)(Function() des.Encrypt("secret", Key1, Key2, Key3))
    End Sub

    <Fact>
    Public Sub HardwareKeyLocateReportsNoKey()
        ' On the machine running the tests, Locate must report that no key was found.
        Assert.False(New HardwareKey().Locate())
    End Sub

End Class

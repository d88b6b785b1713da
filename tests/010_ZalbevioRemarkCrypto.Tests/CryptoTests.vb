''' <summary>
''' Round-trips strings through the AES and RSA wrappers. A second AES instance built from the first
''' one's Key and IV decrypts its output. An RSA instance decrypts what another instance encrypted
''' with its public key.
''' </summary>
Public Class CryptoTests

    <Fact>
    Public Sub AesRoundTripWithTheSameKeyAndIV()
        Dim first As New AES()
        Dim cipher = first.Encrypt("Récord 42: ok")
        ' The accented character checks that non-ASCII text survives the round trip.
        Assert.NotEqual("Récord 42: ok", cipher)
        Dim second As New AES(first.Key, first.IV)
        Assert.Equal("Récord 42: ok", second.Decrypt(cipher))
    End Sub

    <Fact>
    Public Sub RsaRoundTripThroughAnotherInstancesPublicKey()
        Dim receiver As New RSA(1024, "receiver-" & Guid.NewGuid().ToString("N"))
        Dim sender As New RSA(1024, "sender-" & Guid.NewGuid().ToString("N"))
        Dim cipher = sender.Encrypt("token", receiver.PublicKey)
        Assert.Equal("token", receiver.Decrypt(cipher))
        ' The sender's own key pair is back in place after using the foreign key.
        Assert.Equal("again", sender.Decrypt(sender.Encrypt("again")))
    End Sub

End Class

Imports System.Security.Cryptography
Imports System.Text

Public Class EntityTests

    <Fact>
    Public Sub EntityRoundTripsThroughBytesAndStream()
        Dim banner As New Banner With {.Title = "Renew", .MaxVersion = "2.1", .StartDate = #2024-03-01#, .VersionStamp = 3}

        ' ToByteArray and FromByteArrayToObject must agree on the format for these fields to
        ' survive the round trip.
        Dim fromBytes = RemarkEntityBase.FromByteArrayToObject(Of Banner)(banner.ToByteArray())
        Assert.Equal("Renew", fromBytes.Title)
        Assert.Equal(3, fromBytes.VersionStamp)
        ' GetMaxVersion parses the MaxVersion text 2.1 into a System.Version.
        Assert.Equal(New System.Version(2, 1), fromBytes.GetMaxVersion())

        Using stream As New MemoryStream()
            banner.ToStream(stream)
            ' Rewinds the MemoryStream, because writing leaves its position at the end of the
            ' data.
            stream.Position = 0
            Assert.Equal(#2024-03-01#, RemarkEntityBase.FromStreamToObject(Of Banner)(stream).StartDate.Value)
        End Using
    End Sub

    <Fact>
    Public Sub VersionStampHashFollowsIdAndStamp()
        Dim banner As New Banner With {.VersionStamp = 7}
        Dim expected As String
        Using sha = SHA256.Create()
            ' SHA-256 over the UTF-8 text of the new banner's default Id, Guid.Empty, joined to
            ' the stamp by a plus sign, then Base64 encoded.
            expected = Convert.ToBase64String(sha.ComputeHash(Encoding.UTF8.GetBytes(Guid.Empty.ToString() & "+7")))
        End Using
        Assert.Equal(expected, banner.VersionStampHashString())

        banner.VersionStamp = 8
        ' Changing only the stamp must change the hash.
        Assert.NotEqual(expected, banner.VersionStampHashString())
    End Sub

End Class

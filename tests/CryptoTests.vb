Public Class CryptoTests
    <Fact>
    Public Sub EncryptIsBase64OfSha1OfTextAndSalt()
        Dim c As New EMngr.Crypto
        ' SHA-1("abc") = a9993e36 4706816a ba3e2571 7850c26c 9cd0d89d
        Assert.Equal("qZk+NkcGgWq6PiVxeFDCbJzQ2J0=", c.Encrypt("ab", "c"))
        Assert.NotEqual(c.Encrypt("abc", ""), c.Encrypt("abc", "x"))
    End Sub
End Class

''' <summary>
''' Checks that SimpleCrypt's keyed string encryption is undone by decryption with the same key. Its
''' alphanumeric coding turns each character into exactly two letters or digits and back unchanged.
''' </summary>
Public Class SimpleCryptTests

    <Fact>
    Public Sub EncryptionAndAlphaCodingRoundTrip()
        Dim crypt As New SimpleCrypt
        ' codes of 200 and more pass 255 with those of the key added
        Dim text As String = "Paper wallet " & ChrW(200) & ChrW(230) & "~"
        Dim encrypted As String = crypt.EncryptString(text, "LICENSE_CRYPT_KEY_PLACEHOLDER")
        Assert.NotEqual(text, encrypted)
        Assert.Equal(text, crypt.DecryptString(encrypted, "LICENSE_CRYPT_KEY_PLACEHOLDER"))

        Dim alpha As String = crypt.ConvertStringToAplha(encrypted)
        Assert.Matches("^[0-9A-Za-z]{" & 2 * encrypted.Length & "}$", alpha)
        Assert.Equal(encrypted, crypt.ConvertAlphaToString(alpha))
    End Sub

End Class

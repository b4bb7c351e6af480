' These tests share license.key and the registry, so they sit in one class and run one at a time.
Public Class SerialShieldLibTests

    ''' <summary>
    ''' ProductIDIsTheEncodedMachineID decrypts with this key, so that test passes only if
    ''' SerialShieldLib encrypts the machine ID with the same key.
    ''' </summary>
    Const CryptKey As String = "LICENSE_CRYPT_KEY_PLACEHOLDER"
    ReadOnly LicenseFile As String = AppDomain.CurrentDomain.BaseDirectory + "license.key"

    <Fact>
    Public Sub ProductIDIsTheEncodedMachineID()
        Dim productID As String = New SerialShieldLib().GetProductID()
        ' Alpha coding turns each encrypted character into two letters or digits, so the product
        ' ID always has an even length.
        Assert.Matches("^([0-9A-Za-z]{2})+$", productID)
        Assert.Equal(productID, New SerialShieldLib().GetProductID())
        Dim crypt As New SimpleCrypt
        ' Undoes the two steps in reverse order, alpha coding first and then decryption.
        Assert.Equal(CStr(New SystemInfo().CoreMachineID), crypt.DecryptString(crypt.ConvertAlphaToString(productID), CryptKey))
    End Sub

    <Fact>
    Public Sub WrongKeysAreRefused()
        Dim shield As New SerialShieldLib
        shield.Deletelicense()
        ' Neither an empty key nor the unsigned product ID itself is accepted as a license.
        For Each key As String In {"", shield.GetProductID()}
            Assert.False(shield.RegisterLicense(key))
            Assert.False(shield.CheckLicense(key))
        Next
        Assert.False(IO.File.Exists(LicenseFile))
        Assert.Equal("False", shield.IsRegistered())
    End Sub

    <Fact>
    Public Sub StoredLicenseIsReadAndDeleted()
        Dim shield As New SerialShieldLib
        shield.Deletelicense()
        Assert.Equal("False", shield.GetRegisteredLicenseKey())
        Dim productID As String = shield.GetProductID()
        IO.File.WriteAllText(LicenseFile, productID)
        ' The file's text comes back as stored even though it is not a valid key, and IsRegistered
        ' still refuses it.
        Assert.Equal(productID, shield.GetRegisteredLicenseKey())
        Assert.Equal("False", shield.IsRegistered())
        shield.Deletelicense()
        Assert.False(IO.File.Exists(LicenseFile))
        IO.File.WriteAllText(LicenseFile, productID)
        Assert.True(shield.DeleteFile(LicenseFile))
        Assert.False(shield.DeleteFile(LicenseFile))
    End Sub

    <Fact>
    Public Sub TrialCountsAdministratorsUsesUntilExpired()
        Dim shield As New SerialShieldLib
        Microsoft.Win32.Registry.LocalMachine.DeleteSubKeyTree("SOFTWARE\SShield", False)
        ' A principal with no roles is not an administrator, and its checks leave the count
        ' untouched, as the 60 below shows.
        Threading.Thread.CurrentPrincipal = New GenericPrincipal(New GenericIdentity(""), Nothing)
        Assert.False(shield.isAdministrator())
        Assert.False(shield.HasTrailExpired())
        Assert.False(shield.HasTrailExpired())

        Threading.Thread.CurrentPrincipal = New WindowsPrincipal(WindowsIdentity.GetCurrent())
        Assert.False(shield.HasTrailExpired())
        ' Worked count: the first administrator check leaves 60 uses, and each of the 59 loop
        ' checks takes one, down to 1. The next check reports expiry, and the count stays at 1.
        Assert.Equal(60, shield.TrailUsesLeft())
        For used As Integer = 1 To 59
            Assert.False(shield.HasTrailExpired())
            Assert.Equal(60 - used, shield.TrailUsesLeft())
        Next
        Assert.True(shield.HasTrailExpired())
        Assert.Equal(1, shield.TrailUsesLeft())
    End Sub

End Class

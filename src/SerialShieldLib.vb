Imports Microsoft.Win32
Imports System.Resources
Imports PaperWalletCreator.CoreComponents

Public Class SerialShieldLib

    ''' <summary>
    ''' Constructing SystemInfo here runs the WMI query each time a SerialShieldLib is created.
    ''' </summary>
    Dim info As New SystemInfo
    Dim e As New SimpleCrypt
#Region "License Management"
    Public Sub Deletelicense()
        IO.File.Delete(AppDomain.CurrentDomain.BaseDirectory + "license.key")
    End Sub

    ''' <summary>
    ''' Returns the file text decoded as UTF-8. When the file is absent, the Boolean False is
    ''' converted to the string "False".
    ''' </summary>
    Public Function GetRegisteredLicenseKey() As String
        If IO.File.Exists(AppDomain.CurrentDomain.BaseDirectory + "license.key") Then
            Dim fs As IO.FileStream = IO.File.Open(AppDomain.CurrentDomain.BaseDirectory + "license.key", IO.FileMode.Open)
            Dim b(fs.Length - 1) As Byte
            fs.Read(b, 0, fs.Length)
            fs.Close()
            Dim s As String = New String(System.Text.Encoding.UTF8.GetChars(b))
            Return s
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Returns "True" or "False" as text. The file content must pass CheckLicense against this
    ''' machine's ID.
    ''' </summary>
    Public Function IsRegistered() As String
        If IO.File.Exists(AppDomain.CurrentDomain.BaseDirectory + "license.key") Then
            Dim fs As IO.FileStream = IO.File.Open(AppDomain.CurrentDomain.BaseDirectory + "license.key", IO.FileMode.Open)
            Dim b(fs.Length - 1) As Byte
            fs.Read(b, 0, fs.Length)
            fs.Close()
            Dim s As String = New String(System.Text.Encoding.UTF8.GetChars(b))
            If (CheckLicense(s)) Then
                Return True
            Else
                Return False
            End If
        Else
            Return False
        End If
    End Function

#End Region

#Region "Trail Version"

    ''' <summary>
    ''' Creates HKLM\SOFTWARE\SShield and stores an encrypted "0" as the starting use count.
    ''' OpenSubKey with write access on LocalMachine needs elevated rights, and the value is written
    ''' only when isAdministrator holds.
    ''' </summary>
    Public Sub MakeNewRegistry()
        Dim regkey As Microsoft.Win32.RegistryKey
        Dim RegKeyPath As String
        Dim KeyName As String = "TMSR"

        RegKeyPath = "SOFTWARE\SShield"
        regkey = CType(My.Computer.Registry.LocalMachine, Microsoft.Win32.RegistryKey)
        'create new subkey during installation
        Dim regSoft As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("SOFTWARE", True)
        regSoft.CreateSubKey("SShield")
        regSoft.Close()
        'write default value to registry
        SetRegistryKeyValue(regkey, RegKeyPath, KeyName, e.EncryptString(0, "LICENSE_CRYPT_KEY_PLACEHOLDER"))

    End Sub

    ''' <summary>
    ''' Each call that returns False also adds one to the stored count, so a stored "5" is rewritten
    ''' as "6". A missing or empty value recreates the key and counts as not expired. This includes
    ''' running as a non-administrator, because GetRegistryKeyValue then returns Nothing.
    ''' </summary>
    Public Function HasTrailExpired() As Boolean
        'set the class members.
        Dim regkey As Microsoft.Win32.RegistryKey
        Dim RegKeyPath As String
        Dim KeyName As String = "TMSR"
        Dim KeyValue As String = Nothing

        RegKeyPath = "SOFTWARE\SShield"
        regkey = CType(My.Computer.Registry.LocalMachine, Microsoft.Win32.RegistryKey)

        Try
            KeyValue = GetRegistryKeyValue(regkey, RegKeyPath, KeyName)
            KeyValue = e.DecryptString(KeyValue, "LICENSE_CRYPT_KEY_PLACEHOLDER")
        Catch ex As System.Exception
            MakeNewRegistry()
        End Try

        If KeyValue = Nothing Then
            MakeNewRegistry()
            Return False
        End If

        ' The decrypted text is compared as a number, so 59 or more means expired.
        If KeyValue >= 59 Then

            Return True
        Else
            SetRegistryKeyValue(regkey, RegKeyPath, KeyName, e.EncryptString(KeyValue + 1, "LICENSE_CRYPT_KEY_PLACEHOLDER"))
            Return False
        End If

    End Function

    ''' <summary>
    ''' Reports 60 minus the stored count, so a count of 59 leaves 1. Unlike HasTrailExpired, it
    ''' leaves the count unchanged.
    ''' </summary>
    Public Function TrailUsesLeft() As Integer
        'set the class members.
        Dim regkey As Microsoft.Win32.RegistryKey
        Dim RegKeyPath As String
        Dim KeyName As String = "TMSR"
        Dim KeyValue As String = Nothing

        RegKeyPath = "SOFTWARE\SShield"
        regkey = CType(My.Computer.Registry.LocalMachine, Microsoft.Win32.RegistryKey)

        KeyValue = e.DecryptString(GetRegistryKeyValue(regkey, RegKeyPath, KeyName), "LICENSE_CRYPT_KEY_PLACEHOLDER")

        Return 60 - KeyValue
    End Function

#End Region

#Region "Registry Methods"

    ''' <summary>
    ''' Returns Nothing when the user is not in Administrators, the subkey is missing, or the value
    ''' is absent.
    ''' </summary>
    Public Function GetRegistryKeyValue(ByVal root As Microsoft.Win32.RegistryKey, ByVal Path As String, ByVal keyname As String) As String
        Try
            If (isAdministrator()) Then
                Dim Key As Microsoft.Win32.RegistryKey = root.OpenSubKey(Path, True)
                Return CType(Key.GetValue(keyname), String)
            End If
        Catch ex As Exception
            'can't get value
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' When the subkey is missing, OpenSubKey returns Nothing and the resulting exception is
    ''' ignored, so the write is lost without notice.
    ''' </summary>
    Public Sub SetRegistryKeyValue(ByVal root As Microsoft.Win32.RegistryKey, ByVal Path As String, ByVal keyname As String, ByVal value As Object)
        Try
            If (isAdministrator()) Then
                Dim Key As Microsoft.Win32.RegistryKey = root.OpenSubKey(Path, True)
                'write twice to make sure the new value has been written
                Key.SetValue(keyname, value)
                Key.SetValue(keyname, value)
                Return
            End If
        Catch ex As Exception
            'optionally ignore key permission exceptions during write
        End Try
    End Sub

    ''' <summary>
    ''' Role check of the current My.User principal against the group name "Administrators".
    ''' </summary>
    Public Function isAdministrator() As Boolean
        If (My.User.IsAuthenticated AndAlso My.User.IsInRole("Administrators")) Then
            Return True
        End If
        Return False
    End Function

#End Region

#Region "License"

    ''' <summary>
    ''' The base-62 text is turned back into characters and decrypted twice with the same key. A
    ''' license is valid only when the result equals the machine ID, that is, when it is the machine
    ''' ID encrypted twice and then base-62 encoded.
    ''' </summary>
    Public Function CheckLicense(ByVal license As String) As Boolean
        license = e.ConvertAlphaToString(license)
        Dim stage1 As String = e.DecryptString(license, "LICENSE_CRYPT_KEY_PLACEHOLDER")
        Dim stage2 As String = e.DecryptString(stage1, "LICENSE_CRYPT_KEY_PLACEHOLDER")
        If (stage2 = GetMachineID()) Then
            Return True
        End If
        Return False

    End Function

    Public Function DeleteFile(ByVal path As String) As Boolean

        If IO.File.Exists(path) Then
            Try
                IO.File.Delete(path)
                Return True
            Catch ex As Exception
                Return False
            End Try
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Makes the same check as CheckLicense. Only on success does it write the license, re-encoded
    ''' to base-62, to license.key beside the executable, where IsRegistered will later accept it.
    ''' </summary>
    Public Function RegisterLicense(ByVal license As String) As Boolean
        license = e.ConvertAlphaToString(license)
        Dim stage1 As String = e.DecryptString(license, "LICENSE_CRYPT_KEY_PLACEHOLDER")
        Dim stage2 As String = e.DecryptString(stage1, "LICENSE_CRYPT_KEY_PLACEHOLDER")
        If (stage2 = GetMachineID()) Then
            If IO.File.Exists(AppDomain.CurrentDomain.BaseDirectory + "license.key") Then
                DeleteFile(AppDomain.CurrentDomain.BaseDirectory + "license.key")
            End If
            license = e.ConvertStringToAplha(license)
            Dim b As Byte() = System.Text.Encoding.UTF8.GetBytes(license)
            Dim fs As IO.FileStream = IO.File.Open(AppDomain.CurrentDomain.BaseDirectory + "license.key", IO.FileMode.Create)
            fs.Write(b, 0, b.Length)
            fs.Close()
            Return True

        End If

        Return False
    End Function

    ''' <summary>
    ''' The product ID is the machine ID encrypted once more and base-62 encoded. Decoding it,
    ''' encrypting once more and encoding again yields exactly the text CheckLicense accepts.
    ''' </summary>
    Public Function GetProductID() As String
        Return e.ConvertStringToAplha(e.EncryptString(GetMachineID(), "LICENSE_CRYPT_KEY_PLACEHOLDER"))
    End Function

    Private Function GetMachineID()
        Return info.CoreMachineID
    End Function

#End Region

End Class

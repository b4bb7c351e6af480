Namespace CoreComponents
Public Class SimpleCrypt

#Region "Private Members"
    ''' <summary>
    ''' Shared cursor into the key, 1-based to match Mid$. EncryptString and DecryptString reset it
    ''' to 1, so each call starts at the first key character and the two stay aligned character by
    ''' character.
    ''' </summary>
    Dim KeyPos As Integer = 1
    ''' <summary>
    ''' Digit alphabet for the two-character base-62 encoding. Its length (62) is the radix, so
    ''' reordering or resizing it changes every encoded value and makes earlier output unreadable.
    ''' </summary>
    Public BaseString As String = "0123456789ABCDEFGHIJKLMNOPQRSTUVWXYZabcdefghijklmnopqrstuvwxyz"
#End Region

#Region "Public Functions"

    ''' <summary>
    ''' Shifts each character code up by the key character at the same position, with the key
    ''' repeating cyclically. An empty key or Nothing data raises inside the Try, which shows the
    ''' exception in a message box and returns Nothing.
    ''' </summary>
    Function EncryptString(ByVal data As String, ByVal EncrytionKey As String) As String
        Try
            KeyPos = 1 'reset the key pos for each data
            Dim ReturnString As String = Nothing
            Dim tmpByte As Byte
            Dim tmpAddAmount As Byte
            For n As Integer = 1 To data.Length
                tmpAddAmount = Me.GetNextKeyByte(EncrytionKey)
                tmpByte = Asc(Mid$(data, n, 1))
                ReturnString += Chr(EncryptByte(tmpByte, tmpAddAmount))
            Next
            Return ReturnString
        Catch Bex As Exception
            MsgBox(Bex.ToString)
        End Try
        Return Nothing

    End Function

    ''' <summary>
    ''' Inverse of EncryptString with the same key. Any exception is dropped without a message and
    ''' Nothing is returned.
    ''' </summary>
    Function DecryptString(ByVal data As String, ByVal EncrytionKey As String) As String
        Try
            KeyPos = 1
            Dim ReturnString As String = Nothing
            Dim tmpByte As String
            Dim tmpAddAmount As Byte
            For n As Integer = 1 To data.Length
                tmpAddAmount = Me.GetNextKeyByte(EncrytionKey)
                tmpByte = Asc(Mid$(data, n, 1))
                ReturnString += Chr(DecryptByte(CInt(tmpByte), tmpAddAmount))
            Next
            Return ReturnString
        Catch ex As Exception
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Returns the key character at KeyPos and advances, wrapping after the last character, so a
    ''' key "AB" yields A, B, A, B and so on.
    ''' </summary>
    Private Function GetNextKeyByte(ByVal EncrytionKey As String) As Byte
        GetNextKeyByte = Asc(Mid$(EncrytionKey, KeyPos, 1))
        KeyPos += 1
        If KeyPos > EncrytionKey.Length Then KeyPos = 1

    End Function

    Private Function EncryptByte(ByVal byt As Integer, ByVal key As Integer) As Byte
        Try
            'Encryption by adding
            Dim b As Integer = byt + key
            ' Wraps by 255, so 200 + 100 = 300 becomes 45. DecryptByte undoes this: 45 - 100 =
            ' -55, plus 255 gives 200.
            If b > 255 Then b -= 255
            Return b
        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try
        Return 0

    End Function
    Private Function DecryptByte(ByVal byt As Integer, ByVal key As Integer) As Byte
        Try
            'decrypt by subtracting
            Dim b As Integer = byt - key
            If b < 0 Then b += 255
            Return b
        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try
        Return 0
    End Function

    ''' <summary>
    ''' Writes a byte as two base-62 digits, high digit first, by repeated subtraction. For example,
    ''' 200 gives 3 remainder 14, so "3E", and 255 gives "47". Two digits suffice because 61*62+61
    ''' exceeds 255.
    ''' </summary>
    Function ConvertByteToAlpha(ByVal b As Byte) As String
        Dim bInt As Integer = b
        'Get the left digit! because only two letters
        Dim Digit1Int As Integer
        While bInt >= BaseString.Length
            bInt -= BaseString.Length
            Digit1Int += 1
        End While
        'The rest is the second digit
        Dim Digit2Int As Integer = bInt
        Return Mid$(BaseString, Digit1Int + 1, 1) + Mid$(BaseString, Digit2Int + 1, 1)

    End Function

    ''' <summary>
    ''' Finds each of the two characters in BaseString and rebuilds the value as d1*62 + d2, so "3E"
    ''' gives 3*62+14 = 200. CByte throws for pairs above 255, such as "5A" (5*62+10 = 320).
    ''' </summary>
    Function ConvertAlphaToByte(ByVal s As String) As Byte
        Dim d1 As String = Nothing
        Dim d2 As String = Nothing
        For n As Integer = 1 To BaseString.Length
            If Mid(s, 1, 1) = Mid(BaseString, n, 1) Then
                d1 = CStr(n - 1)
            End If
            If Mid(s, 2, 1) = Mid(BaseString, n, 1) Then
                d2 = CStr(n - 1)
            End If
        Next
        Return CByte(BaseString.Length * CDbl(d1) + CDbl(d2))

    End Function

    ''' <summary>
    ''' Each input character becomes two output characters, so "Hi" yields four.
    ''' </summary>
    Function ConvertStringToAplha(ByVal s As String) As String
        Dim ResultString As String = Nothing
        For n As Integer = 1 To s.Length
            ResultString += ConvertByteToAlpha(Asc(Mid$(s, n, 1)))
        Next
        Return ResultString
    End Function

    ''' <summary>
    ''' Reads the encoded text two characters at a time, reversing ConvertStringToAplha.
    ''' </summary>
    Function ConvertAlphaToString(ByVal a As String) As String
        Dim ResultString As String = Nothing
        Dim b As Integer
        For n As Integer = 1 To a.Length Step 2
            b = ConvertAlphaToByte(Mid$(a, n, 2))
            ResultString += Chr(b)

        Next
        Return ResultString
    End Function

#End Region

End Class
End Namespace

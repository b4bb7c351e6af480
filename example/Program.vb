''' <summary>
''' Exercises the licensing library from the command line. After setting the Windows principal
''' policy, it registers any key passed as the first argument, then reports whether the product is
''' registered and, if not, reports trial expiry, uses left and the product ID.
''' </summary>
Module Program

    Sub Main(ByVal args As String())
        AppDomain.CurrentDomain.SetPrincipalPolicy(Security.Principal.PrincipalPolicy.WindowsPrincipal)
        Dim shield As New PaperWalletCreator.SerialShieldLib
        If args.Length > 0 Then
            Console.WriteLine("License key accepted: " & shield.RegisterLicense(args(0)))
        End If
        Dim registered As Boolean = shield.IsRegistered()
        Console.WriteLine("Registered: " & registered)
        If Not registered Then
            Console.WriteLine("Trial expired: " & shield.HasTrailExpired())
            Console.WriteLine("Trial uses left: " & shield.TrailUsesLeft())
            Console.WriteLine("Product ID to send for a key: " & shield.GetProductID())
        End If
    End Sub

End Module

Module CleanRegistry
    Sub Main()

        ' Wow6432Node is where the 32-bit registry view stores this key. OpenSubKey returns
        ' Nothing when the key is absent.
        Dim key As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("SOFTWARE\Wow6432Node\melrevik GmbH\UpdateManager", True)

        If Not key Is Nothing Then
            ' With False as the second argument, a missing subkey is skipped without an exception.
            key.DeleteSubKeyTree("MultiBaseCS 34 Referenzlisten-Update", False)
            key.Close()
        End If

        key = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("SOFTWARE\Wow6432Node\melrevik GmbH\UpdateManager", True)

        If Not key Is Nothing Then
            key.DeleteSubKeyTree("MultiBaseCS 35 Referenzlisten-Update", False)
            key.Close()
        End If

        key = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("SOFTWARE\Wow6432Node\melrevik GmbH\UpdateManager", True)

        If Not key Is Nothing Then
            key.DeleteSubKeyTree("MultiBaseCS 36 Referenzlisten-Update", False)
            key.Close()
        End If

        key = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("SOFTWARE\Wow6432Node\melrevik GmbH\UpdateManager", True)

        If Not key Is Nothing Then
            key.DeleteSubKeyTree("MultiBaseCS 37 Referenzlisten-Update", False)
            key.Close()
        End If

        key = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("SOFTWARE\Wow6432Node\melrevik GmbH\UpdateManager", True)

        If Not key Is Nothing Then
            key.DeleteSubKeyTree("MultiBaseCS 38 Referenzlisten-Update", False)
            key.Close()
        End If

        key = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("SOFTWARE\Wow6432Node\melrevik GmbH\UpdateManager", True)

        If Not key Is Nothing Then
            ' Only the exact name "MultiBaseCS 3 Referenzlisten-Update" is deleted. The 34 to 38
            ' keys are separate names.
            key.DeleteSubKeyTree("MultiBaseCS 3 Referenzlisten-Update", False)
            key.Close()
        End If

        ' This is the same cleanup in the native 64-bit location.
        key = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("SOFTWARE\melrevik GmbH\UpdateManager", True)

        If Not key Is Nothing Then
            key.DeleteSubKeyTree("MultiBaseCS 34 Referenzlisten-Update", False)
            key.Close()
        End If

        key = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("SOFTWARE\melrevik GmbH\UpdateManager", True)

        If Not key Is Nothing Then
            key.DeleteSubKeyTree("MultiBaseCS 35 Referenzlisten-Update", False)
            key.Close()
        End If

        key = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("SOFTWARE\melrevik GmbH\UpdateManager", True)

        If Not key Is Nothing Then
            key.DeleteSubKeyTree("MultiBaseCS 36 Referenzlisten-Update", False)
            key.Close()
        End If

        key = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("SOFTWARE\melrevik GmbH\UpdateManager", True)

        If Not key Is Nothing Then
            key.DeleteSubKeyTree("MultiBaseCS 37 Referenzlisten-Update", False)
            key.Close()
        End If

        key = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("SOFTWARE\melrevik GmbH\UpdateManager", True)

        If Not key Is Nothing Then
            key.DeleteSubKeyTree("MultiBaseCS 38 Referenzlisten-Update", False)
            key.Close()
        End If

        key = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("SOFTWARE\melrevik GmbH\UpdateManager", True)

        If Not key Is Nothing Then
            key.DeleteSubKeyTree("MultiBaseCS 3 Referenzlisten-Update", False)
            key.Close()
        End If

        key = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("System\CurrentControlSet\Control", True)

        If Not key Is Nothing Then

            Dim ServicesPipeTimeout = key.GetValue("ServicesPipeTimeout")

            ' A missing value comes back as Nothing and a non-DWORD kind is not an Integer, so
            ' both get replaced. A DWORD of 2147483648 or more reads as a negative Integer and is
            ' also reset. Values of 60000 or above stay as they are.
            If Not TypeOf ServicesPipeTimeout Is Integer OrElse CInt(ServicesPipeTimeout) < 60000 Then
                ' The value is in milliseconds, so 60000 is 60 seconds.
                key.SetValue("ServicesPipeTimeout", 60000, Microsoft.Win32.RegistryValueKind.DWord)
            End If
            key.Close()

        End If

    End Sub
End Module

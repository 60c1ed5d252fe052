' All tests share Mono's LocalMachine registry, so they stay in this one class and run one after another.
Public Class CleanRegistryTests

    Private Const Native As String = "SOFTWARE\melrevik GmbH\UpdateManager"
    Private Const Wow As String = "SOFTWARE\Wow6432Node\melrevik GmbH\UpdateManager"
    Private Const Control As String = "System\CurrentControlSet\Control"
    Private ReadOnly Obsolete As String() = {"3", "34", "35", "36", "37", "38"}

    ' Runs the program's own entry point, Sub Main.
    Private Shared Sub RunProgram()
        Reflection.Assembly.Load("ClearRegEntries").EntryPoint.Invoke(Nothing, Nothing)
    End Sub

    Private Shared Function Name(number As String) As String
        Return "MultiBaseCS " & number & " Referenzlisten-Update"
    End Function

    Private Shared Sub Reset(path As String)
        Registry.LocalMachine.DeleteSubKeyTree(path, False)
    End Sub

    Private Shared Sub Create(path As String)
        Registry.LocalMachine.CreateSubKey(path).SetValue("Version", path)
    End Sub

    <Fact>
    Public Sub DeletesObsoleteKeysInBothViewsAndKeepsOthers()
        For Each view In {Wow, Native}
            Reset(view)
            For Each number In Obsolete
                Create(view & "\" & Name(number) & "\Settings")
            Next
            Create(view & "\" & Name("39"))
            Create(view & "\OtherProduct")
        Next

        RunProgram()

        For Each view In {Wow, Native}
            For Each number In Obsolete
                Assert.Null(Registry.LocalMachine.OpenSubKey(view & "\" & Name(number)))
            Next
            Assert.NotNull(Registry.LocalMachine.OpenSubKey(view & "\" & Name("39")))
            Assert.NotNull(Registry.LocalMachine.OpenSubKey(view & "\OtherProduct"))
        Next
    End Sub

    <Fact>
    Public Sub SkipsMissingKeysAndAMissingView()
        Reset(Wow)
        Reset(Native)
        Create(Wow & "\" & Name("36"))

        RunProgram()

        Assert.Empty(Registry.LocalMachine.OpenSubKey(Wow).GetSubKeyNames())
        Assert.Null(Registry.LocalMachine.OpenSubKey(Native))
    End Sub

    Private Shared Sub AssertTimeout(expected As Integer)
        Using key = Registry.LocalMachine.OpenSubKey(Control)
            Assert.Equal(RegistryValueKind.DWord, key.GetValueKind("ServicesPipeTimeout"))
            Assert.Equal(expected, key.GetValue("ServicesPipeTimeout"))
        End Using
    End Sub

    <Fact>
    Public Sub RaisesALowPipeTimeoutTo60000()
        Registry.LocalMachine.CreateSubKey(Control).SetValue("ServicesPipeTimeout", 30000, RegistryValueKind.DWord)

        RunProgram()

        AssertTimeout(60000)
    End Sub

    <Fact>
    Public Sub ReplacesAPipeTimeoutThatIsNoDWordOrMissing()
        Registry.LocalMachine.CreateSubKey(Control).SetValue("ServicesPipeTimeout", "90000", RegistryValueKind.String)
        RunProgram()
        AssertTimeout(60000)

        Registry.LocalMachine.CreateSubKey(Control).DeleteValue("ServicesPipeTimeout")
        RunProgram()
        AssertTimeout(60000)
    End Sub

    <Fact>
    Public Sub KeepsAPipeTimeoutOf60000OrMore()
        Registry.LocalMachine.CreateSubKey(Control).SetValue("ServicesPipeTimeout", 90000, RegistryValueKind.DWord)

        RunProgram()

        AssertTimeout(90000)
    End Sub

End Class

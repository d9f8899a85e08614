<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Gives each test an empty registry, a folder for files, and a scanner whose findings and errors
''' are collected. Tests.vbproj points HOME and MONO_REGISTRY_PATH of the test host at a temporary
''' folder, so the registry emptied here is never the user's.
''' </summary>
Public MustInherit Class ScannerTestBase

    Protected Shared ReadOnly Separator As String = Decode(1624241025)
    Private Shared ReadOnly home As String = Environment.GetEnvironmentVariable("HOME")

    Protected ReadOnly scanner As New RegistryScanner
    Protected ReadOnly findings As New List(Of LogEventArgs)
    Protected ReadOnly errors As New List(Of Exception)
    Protected ReadOnly folder As String

    Protected Sub New()
        If Not home.StartsWith(Path.GetTempPath) Then
            Throw New InvalidOperationException("HOME is not a temporary folder: run the tests with dotnet test")
        End If
        Me.folder = Directory.CreateDirectory(Path.Combine(home, Guid.NewGuid.ToString("N"))).FullName

        For Each hive As RegistryKey In New RegistryKey() {Registry.CurrentUser, Registry.LocalMachine, Registry.ClassesRoot}
            For Each name As String In hive.GetSubKeyNames
                hive.DeleteSubKeyTree(name)
            Next
        Next

        Me.scanner.AddLogHandler(New EventHandler(Of LogEventArgs)(Sub(sender, e) Me.findings.Add(e)))
        Me.scanner.AddErrorHandler(New EventHandler(Of ErrorEventArgs)(Sub(sender, e) Me.errors.Add(e.GetException)))
    End Sub

    ''' <summary>
    ''' A file path in the test folder with the pieces IsReferenceMissing splits and matches on, so
    ''' that it is taken for a path; the file is written when pExists is True.
    ''' </summary>
    Protected Function FilePath(ByVal pName As String, ByVal pExists As Boolean) As String
        Dim result As String = Path.Combine(Me.folder, pName & Decode(1624233573) & Decode(1624238153) & ".dll")
        If pExists Then
            File.WriteAllText(result, String.Empty)
        End If
        Return result
    End Function

    ''' <summary>
    ''' Creates pChild below pName, which lists it, and the key that the walks then open for it: the
    ''' two names joined by the separator piece, at the top of pRoot.
    ''' </summary>
    Protected Function AddChild(ByVal pRoot As RegistryKey, ByVal pName As String, ByVal pChild As String) As RegistryKey
        pRoot.CreateSubKey(pName).CreateSubKey(pChild)
        Return pRoot.CreateSubKey(pName & Separator & pChild)
    End Function

    Protected Shared Function Entry(ByVal pKeyName As String, ByVal pValueName As String, ByVal pValueData As String) As String
        Return pKeyName & "|" & pValueName & "|" & pValueData
    End Function

    ''' <summary>
    ''' Compares key, value name and value data of the findings with pExpected in any order, as the
    ''' registry lists keys and values in no set order.
    ''' </summary>
    Protected Sub AssertFound(ByVal ParamArray pExpected As String())
        Dim actual As IEnumerable(Of String) = Me.findings.Select(Function(f) Entry(f.KeyName, f.ValueName, f.ValueData))
        Assert.Equal(pExpected.OrderBy(Function(s) s, StringComparer.Ordinal), actual.OrderBy(Function(s) s, StringComparer.Ordinal))
    End Sub

    Protected Shared Function Rot13(ByVal pText As String) As String
        Dim result As String = String.Empty
        For Each character As Char In pText
            If Char.IsLetter(character) AndAlso AscW(character) < 128 Then
                Dim first As Integer = If(Char.IsUpper(character), 65, 97)
                character = ChrW((AscW(character) - first + 13) Mod 26 + first)
            End If
            result &= character
        Next
        Return result
    End Function

End Class

''' <summary>
''' The rules that the passes rest on, each group through the pass that reaches it.
''' </summary>
Public Class RuleTests
    Inherits ScannerTestBase

    ''' <summary>
    ''' Each identifier wraps a plain word in the same decoded opening and closing pieces. The
    ''' constructor registers first, second and third under one of three prefixes each, and lost
    ''' under none.
    ''' </summary>
    Private ReadOnly lost As String = Decode(1624235889) & "lost" & Decode(1624235881)
    Private ReadOnly first As String = Decode(1624235889) & "first" & Decode(1624235881)
    Private ReadOnly second As String = Decode(1624235889) & "second" & Decode(1624235881)
    Private ReadOnly third As String = Decode(1624235889) & "third" & Decode(1624235881)

    Public Sub New()
        ' An identifier is registered when a key for it stands under any of the three prefixes.
        Registry.ClassesRoot.CreateSubKey(Decode(1624239012) & Me.first)
        Registry.ClassesRoot.CreateSubKey(Decode(1624238906) & Me.second)
        Registry.ClassesRoot.CreateSubKey(Decode(1624238962) & Me.third)
    End Sub

    ''' <summary>
    ''' Lists entry "k" under pListKey for a pass of RunCleanup, writes each child with its default
    ''' value (none for Nothing) below the entry's key, runs RunCleanup, and returns the entry's key.
    ''' </summary>
    Private Function RunEntry(ByVal pListKey As String, ByVal pPrefix As String, ByVal pCases As String(,)) As String
        ' The listing key holds only k, and each case becomes a child listed under the prefixed k
        ' key. The returned name ends in Separator so that callers can append a case name to reach
        ' the key AddChild made.
        Registry.ClassesRoot.CreateSubKey(pListKey).CreateSubKey("k")
        For index As Integer = 0 To pCases.GetUpperBound(0)
            Dim key As RegistryKey = AddChild(Registry.ClassesRoot, pPrefix & "k", pCases(index, 0))
            ' A Nothing cell leaves the child without a default value, which is how the cases
            ' numbered 1 test an absent default.
            If pCases(index, 1) IsNot Nothing Then
                key.SetValue(String.Empty, pCases(index, 1))
            End If
        Next
        Me.scanner.RunCleanup()
        Return pPrefix & "k" & Separator
    End Function

    ''' <summary>
    ''' Of three command lines under r, only lost, whose file was never written, is reported. The
    ''' line with trailing arguments and the path that exists only once the suffix is added both
    ''' pass.
    ''' </summary>
    <Fact>
    Public Sub CommandLinesAreTestedByTheFileTheyStart()
        Dim command As String = Decode(1624233687) & " "
        ' Text from the first comma on is dropped; a path without the fragment gets the suffix.
        Dim withFragment As String = Path.Combine(Me.folder, "a" & Decode(1624238153) & Decode(1624239681))
        Dim withoutFragment As String = Path.Combine(Me.folder, "b" & Decode(1624238153))
        Dim missing As String = command & Path.Combine(Me.folder, "c" & Decode(1624238153))
        File.WriteAllText(withFragment, String.Empty)
        File.WriteAllText(withoutFragment & Decode(1624233601), String.Empty)
        With Registry.CurrentUser.CreateSubKey("r")
            .SetValue("arguments", command & withFragment & ", 1")
            .SetValue("suffix", command & withoutFragment)
            .SetValue("lost", missing)
        End With

        Me.scanner.CleanKey(Registry.CurrentUser, "r")

        AssertFound(Entry("r", "lost", missing))
    End Sub

    ''' <summary>
    ''' A folder path counts as present when the folder exists. A semicolon list is judged by its
    ''' first entry, so the list passes although other exists nowhere, and only the missing folder
    ''' is reported.
    ''' </summary>
    <Fact>
    Public Sub PathsWithoutADotAreTestedByTheirFirstListEntry()
        Dim here As String = Directory.CreateDirectory(Path.Combine(Me.folder, "here" & Decode(1624233573) & Decode(1624233539))).FullName
        Dim missing As String = Path.Combine(Me.folder, "gone" & Decode(1624233573) & Decode(1624233539))
        With Registry.CurrentUser.CreateSubKey("r")
            .SetValue("here", here)
            .SetValue("list", here & ";other")
            .SetValue("lost", missing)
        End With

        Me.scanner.CleanKey(Registry.CurrentUser, "r")

        AssertFound(Entry("r", "lost", missing))
    End Sub

    ''' <summary>
    ''' Each listing gets three entries: one with only an empty default, one with a named empty
    ''' value and one with a filled default. Both passes report only the first, so a named value,
    ''' even an empty one, keeps a key.
    ''' </summary>
    <Fact>
    Public Sub AnEmptyDefaultCountsAsNoValuesButANamedEmptyValueDoesNot()
        For Each name As String In {"default", "named", "filled"}
            Registry.LocalMachine.CreateSubKey(Decode(1624235309)).CreateSubKey(name)
            Registry.LocalMachine.CreateSubKey(Decode(1624236240)).CreateSubKey(name)
        Next
        For Each prefix As String In {Decode(1624235251), Decode(1624236182)}
            Registry.LocalMachine.CreateSubKey(prefix & "default").SetValue(String.Empty, String.Empty)
            Registry.LocalMachine.CreateSubKey(prefix & "named").SetValue("x", String.Empty)
            Registry.LocalMachine.CreateSubKey(prefix & "filled").SetValue(String.Empty, "v")
        Next

        ' IsKeyEmpty, then HasNoValues.
        Me.scanner.CleanMachineKeyNames()
        Me.scanner.CleanMachineSubKeys()

        AssertFound(Entry(Decode(1624235251) & "default", String.Empty, String.Empty), Entry(Decode(1624236182) & "default", String.Empty, String.Empty))
    End Sub

    ''' <summary>
    ''' Each suffix group sets its own rule for the default value. For example, in the second group
    ''' 1 (no default), 2 (unregistered lost) and 4 (nokey) are reported, while 3 (registered
    ''' second) and 5 (the class key's own path) pass.
    ''' </summary>
    <Fact>
    Public Sub CheckClassKeyTestsTheDefaultValueByTheKeysSuffix()
        Dim missing As String = FilePath("gone", False)
        Dim classKey As String = Decode(1624239012) & "k"
        Dim entryKey As String = RunEntry(Decode(1624239024), Decode(1624239012), New String(,) {
            {"1" & Decode(1624235937), Nothing}, {"2" & Decode(1624235937), Me.lost}, {"3" & Decode(1624235937), missing}, {"4" & Decode(1624235937), Me.first},
            {"1" & Decode(1624235844), Nothing}, {"2" & Decode(1624235844), Me.lost}, {"3" & Decode(1624235844), Me.second}, {"4" & Decode(1624235844), "nokey"}, {"5" & Decode(1624235844), classKey},
            {"1" & Decode(1624235791), "nokey"}, {"2" & Decode(1624235791), Me.third},
            {"1" & Decode(1624235684), Nothing}, {"2" & Decode(1624235684), Me.lost}, {"3" & Decode(1624235684), "nokey"},
            {"1" & Decode(1624235650), missing}, {"2" & Decode(1624235650), FilePath("here", True)},
            {"1" & Decode(1624235582), missing},
            {"1" & Decode(1624234484), missing},
            {"1" & Decode(1624234404), Me.lost}, {"2" & Decode(1624234404), "nokey"},
            {"1" & Decode(1624234336), Me.lost}, {"2" & Decode(1624234336), missing}, {"3" & Decode(1624234336), Me.first}})

        ' The first block files what it finds in the default value against the class key.
        AssertFound(Entry(entryKey & "1" & Decode(1624235937), String.Empty, String.Empty), Entry(classKey, String.Empty, Me.lost), Entry(classKey, String.Empty, missing),
                    Entry(entryKey & "1" & Decode(1624235844), String.Empty, String.Empty), Entry(entryKey & "2" & Decode(1624235844), String.Empty, Me.lost), Entry(entryKey & "4" & Decode(1624235844), String.Empty, "nokey"),
                    Entry(entryKey & "1" & Decode(1624235791), String.Empty, "nokey"),
                    Entry(entryKey & "1" & Decode(1624235684), String.Empty, String.Empty), Entry(entryKey & "2" & Decode(1624235684), String.Empty, Me.lost),
                    Entry(entryKey & "1" & Decode(1624235650), String.Empty, missing),
                    Entry(entryKey & "1" & Decode(1624235582), String.Empty, missing),
                    Entry(entryKey & "1" & Decode(1624234484), String.Empty, missing),
                    Entry(entryKey & "1" & Decode(1624234404), String.Empty, Me.lost),
                    Entry(entryKey & "1" & Decode(1624234336), String.Empty, Me.lost), Entry(entryKey & "2" & Decode(1624234336), String.Empty, missing))
    End Sub

    ''' <summary>
    ''' In the first group the data ends in the single character 1, so its folder is tested instead.
    ''' For 2 that folder is the existing file here and passes, while 3's folder is missing and is
    ''' reported with that folder as data.
    ''' </summary>
    <Fact>
    Public Sub CheckPathKeyTestsTheFolderOfASingleCharacterName()
        Dim here As String = FilePath("here", True)
        Dim missing As String = FilePath("gone", False)
        Dim entryKey As String = RunEntry(Decode(1624238999), Decode(1624238962), New String(,) {
            {"1" & Decode(1624234758), Nothing}, {"2" & Decode(1624234758), Path.Combine(here, "1")}, {"3" & Decode(1624234758), Path.Combine(missing, "1")},
            {"1" & Decode(1624234708), missing}, {"2" & Decode(1624234708), here}})

        AssertFound(Entry(entryKey & "1" & Decode(1624234758), String.Empty, String.Empty), Entry(entryKey & "3" & Decode(1624234758), String.Empty, missing),
                    Entry(entryKey & "1" & Decode(1624234708), String.Empty, missing))
    End Sub

    ''' <summary>
    ''' In the first group first and the absent default are reported while third passes, so only the
    ''' prefix third is registered under counts. In the second group first passes and lost is
    ''' reported, so any of the three prefixes counts.
    ''' </summary>
    <Fact>
    Public Sub CheckClassEntryLooksUpIdentifiersByOnePrefixThenByAll()
        Dim entryKey As String = RunEntry(Decode(1624238947), Decode(1624238906), New String(,) {
            {"1" & Decode(1624235684), Me.first}, {"2" & Decode(1624235684), Me.third}, {"3" & Decode(1624235684), Nothing},
            {"1" & Decode(1624234903), Me.first}, {"2" & Decode(1624234903), Me.lost}})

        AssertFound(Entry(entryKey & "1" & Decode(1624235684), String.Empty, Me.first), Entry(entryKey & "3" & Decode(1624235684), String.Empty, String.Empty),
                    Entry(entryKey & "2" & Decode(1624234903), String.Empty, Me.lost))
    End Sub

    ''' <summary>
    ''' Only the second of the two keys CleanInvalidPathValues reads exists. The missing one yields
    ''' a single NullReferenceException, while blank in the existing key is still reported.
    ''' </summary>
    <Fact>
    Public Sub AMissingKeyEndsOnlyItsOwnBlock()
        Registry.LocalMachine.CreateSubKey(Decode(1624237796)).SetValue("blank", String.Empty)

        Me.scanner.CleanInvalidPathValues()

        AssertFound(Entry(Decode(1624237796), "blank", String.Empty))
        Assert.IsType(Of NullReferenceException)(Me.errors.Single)
    End Sub

End Class

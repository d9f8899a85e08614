''' <summary>
''' One test for each job of the program, each through RegistryScanner's public call on input
''' written into the test registry.
''' </summary>
Public Class PassTests
    Inherits ScannerTestBase

    ''' <summary>
    ''' Attaches one handler of each kind and runs CleanZeroValues over a key holding a zero and a
    ''' non-numeric value. It checks the single finding, the first progress report and the single
    ''' failure. After the handlers are removed, a second run over the same data must add nothing to
    ''' any list.
    ''' </summary>
    <Fact>
    Public Sub HandlersReceiveTheirOwnReportsUntilRemoved()
        Dim scanner As New RegistryScanner
        Dim logs As New List(Of LogEventArgs)
        Dim progress As New List(Of ProgressEventArgs)
        Dim failures As New List(Of ErrorEventArgs)
        Dim logHandler As New EventHandler(Of LogEventArgs)(Sub(sender, e) logs.Add(e))
        Dim progressHandler As New EventHandler(Of ProgressEventArgs)(Sub(sender, e) progress.Add(e))
        Dim errorHandler As New EventHandler(Of ErrorEventArgs)(Sub(sender, e) failures.Add(e))
        scanner.AddLogHandler(logHandler)
        scanner.AddProgressHandler(progressHandler)
        scanner.AddErrorHandler(errorHandler)
        With Registry.LocalMachine.CreateSubKey(Decode(1624237019))
            .SetValue("zero", "0")
            .SetValue("word", "abc")
        End With

        scanner.CleanZeroValues()

        Dim finding As LogEventArgs = logs.Single
        Assert.Equal({Decode(1624243595), Decode(1624237019), "zero", "0", Decode(1624236900), Decode(1624238704)}, {finding.Root, finding.KeyName, finding.ValueName, finding.ValueData, finding.Description, finding.Kind})
        ' The first progress report carries the pass's section, and its status is the key the pass
        ' opens, so Status equals the key name created above.
        Assert.Equal({Decode(1624237052), Decode(1624237019)}, {progress(0).Section, progress(0).Status})
        ' The failure comes through the error handler as an exception rather than ending the pass,
        ' since the zero finding is logged in the same run; MainFormTests ties its message to the
        ' data abc.
        Assert.IsType(Of InvalidCastException)(failures.Single.GetException)

        ' The count is taken before removal because the registry values are left in place, so the
        ' second run would report again if any handler were still attached.
        Dim progressCount As Integer = progress.Count
        scanner.RemoveLogHandler(logHandler)
        scanner.RemoveProgressHandler(progressHandler)
        scanner.RemoveErrorHandler(errorHandler)
        scanner.CleanZeroValues()
        Assert.Single(logs)
        Assert.Equal(progressCount, progress.Count)
        Assert.Single(failures)
    End Sub

    ''' <summary>
    ''' Builds r with children x and y, and x with child c, each holding a value that names a
    ''' missing file, then excludes r and x joined in upper case. Only y's value may be reported, so
    ''' the exclusion drops x together with everything below it and ignores case.
    ''' </summary>
    <Fact>
    Public Sub CleanKeySkipsAnExcludedKeyWithItsSubtree()
        Dim missing As String = FilePath("gone", False)
        AddChild(Registry.CurrentUser, "r", "x").SetValue("v", missing)
        ' c is listed under the joined r and x key, so its own key name carries two separators and
        ' is reached only by descending through x.
        AddChild(Registry.CurrentUser, "r" & Separator & "x", "c").SetValue("v", missing)
        AddChild(Registry.CurrentUser, "r", "y").SetValue("v", missing)
        Me.scanner.GetExclusions.Add("R" & Separator & "X")

        Me.scanner.CleanKey(Registry.CurrentUser, "r")

        AssertFound(Entry("r" & Separator & "y", "v", missing))
    End Sub

    ''' <summary>
    ''' Gives each of RunCleanup's three listing keys one entry, a, b or c, and under each entry two
    ''' children ending in the same suffix. In every pass the child with no default value is
    ''' reported, while a default naming an existing root key, an existing file or plain text is
    ''' not.
    ''' </summary>
    <Fact>
    Public Sub RunCleanupChecksTheEntriesOfItsThreePasses()
        Dim root As RegistryKey = Registry.ClassesRoot
        root.CreateSubKey(Decode(1624239024)).CreateSubKey("a")
        AddChild(root, Decode(1624239012) & "a", Decode(1624235844))
        AddChild(root, Decode(1624239012) & "a", "2" & Decode(1624235844)).SetValue(String.Empty, Decode(1624239024))
        root.CreateSubKey(Decode(1624238999)).CreateSubKey("b")
        AddChild(root, Decode(1624238962) & "b", Decode(1624234708))
        AddChild(root, Decode(1624238962) & "b", "2" & Decode(1624234708)).SetValue(String.Empty, FilePath("here", True))
        root.CreateSubKey(Decode(1624238947)).CreateSubKey("c")
        AddChild(root, Decode(1624238906) & "c", Decode(1624234903))
        AddChild(root, Decode(1624238906) & "c", "2" & Decode(1624234903)).SetValue(String.Empty, "plain")

        Me.scanner.RunCleanup()

        AssertFound(Entry(Decode(1624239012) & "a" & Separator & Decode(1624235844), String.Empty, String.Empty),
                    Entry(Decode(1624238962) & "b" & Separator & Decode(1624234708), String.Empty, String.Empty),
                    Entry(Decode(1624238906) & "c" & Separator & Decode(1624234903), String.Empty, String.Empty))
    End Sub

    ''' <summary>
    ''' Under r: a value whose name is a missing path, one whose data is a missing path, one holding
    ''' an existing file and one of plain words, plus a child key k. The first is reported on its
    ''' name although its data exists, and k's value shows that the walk descends.
    ''' </summary>
    <Fact>
    Public Sub CleanKeyTestsNamesThenDataDownTheTree()
        Dim missing As String = FilePath("gone", False)
        Dim here As String = FilePath("Here", True)
        With Registry.CurrentUser.CreateSubKey("r")
            .SetValue(missing, here)
            .SetValue("data", missing)
            .SetValue("good", here)
            .SetValue("text", "plain words")
        End With
        AddChild(Registry.CurrentUser, "r", "k").SetValue("deep", missing)
        ' Keys with the suffix have their names ROT13-decoded, so this name, a missing path as it
        ' stands, names an existing file.
        AddChild(Registry.CurrentUser, "r", Decode(1624234820)).SetValue(Rot13(here), String.Empty)

        Me.scanner.CleanKey(Registry.CurrentUser, "r")

        ' A finding on a value's name still carries the stored data, here, so ValueData alone
        ' cannot tell a name finding from a data finding.
        AssertFound(Entry("r", missing, here), Entry("r", "data", missing), Entry("r" & Separator & "k", "deep", missing))
    End Sub

    ''' <summary>
    ''' The value names under e are stored ROT13-encoded with empty data. Only the one that decodes
    ''' to a missing file is reported, and its finding carries the decoded path as data instead of
    ''' the empty stored data.
    ''' </summary>
    <Fact>
    Public Sub CleanKeyValuesTestsRot13DecodedNames()
        Dim missing As String = FilePath("GoneNow", False)
        With Registry.CurrentUser.CreateSubKey("e")
            .SetValue(Rot13(missing), String.Empty)
            .SetValue(Rot13(FilePath("Here", True)), String.Empty)
        End With

        Me.scanner.CleanKeyValues(Registry.CurrentUser, "e")

        AssertFound(Entry("e", Rot13(missing), missing))
    End Sub

    ''' <summary>
    ''' Points the decoded environment variable at the test folder, where only onpath exists, so
    ''' bare is reported and onpath is not. The value with the decoded ending is passed over.
    ''' Besides the lost value, the empty key whose name ends in lost is reported with empty name
    ''' and data.
    ''' </summary>
    <Fact>
    Public Sub CleanMachineValuesReportsMissingFilesAndBareNamesOffTheSearchPath()
        Dim missing As String = FilePath("gone", False)
        With Registry.LocalMachine.CreateSubKey(Decode(1624238853))
            .SetValue("lost", missing)
            .SetValue("bare", "bare")
            .SetValue("onpath", "onpath")
            .SetValue("fine", "x" & Decode(1624238603))
        End With
        Registry.LocalMachine.CreateSubKey(Decode(1624238692) & "lost")
        File.WriteAllText(Me.folder & Separator & "onpath", String.Empty)
        Environment.SetEnvironmentVariable(Decode(1624233506), Me.folder)
        ' Finally clears the variable again even when the pass throws, so later tests in this
        ' process, which run one at a time, do not inherit the test folder.
        Try
            Me.scanner.CleanMachineValues()
        Finally
            Environment.SetEnvironmentVariable(Decode(1624233506), Nothing)
        End Try

        AssertFound(Entry(Decode(1624238853), "lost", missing), Entry(Decode(1624238692) & "lost", String.Empty, String.Empty), Entry(Decode(1624238853), "bare", "bare"))
    End Sub

    ''' <summary>
    ''' Only lost, whose file was never written, is reported; here exists and passes.
    ''' </summary>
    <Fact>
    Public Sub CleanMissingFileValuesReportsMissingFilesThenFailsOnTheSystemFolder()
        Dim missing As String = FilePath("gone", False)
        With Registry.LocalMachine.CreateSubKey(Decode(1624238068))
            .SetValue("lost", missing)
            .SetValue("here", FilePath("here", True))
        End With

        Me.scanner.CleanMissingFileValues()

        AssertFound(Entry(Decode(1624238068), "lost", missing))
        ' Under Mono the system folder is empty, so its parent can't be taken for the second test.
        Assert.IsType(Of ArgumentException)(Me.errors.Single)
    End Sub

    ''' <summary>
    ''' Under each of the two keys a value's name is a file and its data a folder, and the pass
    ''' joins them. kept finds its file in the test folder, lost points at a folder that does not
    ''' exist, and blank has empty data; both of the last two are reported.
    ''' </summary>
    <Fact>
    Public Sub CleanInvalidPathValuesJoinsEachNameToItsFolder()
        Dim fileName As String = Decode(1624233573) & Decode(1624238153) & ".dll"
        Dim gone As String = Path.Combine(Me.folder, "gone")
        File.WriteAllText(Me.folder & Separator & "kept" & fileName, String.Empty)
        For Each keyName As String In {Decode(1624237892), Decode(1624237796)}
            With Registry.LocalMachine.CreateSubKey(keyName)
                .SetValue("lost" & fileName, gone)
                .SetValue("kept" & fileName, Me.folder)
                .SetValue("blank", String.Empty)
            End With
        Next

        Me.scanner.CleanInvalidPathValues()

        AssertFound(Entry(Decode(1624237892), "lost" & fileName, gone), Entry(Decode(1624237892), "blank", String.Empty),
                    Entry(Decode(1624237796), "lost" & fileName, gone), Entry(Decode(1624237796), "blank", String.Empty))
    End Sub

    ''' <summary>
    ''' Lists u and w under a user key and gives default values to the two nested keys below them.
    ''' u's first key holds a missing file and w's second holds one, and both are reported, so each
    ''' entry's two nested keys are tested.
    ''' </summary>
    <Fact>
    Public Sub CleanUserSubKeysTestsTheDefaultsOfBothNestedKeys()
        Dim missing As String = FilePath("gone", False)
        Registry.CurrentUser.CreateSubKey(Decode(1624237680)).CreateSubKey("u")
        Registry.CurrentUser.CreateSubKey(Decode(1624237680)).CreateSubKey("w")
        Registry.CurrentUser.CreateSubKey(Decode(1624237642) & "u" & Decode(1624237603)).SetValue(String.Empty, missing)
        Registry.CurrentUser.CreateSubKey(Decode(1624237642) & "u" & Decode(1624236543)).SetValue(String.Empty, FilePath("here", True))
        Registry.CurrentUser.CreateSubKey(Decode(1624237642) & "w" & Decode(1624236543)).SetValue(String.Empty, missing)

        Me.scanner.CleanUserSubKeys()

        AssertFound(Entry(Decode(1624237642) & "u" & Decode(1624237603), String.Empty, missing), Entry(Decode(1624237642) & "w" & Decode(1624236543), String.Empty, missing))
    End Sub

    ''' <summary>
    ''' An orphan subkey is listed, yet nothing is reported, because the pass fails while listing
    ''' the Programs folder and hands that failure to the error handler instead of throwing.
    ''' </summary>
    <Fact>
    Public Sub CleanOrphanedUserKeysReportsTheUnlistableProgramsFolder()
        Registry.CurrentUser.CreateSubKey(Decode(1624236499)).CreateSubKey("orphan")

        Me.scanner.CleanOrphanedUserKeys()

        ' Under Mono the Programs folder is an empty path, which can't be listed.
        Assert.Empty(Me.findings)
        Assert.IsType(Of ArgumentException)(Me.errors.Single)
    End Sub

    ''' <summary>
    ''' Entries e and f each have a child g, holding an empty default and a named value
    ''' respectively. Entry h has an empty child k and a child m with a value. e is reported because
    ''' its subtree holds only an empty default, and k because it is empty; f and m are kept.
    ''' </summary>
    <Fact>
    Public Sub CleanMachineSubKeysReportsSubtreesWithoutValuesThenEmptyKeys()
        Registry.LocalMachine.CreateSubKey(Decode(1624236240)).CreateSubKey("e")
        Registry.LocalMachine.CreateSubKey(Decode(1624236240)).CreateSubKey("f")
        AddChild(Registry.LocalMachine, Decode(1624236182) & "e", "g").SetValue(String.Empty, String.Empty)
        AddChild(Registry.LocalMachine, Decode(1624236182) & "f", "g").SetValue("v", "1")
        Registry.LocalMachine.CreateSubKey(Decode(1624236101)).CreateSubKey("h")
        AddChild(Registry.LocalMachine, Decode(1624236065) & "h", "k")
        AddChild(Registry.LocalMachine, Decode(1624236065) & "h", "m").SetValue("v", "1")

        Me.scanner.CleanMachineSubKeys()

        AssertFound(Entry(Decode(1624236182) & "e", String.Empty, String.Empty), Entry(Decode(1624236065) & "h" & Separator & "k", String.Empty, String.Empty))
    End Sub

    ''' <summary>
    ''' The value named by a missing path is reported with its data 7 and the zero value with 0,
    ''' while 5 is kept. abc produces the one InvalidCastException without stopping the other
    ''' values.
    ''' </summary>
    <Fact>
    Public Sub CleanZeroValuesReportsMissingNamesAndZeroData()
        Dim missing As String = FilePath("gone", False)
        With Registry.LocalMachine.CreateSubKey(Decode(1624237019))
            .SetValue(missing, "7")
            .SetValue("zero", "0")
            .SetValue("five", "5")
            .SetValue("word", "abc")
        End With

        Me.scanner.CleanZeroValues()

        AssertFound(Entry(Decode(1624237019), missing, "7"), Entry(Decode(1624237019), "zero", "0"))
        Assert.IsType(Of InvalidCastException)(Me.errors.Single)
    End Sub

    ''' <summary>
    ''' Entries s and t are listed, but only s has nested keys. In s's first key, blank and lost
    ''' (nokey has no prefixed class key) are reported, while found and the decoded name are not.
    ''' The second key's value names are looked up directly at the class root, and t, having no key,
    ''' is reported itself.
    ''' </summary>
    <Fact>
    Public Sub CleanUserStartupKeysReportsEntriesWithoutClassesRootKeys()
        Dim first As String = Decode(1624237161) & "s" & Decode(1624236791)
        Dim second As String = Decode(1624237161) & "s" & Decode(1624236709)
        Registry.CurrentUser.CreateSubKey(Decode(1624237312)).CreateSubKey("s")
        Registry.CurrentUser.CreateSubKey(Decode(1624237312)).CreateSubKey("t")
        Registry.ClassesRoot.CreateSubKey(Decode(1624236729) & "known")
        Registry.ClassesRoot.CreateSubKey("present")
        With Registry.CurrentUser.CreateSubKey(first)
            .SetValue("blank", String.Empty)
            .SetValue("lost", "nokey")
            .SetValue("found", "known")
            .SetValue(Decode(1624236771), String.Empty)
        End With
        With Registry.CurrentUser.CreateSubKey(second)
            .SetValue("nokey", String.Empty)
            .SetValue("present", String.Empty)
        End With

        Me.scanner.CleanUserStartupKeys()

        AssertFound(Entry(first, "blank", String.Empty), Entry(first, "lost", "nokey"), Entry(second, "nokey", String.Empty), Entry(Decode(1624237161) & "t", String.Empty, String.Empty))
    End Sub

    ''' <summary>
    ''' Every subkey under the listing key is reported except the one exempt decoded name, and the
    ''' finding puts the subkey's name in ValueName with empty data.
    ''' </summary>
    <Fact>
    Public Sub CleanSpecialSubKeysReportsAllButTheExemptName()
        Registry.LocalMachine.CreateSubKey(Decode(1624236655)).CreateSubKey("a")
        Registry.LocalMachine.CreateSubKey(Decode(1624236655)).CreateSubKey(Decode(1624236577))

        Me.scanner.CleanSpecialSubKeys()

        AssertFound(Entry(Decode(1624236655), "a", String.Empty))
    End Sub

    ''' <summary>
    ''' In the machine hive, six entries get keys: e is empty, v gets a value and four carry exempt
    ''' decoded names, so only e is reported there. The user hive has just an empty e, which is
    ''' reported as well.
    ''' </summary>
    <Fact>
    Public Sub CleanSubKeysReportsEmptyKeysButTheExemptNamesInBothHives()
        For Each name As String In {"e", "v", Decode(1624235446), Decode(1624235432), Decode(1624235416), Decode(1624235401)}
            Registry.LocalMachine.CreateSubKey(Decode(1624243820)).CreateSubKey(name)
            Registry.LocalMachine.CreateSubKey(Decode(1624235462) & name)
        Next
        Registry.LocalMachine.CreateSubKey(Decode(1624235462) & "v").SetValue("v", "1")
        Registry.CurrentUser.CreateSubKey(Decode(1624243820)).CreateSubKey("e")
        Registry.CurrentUser.CreateSubKey(Decode(1624235462) & "e")

        Me.scanner.CleanSubKeys()

        AssertFound(Entry(Decode(1624235462) & "e", String.Empty, String.Empty), Entry(Decode(1624235462) & "e", String.Empty, String.Empty))
        ' The two findings match in key, value name and value data, so only their sorted Root
        ' values show that one comes from each hive.
        Assert.Equal({Decode(1624243595), Decode(1624243619)}, Me.findings.Select(Function(f) f.Root).OrderBy(Function(s) s))
    End Sub

    ''' <summary>
    ''' Under each of two listing keys, one entry's key is empty and is reported, while the other
    ''' keeps either a child key or a value and passes.
    ''' </summary>
    <Fact>
    Public Sub CleanMachineKeyNamesReportsKeysWithNeitherValuesNorSubkeys()
        Registry.LocalMachine.CreateSubKey(Decode(1624235309)).CreateSubKey("a")
        Registry.LocalMachine.CreateSubKey(Decode(1624235309)).CreateSubKey("b")
        Registry.LocalMachine.CreateSubKey(Decode(1624235251) & "a")
        Registry.LocalMachine.CreateSubKey(Decode(1624235251) & "b").CreateSubKey("child")
        Registry.LocalMachine.CreateSubKey(Decode(1624235168)).CreateSubKey("c")
        Registry.LocalMachine.CreateSubKey(Decode(1624235168)).CreateSubKey("d")
        Registry.LocalMachine.CreateSubKey(Decode(1624235096) & "c")
        Registry.LocalMachine.CreateSubKey(Decode(1624235096) & "d").SetValue("v", "1")

        Me.scanner.CleanMachineKeyNames()

        AssertFound(Entry(Decode(1624235251) & "a", String.Empty, String.Empty), Entry(Decode(1624235096) & "c", String.Empty, String.Empty))
    End Sub

    ''' <summary>
    ''' Follows the same rule as CleanSpecialSubKeys, with the same exempt name, in the user hive.
    ''' </summary>
    <Fact>
    Public Sub CleanUserKeyNamesReportsAllButTheExemptName()
        Registry.CurrentUser.CreateSubKey(Decode(1624236013)).CreateSubKey("a")
        Registry.CurrentUser.CreateSubKey(Decode(1624236013)).CreateSubKey(Decode(1624236577))

        Me.scanner.CleanUserKeyNames()

        AssertFound(Entry(Decode(1624236013), "a", String.Empty))
    End Sub

End Class

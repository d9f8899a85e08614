' Scans fixed areas of the registry under the classes root, the local machine and the current
' user, and reports entries whose referenced files, folders, identifiers or keys look absent or
' whose keys are empty; nothing here deletes or writes a registry value. Each public Clean method,
' and RunCleanup, opens one or two fixed keys and loops over their values or subkeys. It passes
' each candidate to shared predicates such as IsReferenceMissing, IsKeyEmpty, HasNoValues and
' IsRegisteredId. Findings, progress and exceptions leave only through three delegate fields,
' which callers fill with the Add and Remove methods. Loop state sits in instance fields, so one
' instance should run one scan at a time, and Application.DoEvents lets handlers re-enter between
' steps.
Imports System.IO

Partial Public NotInheritable Class RegistryScanner

#Region " Fields "

    ''' <summary>
    ''' Receives one LogEventArgs per finding through OnMissingReference; while it is Nothing,
    ''' findings are dropped and the scan still runs to the end.
    ''' </summary>
    Private logHandler As EventHandler(Of LogEventArgs)
    ''' <summary>
    ''' Receives section and status text before almost every key or value is examined, so a handler
    ''' here runs many times per scan.
    ''' </summary>
    Private progressHandler As EventHandler(Of ProgressEventArgs)
    ''' <summary>
    ''' Every exception caught anywhere in the scan is routed here; with no subscriber it is
    ''' discarded, and the scan goes on either way.
    ''' </summary>
    Private errorHandler As EventHandler(Of ErrorEventArgs)

    ''' <summary>
    ''' Consulted only by IsIgnoredKey, so it affects only the tree walk started by CleanKey; the
    ''' other scan methods never look at it.
    ''' </summary>
    Private exclusions As New ExclusionList

    ''' <summary>
    ''' Regular expression that IsReferenceMissing uses to pull a path-like substring out of a
    ''' value; it is decoded once, when the instance is created.
    ''' </summary>
    Private filePathPattern As String = StringDecoder.Decode(1624238153)

    ''' <summary>
    ''' Accumulator for the first phase of CleanMachineSubKeys: AccumulateEmpty ANDs it over a
    ''' subkey and its whole subtree, and the caller sets it back to True after each top-level
    ''' subkey, so one descendant holding a value makes it False.
    ''' </summary>
    Private allEmpty As Boolean = True

    ''' <summary>
    ''' Shared For Each variable of most scan loops; because it is a field, a nested call that also
    ''' loops over Me.currentName, as CleanKeyValues does, replaces its value.
    ''' </summary>
    Private currentName As String
    ''' <summary>
    ''' Holds the value text under test; CheckKeyValues sets it to empty for kinds other than String
    ''' and ExpandString, so only string data reaches IsReferenceMissing there.
    ''' </summary>
    Private currentValue As String
    Private currentValueName As String
    ''' <summary>
    ''' Set by CheckUserKeyEmpty and CheckClassKeyEmpty to the result of HasNoValues; their
    ''' recursive walks stop at the next loop step once it is False, and nothing in this class sets
    ''' it back to True.
    ''' </summary>
    Private keepScanning As Boolean = True

    ''' <summary>
    ''' The key most recently opened by a scan method; each method reassigns it and none of them
    ''' closes it.
    ''' </summary>
    Private currentKey As Microsoft.Win32.RegistryKey

#End Region

#Region " Handlers "

    ''' <summary>
    ''' Add and remove lock the instance, so concurrent changes don't lose a handler. The log
    ''' handler receives findings, the others the progress and errors. Combine with a Nothing field
    ''' returns pHandler itself, and removing the last handler sets the field back to Nothing.
    ''' </summary>
    <System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)>
    Public Sub AddLogHandler(ByVal pHandler As EventHandler(Of LogEventArgs))
        Me.logHandler = CType(System.Delegate.Combine(Me.logHandler, pHandler), EventHandler(Of LogEventArgs))
    End Sub

    ''' <summary>
    ''' Delegate.Remove drops the last matching entry from the invocation list; removing a handler
    ''' that was never added leaves the field unchanged.
    ''' </summary>
    <System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)>
    Public Sub RemoveLogHandler(ByVal pHandler As EventHandler(Of LogEventArgs))
        Me.logHandler = CType(System.Delegate.Remove(Me.logHandler, pHandler), EventHandler(Of LogEventArgs))
    End Sub

    ''' <summary>
    ''' A progress handler should return quickly, because its cost adds to the time of every single
    ''' step of a scan.
    ''' </summary>
    <System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)>
    Public Sub AddProgressHandler(ByVal pHandler As EventHandler(Of ProgressEventArgs))
        Me.progressHandler = CType(System.Delegate.Combine(Me.progressHandler, pHandler), EventHandler(Of ProgressEventArgs))
    End Sub

    <System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)>
    Public Sub RemoveProgressHandler(ByVal pHandler As EventHandler(Of ProgressEventArgs))
        Me.progressHandler = CType(System.Delegate.Remove(Me.progressHandler, pHandler), EventHandler(Of ProgressEventArgs))
    End Sub

    ''' <summary>
    ''' Exceptions reach the handler after the failing step has been abandoned; the loop that caught
    ''' them goes on with its next item.
    ''' </summary>
    <System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)>
    Public Sub AddErrorHandler(ByVal pHandler As EventHandler(Of ErrorEventArgs))
        Me.errorHandler = CType(System.Delegate.Combine(Me.errorHandler, pHandler), EventHandler(Of ErrorEventArgs))
    End Sub

    <System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)>
    Public Sub RemoveErrorHandler(ByVal pHandler As EventHandler(Of ErrorEventArgs))
        Me.errorHandler = CType(System.Delegate.Remove(Me.errorHandler, pHandler), EventHandler(Of ErrorEventArgs))
    End Sub

#End Region

#Region " Methods "

    ''' <summary>
    ''' Returns the list that IsIgnoredKey consults, so entries changed through the result apply to
    ''' later CleanKey walks.
    ''' </summary>
    Public Function GetExclusions() As ExclusionList
        Return Me.exclusions
    End Function

    ''' <summary>
    ''' Makes three passes over classes-root subtrees: every direct subkey of the first decoded key
    ''' is walked by CheckClassKeysRecursive, the second key's subkeys by CheckPathKeysRecursive and
    ''' the third key's subkeys by CheckClassEntriesRecursive. Each subkey has its own Try, so one
    ''' failure skips only that subkey; a root that cannot be opened makes OpenSubKey return
    ''' Nothing, GetSubKeyNames then throws, and only that pass is skipped.
    ''' </summary>
    Public Sub RunCleanup()
        ' The body always ends in Exit Do, so it runs exactly once; the same holds for every Do
        ' block in this class.
        Do
            OnStatusChanged(StringDecoder.Decode(1624239063), StringDecoder.Decode(1624239042))
            Application.DoEvents()

            Try
                ' For Each with Me.currentName as the control variable writes the field on each
                ' step, so OnStatusChanged and the nested check see the current subkey name.
                For Each Me.currentName In Microsoft.Win32.Registry.ClassesRoot.OpenSubKey(StringDecoder.Decode(1624239024)).GetSubKeyNames

                    OnStatusChanged(StringDecoder.Decode(1624239063), Me.currentName)
                    Application.DoEvents()

                    Try
                        ' pName carries the top-level subkey name, so reports from CheckClassKey
                        ' name the entry under this same decoded prefix rather than the nested key
                        ' that triggered them; IsRegisteredId looks identifiers up under the same
                        ' prefix.
                        CheckClassKeysRecursive(Me.currentName, StringDecoder.Decode(1624239012) & Me.currentName)
                        Application.DoEvents()
                    Catch ex As Exception
                        OnExceptionGenerated(ex)
                    End Try
                Next
            Catch ex As Exception
                OnExceptionGenerated(ex)
            End Try


            Try
                ' The prefix used to build the walked path below is also the third location that
                ' IsRegisteredId and CheckClassEntry look identifiers up under.
                For Each Me.currentName In Microsoft.Win32.Registry.ClassesRoot.OpenSubKey(StringDecoder.Decode(1624238999)).GetSubKeyNames

                    OnStatusChanged(StringDecoder.Decode(1624238985), Me.currentName)
                    Application.DoEvents()

                    Try
                        ' Each top-level subkey is walked from its children down; CheckPathKey is
                        ' never applied to the top-level subkey itself.
                        CheckPathKeysRecursive(StringDecoder.Decode(1624238962) & Me.currentName)
                        Application.DoEvents()
                    Catch ex As Exception
                        OnExceptionGenerated(ex)
                    End Try
                Next
            Catch ex As Exception
                OnExceptionGenerated(ex)
            End Try


            Try
                ' The prefix built into the path below is the second location IsRegisteredId
                ' searches.
                For Each Me.currentName In Microsoft.Win32.Registry.ClassesRoot.OpenSubKey(StringDecoder.Decode(1624238947)).GetSubKeyNames

                    OnStatusChanged(StringDecoder.Decode(1624238931), Me.currentName)
                    Application.DoEvents()

                    Try
                        ' As in the other passes, only descendants of each top-level subkey go
                        ' through CheckClassEntry.
                        CheckClassEntriesRecursive(StringDecoder.Decode(1624238906) & Me.currentName)
                        Application.DoEvents()
                    Catch ex As Exception
                        OnExceptionGenerated(ex)
                    End Try
                Next
            Catch ex As Exception
                OnExceptionGenerated(ex)
            End Try
            Exit Do
        Loop
    End Sub

    ''' <summary>
    ''' Checks the values of the starting key first, then CheckKeyTree visits each descendant in
    ''' pre-order, testing its values before its children. Exclusions and IsIgnoredKey apply only to
    ''' descendants; the starting key's own values are always checked.
    ''' </summary>
    Public Sub CleanKey(ByVal pRegistryKey As Microsoft.Win32.RegistryKey, ByVal pKeyName As String)
        CheckKeyValues(pRegistryKey, pKeyName)
        CheckKeyTree(pRegistryKey, pKeyName)
    End Sub

    ''' <summary>
    ''' Treats the data of each value under one local-machine key as a path. A value is reported
    ''' when IsReferenceMissing says its target is gone, or, failing that, when its data does not
    ''' match a decoded pattern and no folder on the search path holds a file by that name. For
    ''' every reported value, a related key built from a second prefix and the value name is also
    ''' reported when it can be opened.
    ''' </summary>
    Public Sub CleanMachineValues()
        Do
            OnStatusChanged(StringDecoder.Decode(1624238889), StringDecoder.Decode(1624238853))
            Application.DoEvents()

            Try
                ' Opened writable; OpenSubKey returns Nothing for an absent key, and GetValueNames
                ' then throws into the Catch below, which ends the method.
                Me.currentKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(StringDecoder.Decode(1624238853), True)

                For Each Me.currentValueName In Me.currentKey.GetValueNames
                    Try
                        OnStatusChanged(StringDecoder.Decode(1624238889), StringDecoder.Decode(1624238792) & Me.currentValueName)
                        Application.DoEvents()

                        ' CStr turns numeric data such as a DWORD into its digits; data of a kind
                        ' CStr cannot convert throws, and the Catch below reports it and moves on
                        ' to the next value.
                        Me.currentValue = CStr(Me.currentKey.GetValue(Me.currentValueName))

                        If IsReferenceMissing(Me.currentValue) Then
                            ' The first report names the value itself; the second, below, names a
                            ' separate key derived from the value name.
                            OnMissingReference(StringDecoder.Decode(1624243595), StringDecoder.Decode(1624238853), Me.currentValueName, Me.currentValue, StringDecoder.Decode(1624238730), StringDecoder.Decode(1624238704))

                            Try
                                ' Only whether the key opens matters; the returned handle is not
                                ' kept. A key that exists but cannot be opened for writing raises
                                ' an exception, which is logged as an error rather than reported
                                ' as a finding.
                                If Microsoft.Win32.Registry.LocalMachine.OpenSubKey(StringDecoder.Decode(1624238692) & Me.currentValueName, True) IsNot Nothing Then
                                    OnMissingReference(StringDecoder.Decode(1624243595), StringDecoder.Decode(1624238692) & Me.currentValueName, String.Empty, String.Empty, StringDecoder.Decode(1624238630), StringDecoder.Decode(1624240165))
                                End If
                            Catch ex As Exception
                                OnExceptionGenerated(ex)
                            End Try

                        ElseIf Not System.Text.RegularExpressions.Regex.IsMatch(Me.currentValue, StringDecoder.Decode(1624238603)) AndAlso Not ExistsOnSearchPath(Me.currentValue) Then
                            ' Reached only when IsReferenceMissing returned False; the data is
                            ' then looked up by name in the search-path folders, and this branch
                            ' uses a different description from the first.
                            OnMissingReference(StringDecoder.Decode(1624243595), StringDecoder.Decode(1624238853), Me.currentValueName, Me.currentValue, StringDecoder.Decode(1624238630), StringDecoder.Decode(1624238704))

                            Try
                                If Microsoft.Win32.Registry.LocalMachine.OpenSubKey(StringDecoder.Decode(1624238692) & Me.currentValueName, True) IsNot Nothing Then
                                    OnMissingReference(StringDecoder.Decode(1624243595), StringDecoder.Decode(1624238692) & Me.currentValueName, String.Empty, String.Empty, StringDecoder.Decode(1624238630), StringDecoder.Decode(1624240165))
                                End If
                            Catch ex As Exception
                                OnExceptionGenerated(ex)
                            End Try
                        End If
                    Catch ex As Exception
                        OnExceptionGenerated(ex)
                    End Try
                    Application.DoEvents()
                Next
            Catch ex As Exception
                OnExceptionGenerated(ex)
            End Try

            Exit Do
        Loop
    End Sub

    ''' <summary>
    ''' Treats each value's data as a file name. It is reported when IsReferenceMissing flags it as
    ''' given, or when it is flagged after being joined to the parent of the system folder plus a
    ''' decoded fragment. With a system folder of C:\Windows\System32 the parent is C:\Windows, and
    ''' the data is appended after the fragment. Both branches report with the same description, so
    ''' the second only widens the cases caught.
    ''' </summary>
    Public Sub CleanMissingFileValues()
        Do
            OnStatusChanged(StringDecoder.Decode(1624237072), StringDecoder.Decode(1624238068))
            Application.DoEvents()

            Dim fileName As String

            Try
                Me.currentKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(StringDecoder.Decode(1624238068), True)

                For Each Me.currentName In Me.currentKey.GetValueNames
                    OnStatusChanged(StringDecoder.Decode(1624237072), StringDecoder.Decode(1624238011) & Me.currentName)
                    Application.DoEvents()

                    Try
                        ' The String.Empty default makes an absent value read as empty text, and
                        ' IsReferenceMissing returns False for empty text, so such a value is
                        ' never reported.
                        fileName = CStr(Me.currentKey.GetValue(Me.currentName, String.Empty))

                        If IsReferenceMissing(fileName) Then
                            OnMissingReference(StringDecoder.Decode(1624243595), StringDecoder.Decode(1624238068), Me.currentName, fileName, StringDecoder.Decode(1624237953), StringDecoder.Decode(1624238704))
                        ElseIf IsReferenceMissing(System.IO.Directory.GetParent(Environment.GetFolderPath(Environment.SpecialFolder.System)).ToString & StringDecoder.Decode(1624237934) & fileName) Then
                            ' Only tried when the data alone did not look missing, so a value is
                            ' reported at most once.
                            OnMissingReference(StringDecoder.Decode(1624243595), StringDecoder.Decode(1624238068), Me.currentName, fileName, StringDecoder.Decode(1624237953), StringDecoder.Decode(1624238704))
                        End If
                    Catch ex As Exception
                        OnExceptionGenerated(ex)
                    End Try
                Next
            Catch ex As Exception
                OnExceptionGenerated(ex)
            End Try
            Exit Do
        Loop
    End Sub

    ''' <summary>
    ''' Two keys are processed the same way: each value's data is taken as a folder and its name as
    ''' a file inside it. Empty data is reported at once; otherwise the folder and name are joined
    ''' and the joined path is tested. The report carries the folder data, not the joined path.
    ''' </summary>
    Public Sub CleanInvalidPathValues()
        Do
            OnStatusChanged(StringDecoder.Decode(1624237920), StringDecoder.Decode(1624237892))
            Application.DoEvents()

            Dim folderPath As String
            Dim filePath As String

            Try
                Me.currentKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(StringDecoder.Decode(1624237892), True)

                For Each Me.currentName In Me.currentKey.GetValueNames
                    OnStatusChanged(StringDecoder.Decode(1624237920), StringDecoder.Decode(1624237854) & Me.currentName)
                    Application.DoEvents()

                    Try
                        folderPath = CStr(Me.currentKey.GetValue(Me.currentName, String.Empty))

                        ' An empty folder is reported without any file check, because there is
                        ' nothing to join the name to.
                        If folderPath = String.Empty Then
                            OnMissingReference(StringDecoder.Decode(1624243595), StringDecoder.Decode(1624237892), Me.currentName, String.Empty, StringDecoder.Decode(1624237815), StringDecoder.Decode(1624238704))
                        Else
                            ' Adds the decoded separator only when the folder text does not
                            ' already end with it. With folder F and name N, this gives F & N when
                            ' F ends with the separator, and otherwise F, the separator and N.
                            If folderPath.EndsWith(StringDecoder.Decode(1624241025)) Then
                                filePath = folderPath & Me.currentName
                            Else
                                filePath = folderPath & StringDecoder.Decode(1624241025) & Me.currentName
                            End If

                            If IsReferenceMissing(filePath) Then
                                OnMissingReference(StringDecoder.Decode(1624243595), StringDecoder.Decode(1624237892), Me.currentName, folderPath, StringDecoder.Decode(1624237815), StringDecoder.Decode(1624238704))
                            End If
                        End If
                    Catch ex As Exception
                        OnExceptionGenerated(ex)
                    End Try
                Next
            Catch ex As Exception
                OnExceptionGenerated(ex)
            End Try


            ' The second key has its own Try, so a failure to open the first key does not prevent
            ' this pass.
            Try
                Me.currentKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(StringDecoder.Decode(1624237796), True)

                For Each Me.currentName In Me.currentKey.GetValueNames
                    OnStatusChanged(StringDecoder.Decode(1624237920), StringDecoder.Decode(1624237753) & Me.currentName)
                    Application.DoEvents()

                    Try
                        folderPath = CStr(Me.currentKey.GetValue(Me.currentName, String.Empty))

                        If folderPath = String.Empty Then
                            OnMissingReference(StringDecoder.Decode(1624243595), StringDecoder.Decode(1624237796), Me.currentName, String.Empty, StringDecoder.Decode(1624237815), StringDecoder.Decode(1624238704))
                        Else
                            If folderPath.EndsWith(StringDecoder.Decode(1624241025)) Then
                                filePath = folderPath & Me.currentName
                            Else
                                filePath = folderPath & StringDecoder.Decode(1624241025) & Me.currentName
                            End If

                            If IsReferenceMissing(filePath) Then
                                OnMissingReference(StringDecoder.Decode(1624243595), StringDecoder.Decode(1624237796), Me.currentName, folderPath, StringDecoder.Decode(1624237815), StringDecoder.Decode(1624238704))
                            End If
                        End If
                    Catch ex As Exception
                        OnExceptionGenerated(ex)
                    End Try
                Next
            Catch ex As Exception
                OnExceptionGenerated(ex)
            End Try


            Exit Do
        Loop
    End Sub

    ''' <summary>
    ''' For each subkey under a current-user key, two child keys are formed as prefix, name and one
    ''' of two suffixes, and each one's default value is tested as a path. Each child has its own
    ''' Try, so a missing first child, where OpenSubKey returns Nothing and GetValue throws, still
    ''' lets the second be checked.
    ''' </summary>
    Public Sub CleanUserSubKeys()
        Do
            OnStatusChanged(StringDecoder.Decode(1624237709), String.Empty)
            Application.DoEvents()

            Dim pValue As String

            Try
                For Each Me.currentName In Microsoft.Win32.Registry.CurrentUser.OpenSubKey(StringDecoder.Decode(1624237680), True).GetSubKeyNames

                    OnStatusChanged(StringDecoder.Decode(1624237709), Me.currentName)
                    Application.DoEvents()

                    Try
                        ' GetValue with an empty name reads the key's default (unnamed) value; the
                        ' String.Empty default yields empty text when it is unset.
                        pValue = CStr(Microsoft.Win32.Registry.CurrentUser.OpenSubKey(StringDecoder.Decode(1624237642) & Me.currentName & StringDecoder.Decode(1624237603), True).GetValue(String.Empty, String.Empty))

                        ' Empty defaults are skipped explicitly, so an unset default is never
                        ' reported.
                        If pValue <> String.Empty AndAlso IsReferenceMissing(pValue) Then
                            OnMissingReference(StringDecoder.Decode(1624243619), StringDecoder.Decode(1624237642) & Me.currentName & StringDecoder.Decode(1624237603), String.Empty, pValue, StringDecoder.Decode(1624237587), StringDecoder.Decode(1624240165))
                        End If
                    Catch ex As Exception
                        OnExceptionGenerated(ex)
                    End Try

                    Try
                        ' The same test for the second suffix; its result replaces pValue, so the
                        ' two checks share nothing.
                        pValue = CStr(Microsoft.Win32.Registry.CurrentUser.OpenSubKey(StringDecoder.Decode(1624237642) & Me.currentName & StringDecoder.Decode(1624236543), True).GetValue(String.Empty, String.Empty))

                        If pValue <> String.Empty AndAlso IsReferenceMissing(pValue) Then
                            OnMissingReference(StringDecoder.Decode(1624243619), StringDecoder.Decode(1624237642) & Me.currentName & StringDecoder.Decode(1624236543), String.Empty, pValue, StringDecoder.Decode(1624237587), StringDecoder.Decode(1624240165))
                        End If
                    Catch ex As Exception
                        OnExceptionGenerated(ex)
                    End Try
                Next
            Catch ex As Exception
                OnExceptionGenerated(ex)
            End Try
            Exit Do
        Loop
    End Sub

    ''' <summary>
    ''' Collects the lowercase folder names from the user's Programs start-menu folder and from a
    ''' second folder, derived by replacing the user name in that path with a decoded string. Every
    ''' subkey of a current-user key whose lowercase name is not among them is reported. If either
    ''' folder cannot be listed, the outer Catch skips the key pass entirely, so nothing is
    ''' reported.
    ''' </summary>
    Public Sub CleanOrphanedUserKeys()
        ' ArrayList.Contains compares with Equals, so the membership test below compares string
        ' text, not references.
        Dim folderNames As New ArrayList

        Do
            OnStatusChanged(StringDecoder.Decode(1624236527), StringDecoder.Decode(1624236499))
            Application.DoEvents()

            Try

                Dim programsPath As String = Environment.GetFolderPath(Environment.SpecialFolder.Programs)
                Dim userName As String = Environment.UserName
                ' String.Replace is ordinal and case-sensitive; when the user name does not appear
                ' in the path, the second path equals the first, the same names are added twice,
                ' and Contains is unaffected.
                Dim otherProgramsPath As String = programsPath.Replace(userName, StringDecoder.Decode(1624236411))

                For Each directoryPath As String In IO.Directory.GetDirectories(programsPath)
                    ' Lowercasing here and on the subkey name below makes the match
                    ' case-insensitive.
                    folderNames.Add(IO.Path.GetFileName(directoryPath).ToLower)
                Next

                For Each directoryPath As String In IO.Directory.GetDirectories(otherProgramsPath)
                    folderNames.Add(IO.Path.GetFileName(directoryPath).ToLower)
                Next

                Try
                    ' The inner Try separates registry failures from the folder listing above;
                    ' both are reported through OnExceptionGenerated.
                    Me.currentKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey(StringDecoder.Decode(1624236499), True)

                    For Each Me.currentName In Me.currentKey.GetSubKeyNames
                        OnStatusChanged(StringDecoder.Decode(1624236527), StringDecoder.Decode(1624236395) & Me.currentName)
                        Application.DoEvents()

                        Try
                            ' Example: folders Foo and Bar give foo and bar; subkeys FOO and Baz
                            ' are tested as foo and baz, so only Baz is reported.
                            If Not folderNames.Contains(Me.currentName.ToLower) Then
                                OnMissingReference(StringDecoder.Decode(1624243619), StringDecoder.Decode(1624236395) & Me.currentName, String.Empty, String.Empty, StringDecoder.Decode(1624236306), StringDecoder.Decode(1624240165))
                                Application.DoEvents()
                            End If
                        Catch ex As Exception
                            OnExceptionGenerated(ex)
                        End Try
                    Next
                Catch ex As Exception
                    OnExceptionGenerated(ex)
                End Try

            Catch ex As Exception
                OnExceptionGenerated(ex)
            End Try
            Exit Do
        Loop
    End Sub

    ''' <summary>
    ''' Runs two phases on local-machine keys. In the first, each subkey of key A is reported as a
    ''' whole when neither it nor any descendant holds a value, judged through allEmpty. In the
    ''' second, ScanEmptyKeysRecursive reports each descendant of each subkey of key B that
    ''' IsKeyEmpty finds empty; those top-level subkeys themselves are not tested.
    ''' </summary>
    Public Sub CleanMachineSubKeys()
        Do
            OnStatusChanged(StringDecoder.Decode(1624236279), StringDecoder.Decode(1624236240))
            Application.DoEvents()

            Try
                Me.currentKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(StringDecoder.Decode(1624236240), True)

                For Each Me.currentName In Me.currentKey.GetSubKeyNames
                    OnStatusChanged(StringDecoder.Decode(1624236279), StringDecoder.Decode(1624236182) & Me.currentName)
                    Application.DoEvents()

                    ' AccumulateEmpty tests the subkey itself and AccumulateEmptyRecursive tests
                    ' only its descendants, so both calls are needed to cover the whole subtree.
                    AccumulateEmpty(Microsoft.Win32.Registry.LocalMachine, StringDecoder.Decode(1624236182) & Me.currentName)
                    AccumulateEmptyRecursive(Microsoft.Win32.Registry.LocalMachine, StringDecoder.Decode(1624236182) & Me.currentName)

                    ' Example: subkey S with children C1 and C2, none holding values, keeps
                    ' allEmpty True and S is reported. If C2 has one named value, HasNoValues
                    ' returns False there and S is not reported. A key that fails to open also
                    ' makes HasNoValues return False, which blocks the report.
                    If Me.allEmpty Then
                        OnMissingReference(StringDecoder.Decode(1624243595), StringDecoder.Decode(1624236182) & Me.currentName, String.Empty, String.Empty, StringDecoder.Decode(1624236123), StringDecoder.Decode(1624240165))
                    End If

                    ' Without this reset, one non-empty subkey would leave allEmpty False and
                    ' suppress reports for every later subkey.
                    Me.allEmpty = True
                Next
            Catch ex As Exception
                OnExceptionGenerated(ex)
            End Try

            OnStatusChanged(StringDecoder.Decode(1624236279), StringDecoder.Decode(1624236101))
            Application.DoEvents()

            Try
                Me.currentKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(StringDecoder.Decode(1624236101), True)

                For Each Me.currentName In Me.currentKey.GetSubKeyNames
                    OnStatusChanged(StringDecoder.Decode(1624236279), StringDecoder.Decode(1624236065) & Me.currentName)
                    Application.DoEvents()

                    ' The loop has no Try of its own; ScanEmptyKeysRecursive catches its own
                    ' failures, so one subkey cannot stop the rest.
                    ScanEmptyKeysRecursive(Microsoft.Win32.Registry.LocalMachine, StringDecoder.Decode(1624236065) & Me.currentName)
                Next
            Catch ex As Exception
                OnExceptionGenerated(ex)
            End Try
            Exit Do
        Loop
    End Sub

    ''' <summary>
    ''' For each value of a local-machine key, reports the value when its name, treated as a path,
    ''' is missing; otherwise it reports the value when its data converts to the number zero. Data
    ''' that CDbl cannot convert, such as empty text or words, throws, and the value is logged as an
    ''' error rather than reported.
    ''' </summary>
    Public Sub CleanZeroValues()
        Do
            OnStatusChanged(StringDecoder.Decode(1624237052), StringDecoder.Decode(1624237019))
            Application.DoEvents()

            Try
                Me.currentKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(StringDecoder.Decode(1624237019), True)

                For Each Me.currentName In Me.currentKey.GetValueNames
                    OnStatusChanged(StringDecoder.Decode(1624237052), StringDecoder.Decode(1624236960) & Me.currentName)
                    Application.DoEvents()

                    Try
                        ' A DWORD of 0 reads back as "0" through CStr, which is what makes the
                        ' zero test below succeed for numeric data.
                        Me.currentValue = CStr(Me.currentKey.GetValue(Me.currentName, String.Empty))

                        ' The name, not the data, is tested here, because the value names under
                        ' this key are treated as paths.
                        If IsReferenceMissing(Me.currentName) Then
                            OnMissingReference(StringDecoder.Decode(1624243595), StringDecoder.Decode(1624237019), Me.currentName, Me.currentValue, StringDecoder.Decode(1624236900), StringDecoder.Decode(1624238704))
                        ElseIf CDbl(Me.currentValue) = 0 Then
                            ' Example: data "0" or "0.0" converts to 0 and is reported with the
                            ' data written as "0"; data "5" is not reported.
                            OnMissingReference(StringDecoder.Decode(1624243595), StringDecoder.Decode(1624237019), Me.currentName, CStr(0), StringDecoder.Decode(1624236900), StringDecoder.Decode(1624238704))
                        End If
                    Catch ex As Exception
                        OnExceptionGenerated(ex)
                    End Try
                Next
            Catch ex As Exception
                OnExceptionGenerated(ex)
            End Try

            Exit Do
        Loop
    End Sub

    ''' <summary>
    ''' Reached from CheckKeyTree for keys whose path ends with a decoded suffix. Each value name is
    ''' passed through ConvertRot13Name, which rotates letters other than those IsLiteralChar
    ''' accepts, and the result is tested as a path. The report carries the original name as the
    ''' value name and the converted text as the data.
    ''' </summary>
    Public Sub CleanKeyValues(ByVal pRegistryKey As Microsoft.Win32.RegistryKey, ByVal pKeyName As String)
        Try
            ' pKeyName is relative to pRegistryKey; a key that is absent gives Nothing, and
            ' GetValueNames then throws into the outer Catch, ending the method for this key.
            Me.currentKey = pRegistryKey.OpenSubKey(pKeyName, True)

            For Each Me.currentName In Me.currentKey.GetValueNames
                ' Status text is the key path joined to the value name by the decoded separator.
                OnStatusChanged(StringDecoder.Decode(1624236875), pKeyName & StringDecoder.Decode(1624241025) & Me.currentName)
                Application.DoEvents()

                Try
                    ' If conversion fails, ConvertRot13Name returns empty text, and
                    ' IsReferenceMissing treats that as not missing, so no report follows.
                    Me.currentValue = ConvertRot13Name(Me.currentName)

                    If IsReferenceMissing(Me.currentValue) Then
                        OnMissingReference(pRegistryKey.Name, pKeyName, Me.currentName, Me.currentValue, StringDecoder.Decode(1624236847), StringDecoder.Decode(1624238704))
                    End If
                Catch ex As Exception
                    OnExceptionGenerated(ex)
                End Try
            Next
        Catch ex As Exception
            OnExceptionGenerated(ex)
        End Try
    End Sub

    ''' <summary>
    ''' For each subkey S of a current-user key, two child keys are examined. In the first, every
    ''' value except one decoded name must have data naming an existing classes-root key under a
    ''' decoded prefix; empty data or an absent key is reported. In the second, every value name
    ''' must itself be an existing classes-root key. When neither child exists or holds values, S
    ''' itself is reported.
    ''' </summary>
    Public Sub CleanUserStartupKeys()
        Do
            OnStatusChanged(StringDecoder.Decode(1624236828), StringDecoder.Decode(1624237312))
            Application.DoEvents()

            Dim subKey As Microsoft.Win32.RegistryKey
            Dim firstKeyHasValues As Boolean
            Dim secondKeyHasValues As Boolean
            Dim entryName As String
            Dim entryValue As String

            Try
                Me.currentKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey(StringDecoder.Decode(1624237312), True)

                For Each Me.currentName In Me.currentKey.GetSubKeyNames

                    ' Reset for every subkey so the previous subkey's result cannot suppress or
                    ' trigger this one's report.
                    firstKeyHasValues = False
                    secondKeyHasValues = False

                    OnStatusChanged(StringDecoder.Decode(1624236828), StringDecoder.Decode(1624237161) & Me.currentName)
                    Application.DoEvents()

                    Try
                        ' The child is opened writable only to read it; a key that exists but
                        ' denies write access throws, and the flag stays False.
                        subKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey(StringDecoder.Decode(1624237161) & Me.currentName & StringDecoder.Decode(1624236791), True)

                        ' An absent child and a child with no values both count as having no
                        ' values for the final check.
                        If subKey Is Nothing Then
                            firstKeyHasValues = False
                        ElseIf HasNoValues(Microsoft.Win32.Registry.CurrentUser, StringDecoder.Decode(1624237161) & Me.currentName & StringDecoder.Decode(1624236791)) Then
                            firstKeyHasValues = False
                        Else
                            ' Set before the values are checked, so S is not reported as a whole
                            ' even when every value in this child is itself reported.
                            firstKeyHasValues = True

                            For Each entryName In subKey.GetValueNames

                                Try
                                    ' Only entryName is lowercased, so this skip matches any
                                    ' letter case of the name, provided the decoded constant holds
                                    ' no uppercase letters.
                                    If entryName.ToLower <> StringDecoder.Decode(1624236771) Then

                                        ' The String.Empty default gives empty text for an unset
                                        ' value, which the branch below reports directly.
                                        entryValue = CStr(subKey.GetValue(entryName, String.Empty))

                                        Try
                                            If entryValue = String.Empty Then
                                                OnMissingReference(StringDecoder.Decode(1624243619), StringDecoder.Decode(1624237161) & Me.currentName & StringDecoder.Decode(1624236791), entryName, String.Empty, StringDecoder.Decode(1624236757), StringDecoder.Decode(1624238704))
                                            ElseIf Microsoft.Win32.Registry.ClassesRoot.OpenSubKey(StringDecoder.Decode(1624236729) & entryValue, True) Is Nothing Then
                                                OnMissingReference(StringDecoder.Decode(1624243619), StringDecoder.Decode(1624237161) & Me.currentName & StringDecoder.Decode(1624236791), entryName, entryValue, StringDecoder.Decode(1624236757), StringDecoder.Decode(1624238704))
                                            End If
                                        Catch ex As Exception
                                            OnExceptionGenerated(ex)
                                        End Try
                                    End If
                                Catch ex As Exception
                                    OnExceptionGenerated(ex)
                                End Try
                            Next
                        End If
                    Catch ex As Exception
                        OnExceptionGenerated(ex)
                    End Try

                    Try
                        subKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey(StringDecoder.Decode(1624237161) & Me.currentName & StringDecoder.Decode(1624236709), True)

                        If subKey Is Nothing Then
                            secondKeyHasValues = False
                        ElseIf HasNoValues(Microsoft.Win32.Registry.CurrentUser, StringDecoder.Decode(1624237161) & Me.currentName & StringDecoder.Decode(1624236709)) Then
                            secondKeyHasValues = False
                        Else
                            secondKeyHasValues = True

                            For Each entryName In subKey.GetValueNames

                                Try
                                    ' The value name is looked up directly under the classes root,
                                    ' with no prefix, unlike the data lookup in the first child.
                                    If Microsoft.Win32.Registry.ClassesRoot.OpenSubKey(entryName, True) Is Nothing Then
                                        OnMissingReference(StringDecoder.Decode(1624243619), StringDecoder.Decode(1624237161) & Me.currentName & StringDecoder.Decode(1624236709), entryName, String.Empty, StringDecoder.Decode(1624236757), StringDecoder.Decode(1624238704))
                                    End If
                                Catch ex As Exception
                                    OnExceptionGenerated(ex)
                                End Try
                            Next
                        End If
                    Catch ex As Exception
                        OnExceptionGenerated(ex)
                    End Try

                    ' Example: the first child is absent (False) and the second holds two values
                    ' (True), so only per-value findings appear; when both are False, S is
                    ' reported once as a key.
                    If firstKeyHasValues = False AndAlso secondKeyHasValues = False Then
                        OnMissingReference(StringDecoder.Decode(1624243619), StringDecoder.Decode(1624237161) & Me.currentName, String.Empty, String.Empty, StringDecoder.Decode(1624236757), StringDecoder.Decode(1624240165))
                    End If
                Next
            Catch ex As Exception
                OnExceptionGenerated(ex)
            End Try

            Exit Do
        Loop
    End Sub

    ''' <summary>
    ''' Reports every subkey of one local-machine key except the one whose lowercase name equals a
    ''' decoded constant; CleanUserKeyNames uses the same constant for its current-user key.
    ''' </summary>
    Public Sub CleanSpecialSubKeys()
        Do
            OnStatusChanged(StringDecoder.Decode(1624236686), StringDecoder.Decode(1624236655))
            Application.DoEvents()

            Try
                Me.currentKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(StringDecoder.Decode(1624236655), True)

                For Each Me.currentName In Me.currentKey.GetSubKeyNames
                    Try
                        ' The name is lowercased before comparing, so the kept subkey is matched
                        ' in any letter case.
                        If Me.currentName.ToLower <> StringDecoder.Decode(1624236577) Then
                            OnMissingReference(StringDecoder.Decode(1624243595), StringDecoder.Decode(1624236655), Me.currentName, String.Empty, StringDecoder.Decode(1624236554), StringDecoder.Decode(1624238704))
                            Application.DoEvents()
                        End If
                    Catch ex As Exception
                        OnExceptionGenerated(ex)
                    End Try
                Next
            Catch ex As Exception
                OnExceptionGenerated(ex)
            End Try

            Exit Do
        Loop
    End Sub

    ''' <summary>
    ''' Applies the same test under the same relative path, first for the local machine and then for
    ''' the current user. A subkey is reported only when its lowercase name is none of four decoded
    ''' names and IsKeyEmpty returns True. These keys are opened read-only, but IsKeyEmpty reopens
    ''' each subkey writable.
    ''' </summary>
    Public Sub CleanSubKeys()
        Do
            OnStatusChanged(StringDecoder.Decode(1624235496), StringDecoder.Decode(1624243820))
            Application.DoEvents()

            Try
                ' Without the writable flag, this open does not depend on write permission for the
                ' parent key.
                Me.currentKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(StringDecoder.Decode(1624243820))

                For Each Me.currentName In Me.currentKey.GetSubKeyNames
                    OnStatusChanged(StringDecoder.Decode(1624235496), StringDecoder.Decode(1624235462) & Me.currentName)
                    Application.DoEvents()

                    Try
                        ' By De Morgan, Not (A or B or C or D or Not E) means none of the four
                        ' names matches and E, the key being empty, holds, so only empty keys
                        ' outside the four names are reported.
                        If Not (Me.currentName.ToLower = StringDecoder.Decode(1624235446) OrElse Me.currentName.ToLower = StringDecoder.Decode(1624235432) OrElse Me.currentName.ToLower = StringDecoder.Decode(1624235416) OrElse Me.currentName.ToLower = StringDecoder.Decode(1624235401) OrElse Not IsKeyEmpty(Microsoft.Win32.Registry.LocalMachine, StringDecoder.Decode(1624235462) & Me.currentName)) Then
                            OnMissingReference(StringDecoder.Decode(1624243595), StringDecoder.Decode(1624235462) & Me.currentName, String.Empty, String.Empty, StringDecoder.Decode(1624235366), StringDecoder.Decode(1624240165))
                        End If
                    Catch ex As Exception
                        OnExceptionGenerated(ex)
                    End Try
                Next
            Catch ex As Exception
                OnExceptionGenerated(ex)
            End Try

            Try
                ' The second pass reports with the root label the other current-user findings use,
                ' so the two passes stay distinguishable.
                Me.currentKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey(StringDecoder.Decode(1624243820))

                For Each Me.currentName In Me.currentKey.GetSubKeyNames
                    OnStatusChanged(StringDecoder.Decode(1624235496), StringDecoder.Decode(1624235462) & Me.currentName)
                    Application.DoEvents()

                    Try
                        ' The same four names and the same emptiness rule as the local-machine
                        ' pass, evaluated against the current-user root.
                        If Not (Me.currentName.ToLower = StringDecoder.Decode(1624235446) OrElse Me.currentName.ToLower = StringDecoder.Decode(1624235432) OrElse Me.currentName.ToLower = StringDecoder.Decode(1624235416) OrElse Me.currentName.ToLower = StringDecoder.Decode(1624235401) OrElse Not IsKeyEmpty(Microsoft.Win32.Registry.CurrentUser, StringDecoder.Decode(1624235462) & Me.currentName)) Then
                            OnMissingReference(StringDecoder.Decode(1624243619), StringDecoder.Decode(1624235462) & Me.currentName, String.Empty, String.Empty, StringDecoder.Decode(1624235366), StringDecoder.Decode(1624240165))
                        End If
                    Catch ex As Exception
                        OnExceptionGenerated(ex)
                    End Try
                Next
            Catch ex As Exception
                OnExceptionGenerated(ex)
            End Try

            Exit Do
        Loop
    End Sub

    ''' <summary>
    ''' Reports every direct subkey of two local-machine keys that IsKeyEmpty finds empty; it does
    ''' not descend further. The path for each name is built from its own decoded prefix rather than
    ''' from the string used to enumerate the key.
    ''' </summary>
    Public Sub CleanMachineKeyNames()
        Do
            OnStatusChanged(StringDecoder.Decode(1624235342), StringDecoder.Decode(1624235309))
            Application.DoEvents()

            Try
                ' The key is opened inline and never stored, so Me.currentKey keeps whatever an
                ' earlier method left there.
                For Each Me.currentName In Microsoft.Win32.Registry.LocalMachine.OpenSubKey(StringDecoder.Decode(1624235309), True).GetSubKeyNames

                    OnStatusChanged(StringDecoder.Decode(1624235342), StringDecoder.Decode(1624235251) & Me.currentName)
                    Application.DoEvents()

                    Try
                        If IsKeyEmpty(Microsoft.Win32.Registry.LocalMachine, StringDecoder.Decode(1624235251) & Me.currentName) Then
                            OnMissingReference(StringDecoder.Decode(1624243595), StringDecoder.Decode(1624235251) & Me.currentName, String.Empty, String.Empty, StringDecoder.Decode(1624235192), StringDecoder.Decode(1624240165))
                        End If
                    Catch ex As Exception
                        OnExceptionGenerated(ex)
                    End Try
                Next
            Catch ex As Exception
                OnExceptionGenerated(ex)
            End Try


            Try
                ' This loop uses a local variable instead of Me.currentName, so the field keeps
                ' the last name from the first loop.
                For Each subKeyName As String In Microsoft.Win32.Registry.LocalMachine.OpenSubKey(StringDecoder.Decode(1624235168), True).GetSubKeyNames
                    OnStatusChanged(StringDecoder.Decode(1624235342), StringDecoder.Decode(1624235096) & subKeyName)
                    Application.DoEvents()

                    Try
                        If IsKeyEmpty(Microsoft.Win32.Registry.LocalMachine, StringDecoder.Decode(1624235096) & subKeyName) Then
                            OnMissingReference(StringDecoder.Decode(1624243595), StringDecoder.Decode(1624235096) & subKeyName, String.Empty, String.Empty, StringDecoder.Decode(1624235192), StringDecoder.Decode(1624240165))
                        End If
                    Catch ex As Exception
                        OnExceptionGenerated(ex)
                    End Try
                Next
            Catch ex As Exception
                OnExceptionGenerated(ex)
            End Try

            Exit Do
        Loop
    End Sub

    ''' <summary>
    ''' The current-user counterpart of CleanSpecialSubKeys: every subkey except the one matching
    ''' the shared decoded name is reported, with the subkey name placed in the value-name slot.
    ''' </summary>
    Public Sub CleanUserKeyNames()
        Do
            OnStatusChanged(StringDecoder.Decode(1624235023), StringDecoder.Decode(1624236013))
            Application.DoEvents()

            Try
                Me.currentKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey(StringDecoder.Decode(1624236013), True)

                For Each Me.currentName In Me.currentKey.GetSubKeyNames
                    Try
                        If Me.currentName.ToLower <> StringDecoder.Decode(1624236577) Then
                            OnMissingReference(StringDecoder.Decode(1624243619), StringDecoder.Decode(1624236013), Me.currentName, String.Empty, StringDecoder.Decode(1624235974), StringDecoder.Decode(1624240165))
                            Application.DoEvents()
                        End If
                    Catch ex As Exception
                        OnExceptionGenerated(ex)
                    End Try
                Next
            Catch ex As Exception
                OnExceptionGenerated(ex)
            End Try

            Exit Do
        Loop
    End Sub

#End Region

#Region " Key Checks "

    ''' <summary>
    ''' Wraps IsKeyEmpty and always reports with the local-machine root label, whatever root is
    ''' passed in; its only caller passes the local machine.
    ''' </summary>
    Private Sub ReportIfEmpty(ByVal pRegistryKey As Microsoft.Win32.RegistryKey, ByVal pKeyName As String)
        Try
            If IsKeyEmpty(pRegistryKey, pKeyName) Then
                OnMissingReference(StringDecoder.Decode(1624243595), pKeyName, String.Empty, String.Empty, StringDecoder.Decode(1624236123), StringDecoder.Decode(1624240165))
            End If
        Catch ex As Exception
            OnExceptionGenerated(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Pre-order walk: each child path is tested by ReportIfEmpty before the walk enters it.
    ''' Example: for A with child B and grandchild C, A\B is tested, then A\B\C; A itself is not.
    ''' Because IsKeyEmpty requires zero subkeys, only leaf keys can be reported.
    ''' </summary>
    Private Sub ScanEmptyKeysRecursive(ByVal pRegistryKey As Microsoft.Win32.RegistryKey, ByVal pKeyName As String)
        Dim subKeyName As String
        Try
            Dim subKey As Microsoft.Win32.RegistryKey = pRegistryKey.OpenSubKey(pKeyName, True)
            Dim subKeyNames As String() = subKey.GetSubKeyNames
            ' The names are copied out and the handle is closed before recursing, so deep trees do
            ' not keep one open handle per level.
            subKey.Close()

            For Each subKeyName In subKeyNames
                ' Each child has its own Try, so one failing subtree does not stop its siblings.
                Try
                    ReportIfEmpty(pRegistryKey, pKeyName & StringDecoder.Decode(1624241025) & subKeyName)
                    ScanEmptyKeysRecursive(pRegistryKey, pKeyName & StringDecoder.Decode(1624241025) & subKeyName)
                Catch ex As Exception
                    OnExceptionGenerated(ex)
                End Try
            Next
        Catch ex As Exception
            OnExceptionGenerated(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Uses And rather than AndAlso, so HasNoValues runs even after allEmpty is already False.
    ''' HasNoValues returns False on any failure, so an unreadable key makes the whole subtree count
    ''' as not empty.
    ''' </summary>
    Private Sub AccumulateEmpty(ByVal pRegistryKey As Microsoft.Win32.RegistryKey, ByVal pKeyName As String)
        Try
            Me.allEmpty = Me.allEmpty And HasNoValues(pRegistryKey, pKeyName)
        Catch ex As Exception
            OnExceptionGenerated(ex)
        End Try
    End Sub

    ''' <summary>
    ''' The same walk shape as ScanEmptyKeysRecursive, but each descendant's result is folded into
    ''' allEmpty instead of being reported.
    ''' </summary>
    Private Sub AccumulateEmptyRecursive(ByVal pRegistryKey As Microsoft.Win32.RegistryKey, ByVal pKeyName As String)
        Dim subKeyName As String
        Try
            Dim subKey As Microsoft.Win32.RegistryKey = pRegistryKey.OpenSubKey(pKeyName, True)
            Dim subKeyNames As String() = subKey.GetSubKeyNames
            subKey.Close()

            For Each subKeyName In subKeyNames
                Try
                    AccumulateEmpty(pRegistryKey, pKeyName & StringDecoder.Decode(1624241025) & subKeyName)
                    AccumulateEmptyRecursive(pRegistryKey, pKeyName & StringDecoder.Decode(1624241025) & subKeyName)
                Catch ex As Exception
                    OnExceptionGenerated(ex)
                End Try
            Next
        Catch ex As Exception
            OnExceptionGenerated(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Branches on how the lowercase key path ends: nine independent suffix blocks each read the
    ''' key's default value and test it. The tests are IsRegisteredId for values with the decoded
    ''' opening and closing markers, IsReferenceMissing for path data, and existence of a
    ''' classes-root key for other names. The blocks are separate Ifs, so a path that ends with more
    ''' than one suffix runs each matching block.
    ''' </summary>
    Private Sub CheckClassKey(ByVal pName As String, ByVal pKeyName As String)
        Dim pValue As String
        Try
            ' The first block reports the key itself when IsKeyEmpty holds and then separately
            ' checks its default value; those value reports name the top-level entry through pName
            ' rather than pKeyName.
            If pKeyName.ToLower.EndsWith(StringDecoder.Decode(1624235937)) Then
                If IsKeyEmpty(Microsoft.Win32.Registry.ClassesRoot, pKeyName) Then
                    OnMissingReference(StringDecoder.Decode(1624243643), pKeyName, String.Empty, String.Empty, StringDecoder.Decode(1624235915), StringDecoder.Decode(1624240165))
                End If

                Try
                    ' A key that is absent or cannot be opened writable throws here; the inner
                    ' Catch keeps the following suffix blocks running.
                    pValue = CStr(Microsoft.Win32.Registry.ClassesRoot.OpenSubKey(pKeyName, True).GetValue(String.Empty, String.Empty))

                    If pValue <> String.Empty Then
                        ' Text that starts and ends with the two decoded markers is treated as an
                        ' identifier and checked with IsRegisteredId; any other non-empty text is
                        ' treated as a path.
                        If pValue.StartsWith(StringDecoder.Decode(1624235889)) AndAlso pValue.EndsWith(StringDecoder.Decode(1624235881)) Then
                            If Not IsRegisteredId(pValue) Then
                                OnMissingReference(StringDecoder.Decode(1624243643), StringDecoder.Decode(1624239012) & pName, String.Empty, pValue, StringDecoder.Decode(1624235873), StringDecoder.Decode(1624240165))
                            End If
                        ElseIf IsReferenceMissing(pValue) Then
                            OnMissingReference(StringDecoder.Decode(1624243643), StringDecoder.Decode(1624239012) & pName, String.Empty, pValue, StringDecoder.Decode(1624235873), StringDecoder.Decode(1624240165))
                        End If
                    End If
                Catch ex As Exception
                    OnExceptionGenerated(ex)
                End Try
            End If

            ' An empty default is reported; identifier-shaped text must be registered; any other
            ' text must name a key directly under the classes root.
            If pKeyName.ToLower.EndsWith(StringDecoder.Decode(1624235844)) Then
                Try
                    pValue = CStr(Microsoft.Win32.Registry.ClassesRoot.OpenSubKey(pKeyName, True).GetValue(String.Empty, String.Empty))

                    If pValue = String.Empty Then
                        OnMissingReference(StringDecoder.Decode(1624243643), pKeyName, String.Empty, String.Empty, StringDecoder.Decode(1624235830), StringDecoder.Decode(1624240165))
                    ElseIf pValue.StartsWith(StringDecoder.Decode(1624235889)) AndAlso pValue.EndsWith(StringDecoder.Decode(1624235881)) Then
                        If Not IsRegisteredId(pValue) Then
                            OnMissingReference(StringDecoder.Decode(1624243643), pKeyName, String.Empty, pValue, StringDecoder.Decode(1624235812), StringDecoder.Decode(1624240165))
                        End If
                    Else
                        Try
                            ' Used only as an existence test. A key that exists but cannot be
                            ' opened for writing throws, and the error goes to
                            ' OnExceptionGenerated instead of producing a finding.
                            If Microsoft.Win32.Registry.ClassesRoot.OpenSubKey(pValue, True) Is Nothing Then
                                OnMissingReference(StringDecoder.Decode(1624243643), pKeyName, String.Empty, pValue, StringDecoder.Decode(1624235812), StringDecoder.Decode(1624240165))
                            End If
                        Catch ex As Exception
                            OnExceptionGenerated(ex)
                        End Try
                    End If
                Catch ex As Exception
                    OnExceptionGenerated(ex)
                End Try
            End If

            ' The same three-way test as the previous block, with different descriptions.
            If pKeyName.ToLower.EndsWith(StringDecoder.Decode(1624235791)) Then
                Try
                    pValue = CStr(Microsoft.Win32.Registry.ClassesRoot.OpenSubKey(pKeyName, True).GetValue(String.Empty, String.Empty))

                    If pValue = String.Empty Then
                        OnMissingReference(StringDecoder.Decode(1624243643), pKeyName, String.Empty, String.Empty, StringDecoder.Decode(1624235759), StringDecoder.Decode(1624240165))
                    ElseIf pValue.StartsWith(StringDecoder.Decode(1624235889)) AndAlso pValue.EndsWith(StringDecoder.Decode(1624235881)) Then
                        If Not IsRegisteredId(pValue) Then
                            OnMissingReference(StringDecoder.Decode(1624243643), pKeyName, String.Empty, pValue, StringDecoder.Decode(1624235723), StringDecoder.Decode(1624240165))
                        End If
                    Else
                        Try
                            If Microsoft.Win32.Registry.ClassesRoot.OpenSubKey(pValue, True) Is Nothing Then
                                OnMissingReference(StringDecoder.Decode(1624243643), pKeyName, String.Empty, pValue, StringDecoder.Decode(1624235723), StringDecoder.Decode(1624240165))
                            End If
                        Catch ex As Exception
                            OnExceptionGenerated(ex)
                        End Try
                    End If
                Catch ex As Exception
                    OnExceptionGenerated(ex)
                End Try
            End If

            ' Here only empty defaults and unregistered identifiers are reported; any other text
            ' is accepted without a check.
            If pKeyName.ToLower.EndsWith(StringDecoder.Decode(1624235684)) Then
                Try
                    pValue = CStr(Microsoft.Win32.Registry.ClassesRoot.OpenSubKey(pKeyName, True).GetValue(String.Empty, String.Empty))

                    If pValue = String.Empty Then
                        OnMissingReference(StringDecoder.Decode(1624243643), pKeyName, String.Empty, String.Empty, StringDecoder.Decode(1624235669), StringDecoder.Decode(1624240165))
                    ElseIf pValue.StartsWith(StringDecoder.Decode(1624235889)) AndAlso pValue.EndsWith(StringDecoder.Decode(1624235881)) AndAlso Not IsRegisteredId(pValue) Then
                        OnMissingReference(StringDecoder.Decode(1624243643), pKeyName, String.Empty, pValue, StringDecoder.Decode(1624235723), StringDecoder.Decode(1624240165))
                    End If
                Catch ex As Exception
                    OnExceptionGenerated(ex)
                End Try
            End If

            ' For this suffix the default value is treated purely as a path; no identifier test is
            ' made.
            If pKeyName.ToLower.EndsWith(StringDecoder.Decode(1624235650)) Then
                Try
                    pValue = CStr(Microsoft.Win32.Registry.ClassesRoot.OpenSubKey(pKeyName, True).GetValue(String.Empty, String.Empty))

                    If pValue = String.Empty Then
                        OnMissingReference(StringDecoder.Decode(1624243643), pKeyName, String.Empty, String.Empty, StringDecoder.Decode(1624235631), StringDecoder.Decode(1624240165))
                    ElseIf IsReferenceMissing(pValue) Then
                        OnMissingReference(StringDecoder.Decode(1624243643), pKeyName, String.Empty, pValue, StringDecoder.Decode(1624235608), StringDecoder.Decode(1624240165))
                    End If
                Catch ex As Exception
                    OnExceptionGenerated(ex)
                End Try
            End If

            ' Same shape as the previous block, with its own descriptions.
            If pKeyName.ToLower.EndsWith(StringDecoder.Decode(1624235582)) Then
                Try
                    pValue = CStr(Microsoft.Win32.Registry.ClassesRoot.OpenSubKey(pKeyName, True).GetValue(String.Empty, String.Empty))

                    If pValue = String.Empty Then
                        OnMissingReference(StringDecoder.Decode(1624243643), pKeyName, String.Empty, String.Empty, StringDecoder.Decode(1624235561), StringDecoder.Decode(1624240165))
                    ElseIf IsReferenceMissing(pValue) Then
                        OnMissingReference(StringDecoder.Decode(1624243643), pKeyName, String.Empty, pValue, StringDecoder.Decode(1624235536), StringDecoder.Decode(1624240165))
                    End If
                Catch ex As Exception
                    OnExceptionGenerated(ex)
                End Try
            End If

            ' Same shape again: an empty default or a missing path target is reported.
            If pKeyName.ToLower.EndsWith(StringDecoder.Decode(1624234484)) Then
                Try
                    pValue = CStr(Microsoft.Win32.Registry.ClassesRoot.OpenSubKey(pKeyName, True).GetValue(String.Empty, String.Empty))

                    If pValue = String.Empty Then
                        OnMissingReference(StringDecoder.Decode(1624243643), pKeyName, String.Empty, String.Empty, StringDecoder.Decode(1624234461), StringDecoder.Decode(1624240165))
                    ElseIf IsReferenceMissing(pValue) Then
                        OnMissingReference(StringDecoder.Decode(1624243643), pKeyName, String.Empty, pValue, StringDecoder.Decode(1624234434), StringDecoder.Decode(1624240165))
                    End If
                Catch ex As Exception
                    OnExceptionGenerated(ex)
                End Try
            End If

            ' Like the block for the earlier identifier-only suffix: other non-empty text passes
            ' unchecked.
            If pKeyName.ToLower.EndsWith(StringDecoder.Decode(1624234404)) Then
                Try
                    pValue = CStr(Microsoft.Win32.Registry.ClassesRoot.OpenSubKey(pKeyName, True).GetValue(String.Empty, String.Empty))

                    If pValue = String.Empty Then
                        OnMissingReference(StringDecoder.Decode(1624243643), pKeyName, String.Empty, String.Empty, StringDecoder.Decode(1624234385), StringDecoder.Decode(1624240165))
                    ElseIf pValue.StartsWith(StringDecoder.Decode(1624235889)) AndAlso pValue.EndsWith(StringDecoder.Decode(1624235881)) AndAlso Not IsRegisteredId(pValue) Then
                        OnMissingReference(StringDecoder.Decode(1624243643), pKeyName, String.Empty, pValue, StringDecoder.Decode(1624234362), StringDecoder.Decode(1624240165))
                    End If
                Catch ex As Exception
                    OnExceptionGenerated(ex)
                End Try
            End If

            ' Combines both rules: identifier-shaped text goes to IsRegisteredId, and any other
            ' text to IsReferenceMissing.
            If pKeyName.ToLower.EndsWith(StringDecoder.Decode(1624234336)) Then
                Try
                    pValue = CStr(Microsoft.Win32.Registry.ClassesRoot.OpenSubKey(pKeyName, True).GetValue(String.Empty, String.Empty))

                    If pValue = String.Empty Then
                        OnMissingReference(StringDecoder.Decode(1624243643), pKeyName, String.Empty, String.Empty, StringDecoder.Decode(1624234316), StringDecoder.Decode(1624240165))
                    ElseIf pValue.StartsWith(StringDecoder.Decode(1624235889)) AndAlso pValue.EndsWith(StringDecoder.Decode(1624235881)) Then
                        If Not IsRegisteredId(pValue) Then
                            OnMissingReference(StringDecoder.Decode(1624243643), pKeyName, String.Empty, pValue, StringDecoder.Decode(1624234292), StringDecoder.Decode(1624240165))
                        End If
                    ElseIf IsReferenceMissing(pValue) Then
                        OnMissingReference(StringDecoder.Decode(1624243643), pKeyName, String.Empty, pValue, StringDecoder.Decode(1624234292), StringDecoder.Decode(1624240165))
                    End If
                Catch ex As Exception
                    OnExceptionGenerated(ex)
                End Try
            End If
        Catch ex As Exception
            OnExceptionGenerated(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Depth-first walk of classes-root descendants: each path is checked by CheckClassKey before
    ''' its own children, and pName is passed down unchanged so every report in the subtree names
    ''' the same top-level entry.
    ''' </summary>
    Private Sub CheckClassKeysRecursive(ByVal pName As String, ByVal pKeyName As String)
        Dim subKeyName As String
        Try
            Dim subKey As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.ClassesRoot.OpenSubKey(pKeyName, True)
            Dim subKeyNames As String() = subKey.GetSubKeyNames
            ' Closing before the loop keeps at most the handles opened inside CheckClassKey alive
            ' during recursion.
            subKey.Close()

            For Each subKeyName In subKeyNames
                CheckClassKey(pName, pKeyName & StringDecoder.Decode(1624241025) & subKeyName)
                CheckClassKeysRecursive(pName, pKeyName & StringDecoder.Decode(1624241025) & subKeyName)
                ' Pumping messages after each subtree keeps the calling thread responsive during
                ' long walks.
                Application.DoEvents()
            Next
        Catch ex As Exception
            OnExceptionGenerated(ex)
        End Try
    End Sub

    ''' <summary>
    ''' For each value, the name is tested as a path first; only if that is not missing is string
    ''' data tested, and String and ExpandString are the only kinds whose data is tested. A name
    ''' found missing is reported with whatever data was read, possibly empty.
    ''' </summary>
    Private Sub CheckKeyValues(ByVal pRegistryKey As Microsoft.Win32.RegistryKey, ByVal pKeyName As String)
        OnStatusChanged(StringDecoder.Decode(1624236875), pKeyName)
        Application.DoEvents()

        Dim pValueName As String
        Try
            ' Stored in the shared field, so a later method that reopens Me.currentKey replaces
            ' this handle.
            Me.currentKey = pRegistryKey.OpenSubKey(pKeyName, True)

            For Each pValueName In Me.currentKey.GetValueNames
                Try
                    ' GetValueKind is called twice per value; a failure in either call takes the
                    ' Catch path below.
                    If Me.currentKey.GetValueKind(pValueName) = Microsoft.Win32.RegistryValueKind.String OrElse Me.currentKey.GetValueKind(pValueName) = Microsoft.Win32.RegistryValueKind.ExpandString Then
                        ' By default RegistryKey.GetValue returns ExpandString data with
                        ' environment variables already expanded.
                        Me.currentValue = CStr(Me.currentKey.GetValue(pValueName))
                    Else
                        Me.currentValue = String.Empty
                    End If
                Catch ex As Exception
                    OnExceptionGenerated(ex)
                    ' Clearing the data after a failure leaves only the name to be tested, and
                    ' stops the previous value's data from being reused.
                    Me.currentValue = String.Empty
                End Try

                Try
                    If IsReferenceMissing(pValueName) Then
                        ' pRegistryKey.Name gives the root's registry name, such as
                        ' HKEY_CURRENT_USER, as the root label.
                        OnMissingReference(pRegistryKey.Name, pKeyName, pValueName, Me.currentValue, StringDecoder.Decode(1624236847), StringDecoder.Decode(1624238704))
                        Application.DoEvents()
                    ElseIf Me.currentValue <> String.Empty AndAlso IsReferenceMissing(Me.currentValue) Then
                        OnMissingReference(pRegistryKey.Name, pKeyName, pValueName, Me.currentValue, StringDecoder.Decode(1624236847), StringDecoder.Decode(1624238704))
                        Application.DoEvents()
                    End If
                Catch ex As Exception
                    OnExceptionGenerated(ex)
                End Try
            Next
        Catch ex As Exception
            OnExceptionGenerated(ex)
        End Try
    End Sub

    ''' <summary>
    ''' The classes-root counterpart of CheckKeyValues, except that names are never tested: only
    ''' String and ExpandString data go through IsReferenceMissing, and empty data is skipped.
    ''' </summary>
    Private Sub CheckClassValues(ByVal pKeyName As String)
        OnStatusChanged(StringDecoder.Decode(1624237488), pKeyName)
        Application.DoEvents()

        Dim pValueName As String
        Try
            Me.currentKey = Microsoft.Win32.Registry.ClassesRoot.OpenSubKey(pKeyName, True)

            For Each pValueName In Me.currentKey.GetValueNames
                Try
                    If Me.currentKey.GetValueKind(pValueName) = Microsoft.Win32.RegistryValueKind.String OrElse Me.currentKey.GetValueKind(pValueName) = Microsoft.Win32.RegistryValueKind.ExpandString Then
                        Me.currentValue = CStr(Me.currentKey.GetValue(pValueName, String.Empty))

                        If Me.currentValue <> String.Empty AndAlso IsReferenceMissing(Me.currentValue) Then
                            OnMissingReference(StringDecoder.Decode(1624243643), pKeyName, pValueName, Me.currentValue, StringDecoder.Decode(1624234265), StringDecoder.Decode(1624238704))
                        End If
                    End If
                Catch ex As Exception
                    OnExceptionGenerated(ex)
                End Try
            Next
        Catch ex As Exception
            OnExceptionGenerated(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Walks the descendants of pKeyName in pre-order and runs CheckClassValues on each; the
    ''' starting key's own values are not checked.
    ''' </summary>
    Private Sub CheckClassValuesRecursive(ByVal pKeyName As String)
        Dim subKeyName As String
        Try
            Dim subKey As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.ClassesRoot.OpenSubKey(pKeyName, True)
            Dim subKeyNames As String() = subKey.GetSubKeyNames
            subKey.Close()

            For Each subKeyName In subKeyNames
                CheckClassValues(pKeyName & StringDecoder.Decode(1624241025) & subKeyName)
                CheckClassValuesRecursive(pKeyName & StringDecoder.Decode(1624241025) & subKeyName)
                Application.DoEvents()
            Next
        Catch ex As Exception
            OnExceptionGenerated(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Overwrites keepScanning rather than ANDing into it, so the flag reflects only the most
    ''' recent key checked.
    ''' </summary>
    Private Sub CheckUserKeyEmpty(ByVal pKeyName As String)
        Me.keepScanning = HasNoValues(Microsoft.Win32.Registry.CurrentUser, pKeyName)
    End Sub

    ''' <summary>
    ''' Stops at the first key found holding values. Example: child X has values, so
    ''' CheckUserKeyEmpty sets the flag False; the recursive call on X exits on its first loop step,
    ''' and each parent loop exits on its next step, so the whole walk unwinds without checking
    ''' later siblings.
    ''' </summary>
    Private Sub CheckUserKeysRecursive(ByVal pKeyName As String)
        Dim subKeyName As String
        Try
            Dim subKey As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey(pKeyName, True)
            Dim subKeyNames As String() = subKey.GetSubKeyNames
            subKey.Close()

            For Each subKeyName In subKeyNames
                ' Checked before each child, not after, so the child that cleared the flag has
                ' already been checked.
                If Not Me.keepScanning Then
                    Exit Sub
                End If

                CheckUserKeyEmpty(pKeyName & StringDecoder.Decode(1624241025) & subKeyName)
                CheckUserKeysRecursive(pKeyName & StringDecoder.Decode(1624241025) & subKeyName)
                Application.DoEvents()
            Next
        Catch ex As Exception
            OnExceptionGenerated(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Applies CheckClassEntry to every descendant of a classes-root key in pre-order, in the same
    ''' way as CheckClassEntriesRecursive.
    ''' </summary>
    Private Sub CheckEntryKeysRecursive(ByVal pKeyName As String)
        Dim subKeyName As String
        Try
            Dim subKey As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.ClassesRoot.OpenSubKey(pKeyName, True)
            Dim subKeyNames As String() = subKey.GetSubKeyNames
            subKey.Close()

            For Each subKeyName In subKeyNames
                CheckClassEntry(pKeyName & StringDecoder.Decode(1624241025) & subKeyName)
                CheckEntryKeysRecursive(pKeyName & StringDecoder.Decode(1624241025) & subKeyName)
                Application.DoEvents()
            Next
        Catch ex As Exception
            OnExceptionGenerated(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Handles two suffixes. For the first, identifier-shaped data is looked up only under the
    ''' third IsRegisteredId prefix, which is narrower than IsRegisteredId. For the second, the full
    ''' IsRegisteredId test applies. In both, an empty default is reported, and other text is
    ''' accepted.
    ''' </summary>
    Private Sub CheckClassEntry(ByVal pKeyName As String)
        Dim pValue As String
        Try
            If pKeyName.ToLower.EndsWith(StringDecoder.Decode(1624235684)) Then
                Try
                    pValue = CStr(Microsoft.Win32.Registry.ClassesRoot.OpenSubKey(pKeyName, True).GetValue(String.Empty, String.Empty))

                    If pValue = String.Empty Then
                        OnMissingReference(StringDecoder.Decode(1624243643), pKeyName, String.Empty, String.Empty, StringDecoder.Decode(1624235669), StringDecoder.Decode(1624240165))
                    ElseIf pValue.StartsWith(StringDecoder.Decode(1624235889)) AndAlso pValue.EndsWith(StringDecoder.Decode(1624235881)) Then

                        Try
                            ' Only this one location is tried; an identifier registered under the
                            ' other two prefixes is still reported here.
                            If Microsoft.Win32.Registry.ClassesRoot.OpenSubKey(StringDecoder.Decode(1624238962) & pValue, True) Is Nothing Then
                                OnMissingReference(StringDecoder.Decode(1624243643), pKeyName, String.Empty, pValue, StringDecoder.Decode(1624234925), StringDecoder.Decode(1624240165))
                            End If
                        Catch ex As Exception
                            OnExceptionGenerated(ex)
                        End Try

                    End If
                Catch ex As Exception
                    OnExceptionGenerated(ex)
                End Try

            End If

            ' The second suffix block is independent of the first; both run when the path ends
            ' with both suffixes.
            If pKeyName.ToLower.EndsWith(StringDecoder.Decode(1624234903)) Then

                Try
                    pValue = CStr(Microsoft.Win32.Registry.ClassesRoot.OpenSubKey(pKeyName, True).GetValue(String.Empty, String.Empty))

                    If pValue = String.Empty Then
                        OnMissingReference(StringDecoder.Decode(1624243643), pKeyName, String.Empty, String.Empty, StringDecoder.Decode(1624234879), StringDecoder.Decode(1624240165))
                    ElseIf pValue.StartsWith(StringDecoder.Decode(1624235889)) AndAlso pValue.EndsWith(StringDecoder.Decode(1624235881)) AndAlso Not IsRegisteredId(pValue) Then
                        OnMissingReference(StringDecoder.Decode(1624243643), pKeyName, String.Empty, pValue, StringDecoder.Decode(1624234851), StringDecoder.Decode(1624240165))
                    End If
                Catch ex As Exception
                    OnExceptionGenerated(ex)
                End Try

            End If
        Catch ex As Exception
            OnExceptionGenerated(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Used by the third pass of RunCleanup: each descendant goes through CheckClassEntry before
    ''' its children.
    ''' </summary>
    Private Sub CheckClassEntriesRecursive(ByVal pKeyName As String)
        Dim subKeyName As String
        Try
            Dim subKey As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.ClassesRoot.OpenSubKey(pKeyName, True)
            Dim subKeyNames As String() = subKey.GetSubKeyNames
            subKey.Close()

            For Each subKeyName In subKeyNames
                CheckClassEntry(pKeyName & StringDecoder.Decode(1624241025) & subKeyName)
                CheckClassEntriesRecursive(pKeyName & StringDecoder.Decode(1624241025) & subKeyName)
                Application.DoEvents()
            Next
        Catch ex As Exception
            OnExceptionGenerated(ex)
        End Try
    End Sub

    ''' <summary>
    ''' The classes-root counterpart of CheckUserKeyEmpty; it also overwrites rather than
    ''' accumulates.
    ''' </summary>
    Private Sub CheckClassKeyEmpty(ByVal pKeyName As String)
        Me.keepScanning = HasNoValues(Microsoft.Win32.Registry.ClassesRoot, pKeyName)
    End Sub

    ''' <summary>
    ''' Same stop rule as CheckUserKeysRecursive: the first descendant with values ends the walk at
    ''' every level.
    ''' </summary>
    Private Sub CheckClassKeysEmptyRecursive(ByVal pKeyName As String)
        Dim subKeyName As String
        Try
            Dim subKey As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.ClassesRoot.OpenSubKey(pKeyName, True)
            Dim subKeyNames As String() = subKey.GetSubKeyNames
            subKey.Close()

            For Each subKeyName In subKeyNames
                If Not Me.keepScanning Then
                    Exit Sub
                End If

                CheckClassKeyEmpty(pKeyName & StringDecoder.Decode(1624241025) & subKeyName)
                CheckClassKeysEmptyRecursive(pKeyName & StringDecoder.Decode(1624241025) & subKeyName)
                Application.DoEvents()
            Next
        Catch ex As Exception
            OnExceptionGenerated(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Pre-order walk used by CleanKey. A key that IsIgnoredKey accepts is skipped together with
    ''' its whole subtree, because the recursion sits inside the same If. Keys whose path ends with
    ''' a decoded suffix have their value names converted by CleanKeyValues; all others use
    ''' CheckKeyValues.
    ''' </summary>
    Private Sub CheckKeyTree(ByVal pRegistryKey As Microsoft.Win32.RegistryKey, ByVal pKeyName As String)
        Dim subKeyName As String
        Try
            Dim subKey As Microsoft.Win32.RegistryKey = pRegistryKey.OpenSubKey(pKeyName, True)
            Dim subKeyNames As String() = subKey.GetSubKeyNames
            subKey.Close()

            For Each subKeyName In subKeyNames

                Try
                    ' The full path relative to the root is tested, so exclusion entries must be
                    ' full relative paths, not bare subkey names.
                    If Not IsIgnoredKey(pKeyName & StringDecoder.Decode(1624241025) & subKeyName) Then
                        OnStatusChanged(StringDecoder.Decode(1624236875), pKeyName & StringDecoder.Decode(1624241025) & subKeyName)
                        Application.DoEvents()

                        ' An empty pKeyName means the walk starts at the root itself: child paths
                        ' are then just the subkey name, with no leading separator. Example: with
                        ' an empty start, child X becomes X; with start A, it becomes A, the
                        ' separator and X.
                        If pKeyName <> String.Empty Then
                            ' Only the joined path is lowercased, so the suffix match ignores
                            ' letter case in key names, as long as the decoded suffix holds no
                            ' uppercase letters.
                            If (pKeyName & StringDecoder.Decode(1624241025) & subKeyName).ToLower.EndsWith(StringDecoder.Decode(1624234820)) Then
                                CleanKeyValues(pRegistryKey, pKeyName & StringDecoder.Decode(1624241025) & subKeyName)
                            Else
                                CheckKeyValues(pRegistryKey, pKeyName & StringDecoder.Decode(1624241025) & subKeyName)
                            End If

                            CheckKeyTree(pRegistryKey, pKeyName & StringDecoder.Decode(1624241025) & subKeyName)
                        Else
                            CheckKeyValues(pRegistryKey, subKeyName)
                            CheckKeyTree(pRegistryKey, subKeyName)
                        End If
                    End If
                Catch ex As Exception 'Logging suspended.
                End Try
            Next
        Catch ex As Exception
            OnExceptionGenerated(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Handles two suffixes whose default value is a filesystem path. Under the first, a path whose
    ''' last component is a single character is cut back to its directory before testing. Example:
    ''' C:\App\1 has the file name 1, length 1, so C:\App is tested; C:\App\ has an empty file name
    ''' and is tested as given.
    ''' </summary>
    Private Sub CheckPathKey(ByVal pKeyName As String)
        Dim pValue As String
        Try
            If pKeyName.ToLower.EndsWith(StringDecoder.Decode(1624234758)) Then

                Try
                    pValue = CStr(Microsoft.Win32.Registry.ClassesRoot.OpenSubKey(pKeyName, True).GetValue(String.Empty, String.Empty))

                    If pValue = String.Empty Then
                        OnMissingReference(StringDecoder.Decode(1624243643), pKeyName, String.Empty, String.Empty, StringDecoder.Decode(1624234745), StringDecoder.Decode(1624240165))
                    Else
                        If System.IO.Path.GetFileName(pValue).Length = 1 Then
                            ' GetDirectoryName returns the text before the last separator, which
                            ' is the path the existence test then runs on.
                            pValue = System.IO.Path.GetDirectoryName(pValue)
                        End If

                        If IsReferenceMissing(pValue) Then
                            OnMissingReference(StringDecoder.Decode(1624243643), pKeyName, String.Empty, pValue, StringDecoder.Decode(1624234728), StringDecoder.Decode(1624240165))
                        End If

                    End If
                Catch ex As Exception
                    OnExceptionGenerated(ex)
                End Try
            End If

            ' The second suffix has no trimming: an empty default is reported, and any other text
            ' goes straight to IsReferenceMissing.
            If pKeyName.ToLower.EndsWith(StringDecoder.Decode(1624234708)) Then
                Try
                    pValue = CStr(Microsoft.Win32.Registry.ClassesRoot.OpenSubKey(pKeyName, True).GetValue(String.Empty, String.Empty))

                    If pValue = String.Empty Then
                        OnMissingReference(StringDecoder.Decode(1624243643), pKeyName, String.Empty, String.Empty, StringDecoder.Decode(1624234693), StringDecoder.Decode(1624240165))
                    ElseIf IsReferenceMissing(pValue) Then
                        OnMissingReference(StringDecoder.Decode(1624243643), pKeyName, String.Empty, pValue, StringDecoder.Decode(1624234674), StringDecoder.Decode(1624240165))
                    End If
                Catch ex As Exception
                    OnExceptionGenerated(ex)
                End Try
            End If

        Catch ex As Exception
            OnExceptionGenerated(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Used by the second pass of RunCleanup: each descendant of a classes-root key goes through
    ''' CheckPathKey before its own children.
    ''' </summary>
    Private Sub CheckPathKeysRecursive(ByVal pKeyName As String)
        Dim subKeyName As String
        Try
            Dim subKey As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.ClassesRoot.OpenSubKey(pKeyName, True)
            Dim subKeyNames As String() = subKey.GetSubKeyNames
            subKey.Close()

            For Each subKeyName In subKeyNames
                CheckPathKey(pKeyName & StringDecoder.Decode(1624241025) & subKeyName)
                CheckPathKeysRecursive(pKeyName & StringDecoder.Decode(1624241025) & subKeyName)
                Application.DoEvents()
            Next
        Catch ex As Exception
            OnExceptionGenerated(ex)
        End Try
    End Sub

#End Region

#Region " Notifications "

    ''' <summary>
    ''' Copying the field to a local before the Nothing test means a RemoveLogHandler call on
    ''' another thread cannot empty it between the test and Invoke. The handler runs synchronously
    ''' on the scanning thread; if it throws, the scan's surrounding Catch passes that exception to
    ''' OnExceptionGenerated.
    ''' </summary>
    Private Sub OnMissingReference(ByVal pRoot As String, ByVal pKeyName As String, ByVal pValueName As String, ByVal pValueData As String, ByVal pDescription As String, ByVal pKind As String)
        Dim handler As EventHandler(Of LogEventArgs) = Me.logHandler
        If handler IsNot Nothing Then
            handler.Invoke(Me, New LogEventArgs(pRoot, pKeyName, pValueName, pValueData, pDescription, pKind))
        End If
    End Sub

    ''' <summary>
    ''' Same copy-then-invoke pattern for progress; any handler exception propagates to the Try
    ''' around the call.
    ''' </summary>
    Private Sub OnStatusChanged(ByVal pSection As String, ByVal pStatus As String)
        Dim handler As EventHandler(Of ProgressEventArgs) = Me.progressHandler
        If handler IsNot Nothing Then
            handler.Invoke(Me, New ProgressEventArgs(pSection, pStatus))
        End If
    End Sub

    ''' <summary>
    ''' Called from inside Catch blocks; an exception thrown by the error handler leaves that Catch
    ''' and reaches the next enclosing Try, or the caller of the scan.
    ''' </summary>
    Private Sub OnExceptionGenerated(ByVal pException As Exception)
        Dim handler As EventHandler(Of ErrorEventArgs) = Me.errorHandler
        If handler IsNot Nothing Then
            handler.Invoke(Me, New ErrorEventArgs(pException))
        End If
    End Sub

#End Region

#Region " RegistryKey Validity Assessment "

    ''' <summary>
    ''' Returns True when the identifier exists as a key under any of three classes-root prefixes,
    ''' the same three that RunCleanup walks. Any lookup that throws also returns True, so a failed
    ''' check never produces a finding.
    ''' </summary>
    Private Function IsRegisteredId(ByVal pId As String) As Boolean
        Dim firstKey As Microsoft.Win32.RegistryKey
        Dim secondKey As Microsoft.Win32.RegistryKey
        Dim thirdKey As Microsoft.Win32.RegistryKey

        Try
            firstKey = Microsoft.Win32.Registry.ClassesRoot.OpenSubKey(StringDecoder.Decode(1624239012) & pId)
        Catch ex As Exception
            OnExceptionGenerated(ex)
            Return True
        End Try

        Try
            secondKey = Microsoft.Win32.Registry.ClassesRoot.OpenSubKey(StringDecoder.Decode(1624238906) & pId)
        Catch ex As Exception
            OnExceptionGenerated(ex)
            Return True
        End Try

        Try
            thirdKey = Microsoft.Win32.Registry.ClassesRoot.OpenSubKey(StringDecoder.Decode(1624238962) & pId)
        Catch ex As Exception
            OnExceptionGenerated(ex)
            Return True
        End Try

        Try
            ' OrElse stops at the first key found; an identifier counts as registered if it is
            ' present at any one location.
            If firstKey IsNot Nothing OrElse secondKey IsNot Nothing OrElse thirdKey IsNot Nothing Then
                Return True
            End If
            Return False
        Catch ex As Exception
            OnExceptionGenerated(ex)
        End Try

        ' Only reached if the comparison above throws; the result is again True.
        Return True
    End Function

    ''' <summary>
    ''' Checks only the first of the three prefixes; a failed lookup returns True, and otherwise the
    ''' result is whether the key exists.
    ''' </summary>
    Private Function HasClassKey(ByVal pId As String) As Boolean
        Dim classKey As Microsoft.Win32.RegistryKey = Nothing

        Try
            classKey = Microsoft.Win32.Registry.ClassesRoot.OpenSubKey(StringDecoder.Decode(1624239012) & pId)
        Catch ex As Exception
            OnExceptionGenerated(ex)
            Return True
        End Try

        Return classKey IsNot Nothing
    End Function

    ''' <summary>
    ''' Characters that IsLiteralChar accepts are copied unchanged; every other character goes
    ''' through Rot13. If anything throws, the result is empty text, which IsReferenceMissing treats
    ''' as not missing.
    ''' </summary>
    Private Function ConvertRot13Name(ByVal pName As String) As String
        Dim result As String
        Try
            result = String.Empty

            For Each character As Char In pName
                If Not IsLiteralChar(character) Then
                    ' Rot13 takes a String, so the Char is passed as a one-character string and
                    ' the rotated string is appended.
                    result &= Rot13(character)
                Else
                    result &= character
                End If
            Next

            Return result
        Catch ex As Exception
            OnExceptionGenerated(ex)
        End Try

        Return String.Empty
    End Function

    ''' <summary>
    ''' Lowercases the path and returns True when it equals one of fourteen fixed decoded paths, or
    ''' when the exclusion list accepts it. The exclusion list receives the lowercased path. The
    ''' match is exact, so descendants of a listed path stay unvisited only because CheckKeyTree
    ''' never descends into a skipped key.
    ''' </summary>
    Private Function IsIgnoredKey(ByVal pKeyName As String) As Boolean
        pKeyName = pKeyName.ToLower

        If pKeyName = StringDecoder.Decode(1624234652) OrElse pKeyName = StringDecoder.Decode(1624234629) OrElse pKeyName = StringDecoder.Decode(1624234563) OrElse pKeyName = StringDecoder.Decode(1624233451) OrElse pKeyName = StringDecoder.Decode(1624233390) OrElse pKeyName = StringDecoder.Decode(1624233333) OrElse pKeyName = StringDecoder.Decode(1624233295) OrElse pKeyName = StringDecoder.Decode(1624233252) OrElse pKeyName = StringDecoder.Decode(1624233193) OrElse pKeyName = StringDecoder.Decode(1624233122) OrElse pKeyName = StringDecoder.Decode(1624233060) OrElse pKeyName = StringDecoder.Decode(1624232982) OrElse pKeyName = StringDecoder.Decode(1624233954) OrElse pKeyName = StringDecoder.Decode(1624233904) OrElse Me.exclusions.IsExcluded(pKeyName) Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' A key counts as empty only when it has no subkeys, no named value, and a default value that
    ''' is absent or empty. Example: a key holding only an empty default returns True; one named
    ''' value gives False; a default of abc gives False; one subkey gives False. An absent key
    ''' throws on SubKeyCount and returns False, so a key that cannot be read is never called empty.
    ''' </summary>
    Private Function IsKeyEmpty(ByVal pRegistryKey As Microsoft.Win32.RegistryKey, ByVal pKeyName As String) As Boolean
        Dim subKey As Microsoft.Win32.RegistryKey = Nothing

        Try
            subKey = pRegistryKey.OpenSubKey(pKeyName, True)
        Catch ex As Exception
            OnExceptionGenerated(ex)
            ' A key that exists but cannot be opened for writing lands here as False rather than
            ' empty.
            Return False
        End Try

        Try
            If subKey.SubKeyCount = 0 Then
                ' ValueCount below 2 allows at most the single unnamed default value; the loop
                ' below rejects a lone named value.
                If subKey.ValueCount < 2 AndAlso subKey.GetValue(String.Empty, String.Empty) = String.Empty Then
                    For Each pValueName As String In subKey.GetValueNames
                        If pValueName <> String.Empty Then
                            Return False
                        End If
                    Next
                    Return True
                End If
                Return False
            End If
        Catch ex As Exception
            OnExceptionGenerated(ex)
            Return False
        Finally
            If subKey IsNot Nothing Then
                ' The Finally closes the handle on every path, including the early Returns inside
                ' the Try.
                subKey.Close()
            End If
        End Try

        Return False
    End Function

    ''' <summary>
    ''' Rotates ASCII letters by 13 within their case and leaves every other code unchanged.
    ''' Example: a (97) becomes 110, n; n (110) becomes 97, a; Z (90) becomes 77, M. Applying it
    ''' twice restores ASCII letters.
    ''' </summary>
    Private Function Rot13(ByVal pText As String) As String
        Dim result As String
        Dim index As Integer
        Dim code As Integer

        Try
            result = String.Empty

            For index = 0 To pText.Length - 1
                code = Asc(pText(index))

                ' And is used instead of AndAlso; with plain integer tests the result is the same.
                If code >= 97 And code <= 109 Then
                    code += 13
                ElseIf code >= 110 And code <= 122 Then
                    code -= 13
                ElseIf code >= 65 And code <= 77 Then
                    code += 13
                ElseIf code >= 78 And code <= 90 Then
                    code -= 13
                End If

                ' ChrW builds the character from the shifted code, which for ASCII letters stays
                ' within A to Z or a to z.
                result &= ChrW(code)
            Next

            Return result
        Catch ex As Exception
            OnExceptionGenerated(ex)
        End Try

        Return String.Empty
    End Function

    ''' <summary>
    ''' The same value rule as IsKeyEmpty without the subkey condition: True means no named value
    ''' and an absent or empty default. An absent key throws on ValueCount, the error is logged, and
    ''' the result is False.
    ''' </summary>
    Private Function HasNoValues(ByVal pRegistryKey As Microsoft.Win32.RegistryKey, ByVal pKeyName As String) As Boolean
        Dim subKey As Microsoft.Win32.RegistryKey = Nothing

        Try
            subKey = pRegistryKey.OpenSubKey(pKeyName, True)
        Catch ex As Exception
            OnExceptionGenerated(ex)
            Return False
        End Try

        Try
            ' Example: a key with only an empty default gives True even when it has subkeys; a
            ' single named value x gives False.
            If subKey.ValueCount < 2 AndAlso subKey.GetValue(String.Empty, String.Empty) = String.Empty Then
                For Each pValueName As String In subKey.GetValueNames
                    If pValueName <> String.Empty Then
                        Return False
                    End If
                Next
                Return True
            End If
        Catch ex As Exception
            OnExceptionGenerated(ex)
        End Try

        Return False
    End Function

    ''' <summary>
    ''' True when either decoded pattern matches the single character; an exception from either
    ''' match is swallowed and gives False, so that character is rotated.
    ''' </summary>
    Private Function IsLiteralChar(ByVal pCharacter As Char) As Boolean
        Try
            If MatchesFirstCharPattern(pCharacter) OrElse MatchesSecondCharPattern(pCharacter) Then
                Return True
            End If
        Catch
        End Try

        Return False
    End Function

    Private Function MatchesFirstCharPattern(ByVal pCharacter As Char) As Boolean
        Return System.Text.RegularExpressions.Regex.IsMatch(pCharacter.ToString, StringDecoder.Decode(1624233851))
    End Function

    Private Function MatchesSecondCharPattern(ByVal pCharacter As Char) As Boolean
        Return System.Text.RegularExpressions.Regex.IsMatch(pCharacter.ToString, StringDecoder.Decode(1624233745))
    End Function

    ''' <summary>
    ''' Lowercases a command line and recognises several decoded leading forms, some built from
    ''' Environment.SystemDirectory. It keeps the text after the first occurrence of a decoded
    ''' token, cuts at the first comma, takes the text inside the first pair of double quotes,
    ''' prepends the drive letter when needed, and appends a decoded suffix when a decoded fragment
    ''' is absent. An unrecognised form, empty input or any exception gives empty text.
    ''' </summary>
    Private Function GetCommandFilePath(ByVal pCommand As String) As String
        Dim filePath As String

        Try
            If pCommand <> String.Empty Then
                pCommand = pCommand.ToLower

                If Not pCommand.Contains(StringDecoder.Decode(1624233706)) AndAlso pCommand.StartsWith(StringDecoder.Decode(1624233687)) AndAlso pCommand <> StringDecoder.Decode(1624233687) Then
                    ' Regex.Split treats the decoded token as a pattern; element 1 is the text
                    ' between its first and second matches, so anything after a second match is
                    ' dropped.
                    pCommand = Trim(System.Text.RegularExpressions.Regex.Split(pCommand, StringDecoder.Decode(1624233687))(1))
                ElseIf pCommand.StartsWith(StringDecoder.Decode(1624233706)) AndAlso pCommand <> StringDecoder.Decode(1624233706) Then
                    pCommand = Trim(System.Text.RegularExpressions.Regex.Split(pCommand, StringDecoder.Decode(1624233706))(1))
                ElseIf pCommand.StartsWith(StringDecoder.Decode(1624233672)) AndAlso pCommand <> StringDecoder.Decode(1624233672) Then
                    pCommand = pCommand.Replace(StringDecoder.Decode(1624243688), String.Empty)
                    pCommand = Trim(System.Text.RegularExpressions.Regex.Split(pCommand, StringDecoder.Decode(1624233706))(1))
                ElseIf pCommand.StartsWith(Environment.SystemDirectory.ToLower & StringDecoder.Decode(1624233651)) AndAlso pCommand <> Environment.SystemDirectory.ToLower & StringDecoder.Decode(1624233651) Then
                    pCommand = Trim(System.Text.RegularExpressions.Regex.Split(pCommand, StringDecoder.Decode(1624233706))(1))
                ElseIf pCommand.StartsWith(Environment.SystemDirectory.Remove(0, 1).ToLower & StringDecoder.Decode(1624233651)) AndAlso pCommand <> Environment.SystemDirectory.Remove(0, 1).ToLower & StringDecoder.Decode(1624233651) Then
                    pCommand = Trim(System.Text.RegularExpressions.Regex.Split(pCommand, StringDecoder.Decode(1624233706))(1))
                ElseIf pCommand.StartsWith(StringDecoder.Decode(1624243688) & Environment.SystemDirectory.ToLower & StringDecoder.Decode(1624233631)) AndAlso pCommand <> StringDecoder.Decode(1624243688) & Environment.SystemDirectory.ToLower & StringDecoder.Decode(1624233631) Then
                    pCommand = pCommand.Replace(StringDecoder.Decode(1624243688), String.Empty)
                    pCommand = Trim(System.Text.RegularExpressions.Regex.Split(pCommand, StringDecoder.Decode(1624233706))(1))
                ElseIf pCommand.StartsWith(StringDecoder.Decode(1624243688) & Environment.SystemDirectory.Remove(0, 1).ToLower & StringDecoder.Decode(1624233631)) AndAlso pCommand <> StringDecoder.Decode(1624243688) & Environment.SystemDirectory.Remove(0, 1).ToLower & StringDecoder.Decode(1624233631) Then
                    pCommand = pCommand.Replace(StringDecoder.Decode(1624243688), String.Empty)
                    pCommand = Trim(System.Text.RegularExpressions.Regex.Split(pCommand, StringDecoder.Decode(1624233706))(1))
                Else
                    Return String.Empty
                End If

                ' Text after the first comma is discarded. Example: "x , 1" gives x after
                ' trimming.
                filePath = Trim(pCommand.Split(","c)(0))

                If filePath.StartsWith(StringDecoder.Decode(1624243688)) AndAlso filePath.EndsWith(StringDecoder.Decode(1624243688)) Then
                    ' Split on the double-quote character yields an empty element first, so
                    ' element 1 is the text between the first two quotes. Example: "\"p q\" r"
                    ' gives p q.
                    filePath = filePath.Split(""""c)(1)
                End If

                If filePath.StartsWith(StringDecoder.Decode(1624233610)) Then
                    ' GetSystemDriveRoot()(0) is the first character of the drive root; for a root
                    ' of C:\ it is C.
                    filePath = GetSystemDriveRoot()(0) & filePath
                End If

                If Not filePath.Contains(StringDecoder.Decode(1624239681)) Then
                    ' Appended only when the decoded fragment is absent from the path, so a path
                    ' that already contains it keeps its text unchanged.
                    filePath &= StringDecoder.Decode(1624233601)
                End If

                Return filePath
            End If
        Catch ex As Exception
            OnExceptionGenerated(ex)
        End Try

        Return String.Empty
    End Function

    ''' <summary>
    ''' Returns True only when text looks like a path and neither it nor any candidate derived from
    ''' it exists. Step by step it expands environment variables, normalises a decoded fragment to
    ''' the separator, and resolves command lines through GetCommandFilePath. It then requires a
    ''' decoded pattern to appear exactly once, tests the text and the filePathPattern extract, and
    ''' applies separate rules to dotted and undotted text. Empty input and most failures return
    ''' False.
    ''' </summary>
    Private Function IsReferenceMissing(ByVal pPath As String) As Boolean
        Dim matchedPath As String
        Dim dotCount As Byte

        ' VB compares Nothing equal to String.Empty, so Nothing returns False here as well.
        If pPath = String.Empty Then
            Return False
        End If

        If pPath.Contains(StringDecoder.Decode(1624233590)) Then
            ' Expansion happens only when the decoded marker is present;
            ' ExpandEnvironmentVariables leaves unknown variables as written.
            pPath = Environment.ExpandEnvironmentVariables(pPath)
        End If

        If pPath.Contains(StringDecoder.Decode(1624233582)) Then
            pPath = pPath.Replace(StringDecoder.Decode(1624233582), StringDecoder.Decode(1624241025))
        End If

        If pPath.ToLower.Contains(StringDecoder.Decode(1624233687)) Then
            Try
                ' When the command yields a file path that contains a filePathPattern match, the
                ' answer is simply whether it does not exist. When GetCommandFilePath returns
                ' empty text, ExistsOnSearchPath("") tests the PATH folders themselves, so any
                ' existing PATH folder makes the result False. Text yielding a path without a
                ' match falls through to the general rules below.
                pPath = GetCommandFilePath(pPath)

                If pPath <> String.Empty Then
                    If Trim(System.Text.RegularExpressions.Regex.Match(pPath, Me.filePathPattern).ToString) <> String.Empty Then
                        Return Not PathExists(pPath)
                    End If
                Else
                    Return Not ExistsOnSearchPath(pPath)
                End If
            Catch ex As Exception
                OnExceptionGenerated(ex)
            End Try
        End If

        ' Regex.Split yields two pieces only when the decoded pattern occurs exactly once; zero or
        ' two occurrences give False, as does text of three characters or fewer, such as abc.
        If System.Text.RegularExpressions.Regex.Split(pPath, StringDecoder.Decode(1624233573)).Length <> 2 OrElse pPath.Length <= 3 Then
            Return False
        End If

        If PathExists(pPath) Then
            Return False
        End If

        matchedPath = Trim(System.Text.RegularExpressions.Regex.Match(pPath, Me.filePathPattern).ToString)

        ' The extract may be empty; an empty string never exists, so the checks continue.
        If PathExists(matchedPath) Then
            Return False
        End If

        Try
            ' This counts dot-separated pieces, one more than the number of dots: a.b.c gives 3.
            ' More than 255 pieces overflow Byte, and the Catch below then lets the final block
            ' decide.
            dotCount = CByte(pPath.Split("."c).Length)

            If dotCount > 1 Then
                ' Only when the last piece, the text after the final dot, contains no separator is
                ' the dot taken to belong to a file name. Example: pieces for x.y end in y, which
                ' qualifies. A dot that only appears in a folder name leaves a separator in the
                ' last piece and returns False.
                If Not Trim(pPath.Split("."c)(dotCount - 1)).Contains(StringDecoder.Decode(1624241025)) Then
                    If matchedPath.Contains(StringDecoder.Decode(1624233557)) Then
                        ' Cuts the extract at the first decoded marker and re-extracts, so
                        ' trailing arguments after the marker do not stop the path from matching a
                        ' real file.
                        matchedPath = System.Text.RegularExpressions.Regex.Split(matchedPath, StringDecoder.Decode(1624233557))(0)
                        matchedPath = Trim(System.Text.RegularExpressions.Regex.Match(matchedPath, Me.filePathPattern).ToString)
                    End If

                    If matchedPath.Contains(StringDecoder.Decode(1624233548)) Then
                        matchedPath = System.Text.RegularExpressions.Regex.Split(matchedPath, StringDecoder.Decode(1624233548))(0)
                        matchedPath = Trim(System.Text.RegularExpressions.Regex.Match(matchedPath, Me.filePathPattern).ToString)
                    End If

                    ' If nothing path-like remains after cutting, the value is not reported.
                    If matchedPath = String.Empty Then
                        Return False
                    End If

                    If PathExists(matchedPath) Then
                        Return False
                    End If

                    ' Reached only when every candidate derived from the dotted text failed to
                    ' exist.
                    Return True
                End If

                Return False
            End If
        Catch ex As Exception
            OnExceptionGenerated(ex)
        End Try

        Try
            ' Only text without a dot reaches this block, except after an overflow above; it
            ' applies only when the decoded pattern matches.
            If System.Text.RegularExpressions.Regex.IsMatch(pPath, StringDecoder.Decode(1624233539)) Then
                If Not pPath.EndsWith(StringDecoder.Decode(1624241025)) AndAlso System.IO.Path.HasExtension(pPath) Then
                    Return False
                End If

                ' Text without the decoded fragment is cut at a decoded marker and then at the
                ' first semicolon before the existence test. Example: a;b is tested as a.
                If Not pPath.Contains(StringDecoder.Decode(1624233514)) Then
                    pPath = System.Text.RegularExpressions.Regex.Split(pPath, StringDecoder.Decode(1624233548))(0)
                    pPath = pPath.Split(";"c)(0)

                    If PathExists(pPath) Then
                        Return False
                    End If

                    Return True
                End If
            End If

            Return False
        Catch ex As Exception
            OnExceptionGenerated(ex)
        End Try

        Return False
    End Function

    ''' <summary>
    ''' File.Exists and Directory.Exists return False for empty or malformed paths instead of
    ''' throwing, so the Catch is reached only for unusual failures.
    ''' </summary>
    Private Function PathExists(ByVal pPath As String) As Boolean
        Try
            If System.IO.File.Exists(pPath) OrElse System.IO.Directory.Exists(pPath) Then
                Return True
            End If
        Catch ex As Exception
            OnExceptionGenerated(ex)
        End Try

        Return False
    End Function

    ''' <summary>
    ''' Finds the search-path variable by comparing every environment variable's name in lowercase,
    ''' so the lookup ignores letter case; if several names match, the last one read wins. It then
    ''' joins each semicolon-separated folder with the file name and checks whether that path
    ''' exists.
    ''' </summary>
    Private Function ExistsOnSearchPath(ByVal pFileName As String) As Boolean
        Dim searchPath As String = String.Empty
        Dim candidate As String

        For Each entry As DictionaryEntry In Environment.GetEnvironmentVariables
            If entry.Key.ToString.ToLower = StringDecoder.Decode(1624233506) Then
                ' When no variable matches, searchPath stays empty, and Split then yields a single
                ' empty folder entry.
                searchPath = CStr(entry.Value)
            End If
        Next

        For Each directoryPath As String In searchPath.Split(";"c)
            ' The separator is added only when missing. An empty folder entry, as from ;; in the
            ' list, gives the separator followed by the file name.
            If directoryPath.EndsWith(StringDecoder.Decode(1624241025)) Then
                candidate = directoryPath & pFileName
            Else
                candidate = directoryPath & StringDecoder.Decode(1624241025) & pFileName
            End If

            ' PathExists also accepts directories, so a folder with the given name counts as
            ' found.
            If PathExists(candidate) Then
                Return True
            End If
        Next

        Return False
    End Function

    ''' <summary>
    ''' Takes the parent of the parent of the system folder. Example: C:\Windows\System32 gives
    ''' C:\Windows, then C:\, which GetCommandFilePath uses for its first character.
    ''' </summary>
    Private Function GetSystemDriveRoot() As String
        Return System.IO.Directory.GetParent(System.IO.Directory.GetParent(Environment.SystemDirectory).ToString).ToString
    End Function

#End Region

End Class

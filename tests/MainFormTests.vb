''' <summary>
''' Drives MainForm end to end. It seeds a machine key with a zero value and a non-numeric value,
''' and a user key r whose value names a missing file. It then fills the exclusion box, clicks Scan
''' and reads the single finding, the error list and the status count back from the form's controls.
''' </summary>
Public Class MainFormTests
    Inherits ScannerTestBase

    <Fact>
    Public Sub ScanListsFindingsAndErrorsOutsideTheExclusions()
        With Registry.LocalMachine.CreateSubKey(Decode(1624237019))
            .SetValue("zero", "0")
            .SetValue("word", "abc")
        End With
        Registry.CurrentUser.CreateSubKey("r").SetValue("v", FilePath("gone", False))

        Using form As New MainForm
            form.Show()
            ' The exclusion names r in upper case after a separator, so the missing file under r
            ' must not be reported. This leaves only the zero finding and the status text "1
            ' findings".
            form.Controls.OfType(Of TextBox).Single.Text = Separator & "R"
            form.Controls.OfType(Of Button).Single.PerformClick()

            Dim item As ListViewItem = form.Controls.OfType(Of ListView).Single.Items.Cast(Of ListViewItem).Single
            Assert.Equal({Decode(1624243595), Decode(1624237019), "zero", "0", Decode(1624236900), Decode(1624238704)}, item.SubItems.Cast(Of ListViewItem.ListViewSubItem).Select(Function(s) s.Text))
            Assert.Contains(form.Controls.OfType(Of ListBox).Single.Items.Cast(Of String), Function(message) message.Contains("abc"))
            Assert.Equal("1 findings", form.Controls.OfType(Of Label).Single.Text)
        End Using
    End Sub

End Class

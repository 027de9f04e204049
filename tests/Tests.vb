' Runs the program's own My.Application with its main window, closes the window, checks what happened.
Module Tests
    ''' <summary>
    ''' Check updates these tallies, and Main returns failed as its exit code.
    ''' </summary>
    Private passed, failed As Integer

    Private Sub Check(name As String, ok As Boolean)
        If ok Then passed += 1 Else failed += 1
        Console.WriteLine(If(ok, "pass: ", "FAIL: ") & name)
    End Sub

    <STAThread>
    Function Main() As Integer
        Dim saves, shown As Integer
        ' Counts settings saves; with SaveMySettingsOnExit set, exactly one is expected.
        AddHandler My.Settings.SettingsSaving, Sub() saves += 1
        ' Idle fires once the message loop is waiting, so the main form should be visible by then.
        AddHandler System.Windows.Forms.Application.Idle,
            Sub()
                If My.Application.OpenForms.Count > 0 Then
                    Dim form = My.Application.OpenForms(0)
                    If form.Visible Then shown += 1
                    form.Close()
                End If
            End Sub
        ' Blocks until the application shuts down; the empty array passes no command-line
        ' arguments.
        My.Application.Run(New String() {})
        Check("the main window is shown, and closing it ends the program", shown = 1)
        Check("My.Settings is saved once at shutdown", saves = 1)
        Console.WriteLine(passed & " passed, " & failed & " failed")
        ' Zero means both checks passed.
        Return failed
    End Function
End Module

''' <summary>
''' Drives Form1 from start to finish and checks what reaches the devices by reading the log file
''' that NewLog creates. Each test calls NewLog with a device count and then shows the form. The
''' form's Load handler reads EyePlayMusic.xml, labels the eight note buttons and selects row 0 of
''' the device list, and that selection opens the first device. Clicks go through PerformClick, and
''' the assertions compare log lines, list items, button labels and the activity light's color.
''' </summary>
Public Class Form1Tests

    <Fact>
    Public Sub StartListsTheDevicesOpensTheFirstAndShowsTheSettingsScale()
        Dim strLog As String = NewLog(3)
        Using frm As New Form1
            frm.Show()
            Assert.Equal({"Stand-in MIDI Out 1", "Stand-in MIDI Out 2", "Stand-in MIDI Out 3"}, frm.cbMidiOut.Items.Cast(Of String))
            Assert.Equal({"Stand-in MIDI Out 1: open"}, LogLines(strLog))
            ' These are the notes stored in EyePlayMusic.xml; ShowNotes names each button's note
            ' on its own, so MIDI 60 becomes C4.
            Assert.Equal("A3 B3 C4 D4 E4 F4 G4 A4", NoteLabels(frm))

            frm.cbMidiOut.SelectedIndex = 2
            Assert.Equal("Stand-in MIDI Out 3: open", LogLines(strLog).Last)
        End Using
    End Sub

    <Fact>
    Public Sub RefreshRefillsTheListAndKeepsTheChosenDevice()
        Dim strLog As String = NewLog(2)
        Using frm As New Form1
            frm.Show()
            frm.cbMidiOut.SelectedIndex = 1
            Environment.SetEnvironmentVariable("WINMM_DEVICES", "3")
            ' Refilling clears the list, so FillMidiList(1) sets the selection again, and that
            ' selection change reopens the second device.
            frm.btnRefresh.PerformClick()

            Assert.Equal(3, frm.cbMidiOut.Items.Count)
            Assert.Equal(1, frm.cbMidiOut.SelectedIndex)
            Assert.Equal("Stand-in MIDI Out 2: open", LogLines(strLog).Last)

            Environment.SetEnvironmentVariable("WINMM_DEVICES", "1")
            ' With one device, FillMidiList(1) leaves no row selected because 1 is not below the
            ' count of 1, so no device is open again until row 0 is chosen.
            frm.btnRefresh.PerformClick()
            Assert.Equal("Stand-in MIDI Out 2: close", LogLines(strLog).Last)
            frm.cbMidiOut.SelectedIndex = 0
            Assert.Equal("Stand-in MIDI Out 1: open", LogLines(strLog).Last)
        End Using
    End Sub

    <Fact>
    Public Sub NoteButtonPlaysTheNoteAndLightsTheActivityLight()
        Dim strLog As String = NewLog(1)
        Using frm As New Form1
            frm.Show()
            frm.btnNote2.PerformClick()
            Assert.Equal(Color.Lime, frm.lblActivity.BackColor)
            ' The handler is Async: the program change and the note-on are sent before its Await,
            ' but the note-off comes only after cfg.NoteDuration, so messages are pumped until the
            ' fourth line is logged and the timer tick has darkened the light.
            PumpUntil(Function() LogLines(strLog).Length = 4 AndAlso frm.lblActivity.BackColor = Color.DarkGreen)

            ' 3C is 60, the third button's C4, sent at Velocity 100 (64 hex); the note-off carries
            ' velocity 0.
            Assert.Equal({"Stand-in MIDI Out 1: open", "Stand-in MIDI Out 1: C0 2E", "Stand-in MIDI Out 1: 90 3C 64",
                          "Stand-in MIDI Out 1: 80 3C 00"}, LogLines(strLog))
            Assert.Equal(Color.DarkGreen, frm.lblActivity.BackColor)
        End Using
    End Sub

    <Fact>
    Public Sub ResetAndClosingTheWindowReachTheDevice()
        Dim strLog As String = NewLog(1)
        Dim frm As New Form1
        frm.Show()
        frm.btnReset.PerformClick()
        frm.Close()

        Assert.Equal({"Stand-in MIDI Out 1: open", "Stand-in MIDI Out 1: reset", "Stand-in MIDI Out 1: close"}, LogLines(strLog))
    End Sub

    <Fact>
    Public Sub NoteNamesRoundTripAndOtherTokensAreSkipped()
        Dim allNotes() As Integer = Enumerable.Range(0, 128).ToArray
        Dim strNames As String = Form1.NotesToScaleStr(allNotes, Form1.ScalConvM.ByNames)

        Assert.StartsWith("C-1 C#-1 D-1", strNames)
        Assert.EndsWith("C4 C#4", Form1.NotesToScaleStr({60, 61}, Form1.ScalConvM.ByNames))
        Assert.Equal(allNotes, Form1.ScaleStrToNotes(strNames, Form1.ScalConvM.ByNames))
        Assert.Equal({60, 127, 0}, Form1.ScaleStrToNotes("C  C4   X4 G9 G#9 E#4 C4x C-1 ", Form1.ScalConvM.ByNames))
    End Sub

End Class

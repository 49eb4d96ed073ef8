''' <summary>
''' Checks the Scale Editor dialog that Form1's Scales button opens. ShowDialog blocks in a modal
''' loop, so each test arms WhenOpen before the click, and a timer tick then finds the dialog and
''' works its controls. On OK, Form1 takes the dialog's list and copies the selected scale's notes,
''' instrument and duration into cfg; on Cancel both stay as they were.
''' </summary>
Public Class ScaleEditorTests

    <Fact>
    Public Sub AddedAndEditedScaleBecomesTheCurrentOneOnOK()
        Dim strLog As String = NewLog(1)
        Using frm As New Form1
            frm.Show()
            WhenOpen(Of dlgScales)(Sub(dlg)
                                       Assert.Equal("005 - Electric Piano 2", dlg.cbInstrument.Items(5))
                                       Assert.Equal(128, dlg.cbInstrument.Items.Count)
                                       dlg.btnAddNew.PerformClick()
                                       Assert.Equal("C4 D4 E4 F4 G4 A4 B4 C5", dlg.txtNotes.Text)
                                       dlg.txtName.Text = "Blues"
                                       ' Lower case, flats and nine tokens are typed here; the
                                       ' expected labels show the editor turning flats into sharps
                                       ' and keeping only the first eight notes.
                                       dlg.txtNotes.Text = "c4 eb4 f4  gb4 g4 bb4 c5 db5 e5"
                                       dlg.cbInstrument.SelectedIndex = 5
                                       dlg.numDuration.Value = 0
                                       dlg.OK_Button.PerformClick()
                                   End Sub)
            frm.btnScales.PerformClick()

            Assert.Equal("Blues", frm.Scales.Single.Name)
            Assert.Equal("C4 D#4 F4 F#4 G4 A#4 C5 C#5", NoteLabels(frm))
            frm.btnNote1.PerformClick()
            ' Skip(1) drops the open line; the second button plays D#4 (3F) after a program change
            ' to instrument 5.
            Assert.Equal({"Stand-in MIDI Out 1: C0 05", "Stand-in MIDI Out 1: 90 3F 64", "Stand-in MIDI Out 1: 80 3F 00"}, LogLines(strLog).Skip(1))
        End Using
    End Sub

    <Fact>
    Public Sub SelectingFillsTheFieldsAndCancelLeavesTheScales()
        NewLog(1)
        Using frm As New Form1
            frm.Show()
            frm.Scales.Add(New Form1.scaleCfg)
            ' Scales is public, so the test fills it directly; the second scale differs from the
            ' defaults in every field.
            frm.Scales.Add(New Form1.scaleCfg With {.Name = "Low", .Notes = {36, 38, 40, 41, 43, 45, 47, 48}, .Instrument = 32, .NoteDuration = 1000})
            WhenOpen(Of dlgScales)(Sub(dlg)
                                       dlg.lstScales.SelectedIndex = 1
                                       Assert.Equal("Low", dlg.txtName.Text)
                                       Assert.Equal("C2 D2 E2 F2 G2 A2 B2 C3", dlg.txtNotes.Text)
                                       Assert.Equal("032 - Acoustic Bass", dlg.cbInstrument.Text)
                                       Assert.Equal(1000, dlg.numDuration.Value)
                                       dlg.txtNotes.Text = "D2 E2 F#2 G2 A2"
                                       dlg.lstScales.SelectedIndex = 0
                                       dlg.lstScales.SelectedIndex = 1
                                       ' Switching away and back kept the five typed notes and
                                       ' padded the scale to eight with note 0, which
                                       ' NotesToScaleStr shows as C-1.
                                       Assert.Equal("D2 E2 F#2 G2 A2 C-1 C-1 C-1", dlg.txtNotes.Text)
                                       dlg.numDuration.Value = 5
                                       dlg.Cancel_Button.PerformClick()
                                   End Sub)
            frm.btnScales.PerformClick()

            ' Cancel discards those edits: Form1 takes dlg.Scales only on OK, and the dialog's
            ' changes did not reach the scale objects Form1 holds.
            Assert.Equal({36, 38, 40, 41, 43, 45, 47, 48}, frm.Scales(1).Notes)
            Assert.Equal(1000, frm.Scales(1).NoteDuration)
            ' The labels still show the notes from the config file, because cfg is only updated on
            ' OK.
            Assert.Equal("A3 B3 C4 D4 E4 F4 G4 A4", NoteLabels(frm))
        End Using
    End Sub

End Class

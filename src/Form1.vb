Public Class Form1

    ''' <summary>
    ''' One scale of the Scale Editor: always eight MIDI note numbers, a General MIDI program number
    ''' and the note length in milliseconds.
    ''' </summary>
    Public Class scaleCfg
        Public Name As String = "New Scale"
        Public Notes() As Integer = {60, 62, 64, 65, 67, 69, 71, 72}
        Public Instrument As Integer = 0
        Public NoteDuration As Integer = 500

        ''' <summary>
        ''' An independent copy, Notes included, so that the dialog can edit it without touching
        ''' the caller's scale.
        ''' </summary>
        Public Function Clone() As scaleCfg
            Dim copy As scaleCfg = MemberwiseClone()
            copy.Notes = Notes.Clone
            Return copy
        End Function
    End Class

    ''' <summary>
    ''' The program's XML config (EyePlayMusic.xml), read with ReadCfg.
    ''' </summary>
    Public Class clsCfg
        Public Notes() As Integer
        Public Instrument As Integer
        Public NoteDuration As Integer
    End Class

    Public Enum ScalConvM
        ByNames
    End Enum

    Private Shared ReadOnly NoteNames() As String = {"C", "C#", "D", "D#", "E", "F", "F#", "G", "G#", "A", "A#", "B"}
    Private Const Velocity As Integer = 100

    Private WithEvents MIDI As New MIDIOut
    Private NoteButtons() As Button
    ''' <summary>
    ''' The current settings: what the note buttons play.
    ''' </summary>
    Public cfg As New clsCfg
    Public Scales As New List(Of scaleCfg)

    ''' <summary>
    ''' Note names with octave numbers joined by single spaces; MIDI 60 is "C4", 0 is "C-1".
    ''' </summary>
    Public Shared Function NotesToScaleStr(ByVal Notes() As Integer, ByVal Mode As ScalConvM) As String
        Dim strNotes As New List(Of String)
        For Each nNote As Integer In Notes
            strNotes.Add(NoteNames(nNote Mod 12) & (nNote \ 12 - 1))
        Next
        Return String.Join(" ", strNotes)
    End Function

    ''' <summary>
    ''' The reverse of NotesToScaleStr. Tokens that are not a note name with an octave number in
    ''' MIDI's range, such as "C" while "C4" is being typed, are skipped.
    ''' </summary>
    Public Shared Function ScaleStrToNotes(ByVal strScale As String, ByVal Mode As ScalConvM) As Integer()
        Dim Notes As New List(Of Integer)
        For Each m As Match In Regex.Matches(strScale, "(?<!\S)(C#?|D#?|E|F#?|G#?|A#?|B)(-1|\d)(?!\S)")
            Dim nNote As Integer = Array.IndexOf(NoteNames, m.Groups(1).Value) + 12 * (CInt(m.Groups(2).Value) + 1)
            If nNote <= 127 Then Notes.Add(nNote)
        Next
        Return Notes.ToArray
    End Function

    Public Shared Sub ReadCfg(ByRef cfg As clsCfg, ByVal strFile As String)
        Using sr As New IO.StreamReader(strFile)
            cfg = New Xml.Serialization.XmlSerializer(GetType(clsCfg)).Deserialize(sr)
        End Using
    End Sub

    Private Sub Form1_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        NoteButtons = {btnNote0, btnNote1, btnNote2, btnNote3, btnNote4, btnNote5, btnNote6, btnNote7}
        ReadCfg(cfg, IO.Path.Combine(My.Application.Info.DirectoryPath, "EyePlayMusic.xml"))
        ShowNotes()
        FillMidiList(0)
    End Sub

    Private Sub ShowNotes()
        For i As Integer = 0 To 7
            NoteButtons(i).Text = NotesToScaleStr({cfg.Notes(i)}, ScalConvM.ByNames)
        Next
    End Sub

    ''' <summary>
    ''' Refills the device list from MIDIOut and selects row nSel, which opens that device.
    ''' </summary>
    Private Sub FillMidiList(ByVal nSel As Integer)
        cbMidiOut.Items.Clear()
        cbMidiOut.Items.AddRange(MIDI.GetDevNames.ToArray)
        If nSel < cbMidiOut.Items.Count Then cbMidiOut.SelectedIndex = nSel
    End Sub

    Private Sub cbMidiOut_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cbMidiOut.SelectedIndexChanged
        If cbMidiOut.SelectedIndex <> -1 Then MIDI.OpenMIDIOut(cbMidiOut.SelectedIndex)
    End Sub

    Private Sub btnRefresh_Click(sender As Object, e As EventArgs) Handles btnRefresh.Click
        MIDI.RefreshMidiList()
        FillMidiList(cbMidiOut.SelectedIndex)
    End Sub

    Private Sub btnReset_Click(sender As Object, e As EventArgs) Handles btnReset.Click
        MIDI.Reset()
    End Sub

    Private Async Sub btnNote_Click(sender As Object, e As EventArgs) Handles btnNote0.Click, btnNote1.Click, btnNote2.Click, btnNote3.Click, btnNote4.Click, btnNote5.Click, btnNote6.Click, btnNote7.Click
        Dim nNote As Integer = cfg.Notes(Array.IndexOf(NoteButtons, sender))
        MIDI.SendShortMSG(&HC0, 0, cfg.Instrument, 0)
        MIDI.SendShortMSG(&H90, 0, nNote, Velocity)
        Await Task.Delay(cfg.NoteDuration)
        MIDI.SendShortMSG(&H80, 0, nNote, 0)
    End Sub

    Private Sub MIDI_MIDIActivity(ByVal Lit As Boolean) Handles MIDI.MIDIActivity
        lblActivity.BackColor = If(Lit, Color.Lime, Color.DarkGreen)
        tmrActivity.Enabled = Lit
    End Sub

    Private Sub tmrActivity_Tick(sender As Object, e As EventArgs) Handles tmrActivity.Tick
        MIDI_MIDIActivity(False)
    End Sub

    Private Sub btnScales_Click(sender As Object, e As EventArgs) Handles btnScales.Click
        Using dlg As New dlgScales
            dlg.Scales = Scales
            If dlg.ShowDialog(Me) = DialogResult.OK Then
                Scales = dlg.Scales
                If dlg.SelectedScale <> -1 Then
                    With Scales(dlg.SelectedScale)
                        cfg.Notes = .Notes
                        cfg.Instrument = .Instrument
                        cfg.NoteDuration = .NoteDuration
                    End With
                    ShowNotes()
                End If
            End If
        End Using
    End Sub

    Private Sub Form1_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        MIDI.CloseMIDIOut()
    End Sub

End Class

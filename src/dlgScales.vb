' Edits a working list of scale configurations in a dialog. The Scales setter fills ScaleListCopy
' with a Clone of each entry passed in, and the getter returns that same working list. Choosing an
' entry in lstScales sets SelectedScale and loads the entry into the edit controls. Each control's
' change handler then writes its value straight into that entry, but only after checking that the
' index is in range. StoreSettings writes every field at once on OK and after Add. Delete and
' Import rebuild the list box through FillScaleList and then reselect an entry.
Imports System.Windows.Forms

Public Class dlgScales

    ''' <summary>
    ''' The Scales getter returns this list itself, so the caller sees every edit made here,
    ''' including edits made before Cancel.
    ''' </summary>
    Public ScaleListCopy As New List(Of Form1.scaleCfg)
    ''' <summary>
    ''' Index of the entry being edited, shared by ScaleListCopy and lstScales; -1 means no entry is
    ''' selected.
    ''' </summary>
    Public SelectedScale As Integer = -1
    ''' <summary>
    ''' Folder of the last imported file, used as the starting folder the next time the import
    ''' dialog opens.
    ''' </summary>
    Private strActUserPath As String
    Private strActFileOpened As String

    Public Property Scales() As List(Of Form1.scaleCfg)
        Get
            Return ScaleListCopy
        End Get
        Set(ByVal value As List(Of Form1.scaleCfg))
            ' The list is cleared first, so setting the property again replaces the entries
            ' instead of adding to them.
            ScaleListCopy.Clear()
            For i As Integer = 0 To value.Count - 1
                ScaleListCopy.Add(value.Item(i).Clone)
            Next
            FillScaleList()
        End Set
    End Property

    ''' <summary>
    ''' Adds names in list order, so a list box index always equals the matching ScaleListCopy
    ''' index.
    ''' </summary>
    Private Sub FillScaleList()
        lstScales.Items.Clear()
        For i As Integer = 0 To ScaleListCopy.Count - 1
            lstScales.Items.Add(ScaleListCopy.Item(i).Name)
        Next
    End Sub

    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        ' If the notes box is empty, StoreSettings writes nothing.
        StoreSettings(SelectedScale) ' store last settings
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub dlgScales_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Item i is GM program i, so a combo index can be stored directly as Instrument. For
        ' example, i = 5 gives "005 - " followed by the name.
        For i As Integer = 0 To UBound(MIDIStructs.GMNames)
            cbInstrument.Items.Add(i.ToString("000 - ") + MIDIStructs.GMNames(i))
        Next
    End Sub

    Private Sub btnAddNew_Click(sender As Object, e As EventArgs) Handles btnAddNew.Click
        ' Selecting the new entry loads its default values into the controls, and StoreSettings
        ' then writes those control values back into it.
        ScaleListCopy.Add(New Form1.scaleCfg)
        lstScales.Items.Add(ScaleListCopy.Item(ScaleListCopy.Count - 1).Name)
        lstScales.SelectedIndex = ScaleListCopy.Count - 1
        StoreSettings(ScaleListCopy.Count - 1)

    End Sub

    Private Function PrepareNoteStr(strText As String) As String
        ' Each row maps a flat note name to its sharp equivalent, so that note conversion by name
        ' only ever receives sharps.
        Dim strcodes(,) As String = {{"Db", "C#"}, {"Eb", "D#"}, {"Gb", "F#"}, {"Ab", "G#"}, {"Bb", "A#"}}

        ' Uppercase first character
        strText = StrConv(strText, VbStrConv.ProperCase)
        ' replace invalid notes
        For i As Integer = 0 To UBound(strcodes)
            ' ProperCase capitalises every word. For example, "bb a" becomes "Bb A", and the
            ' replace then turns it into "A# A".
            strText = strText.Replace(strcodes(i, 0), strcodes(i, 1))
        Next
        Return strText
    End Function

    Private Sub btnDelScale_Click(sender As Object, e As EventArgs) Handles btnDelScale.Click
        ' With an empty list the index is forced to -1, so nothing is removed.
        If ScaleListCopy.Count = 0 Then ' support if list is empty
            SelectedScale = -1
        End If
        If SelectedScale <> -1 Then
            If MsgBox("Are you sure?", vbQuestion Or vbYesNo) = vbYes Then
                ' These resets still run against the old index, so the instrument and duration
                ' handlers write 0 and 500 into the entry that is removed just below.
                txtName.Text = ""
                txtNotes.Text = ""
                cbInstrument.SelectedIndex = 0
                numDuration.Value = 500
                ScaleListCopy.RemoveAt(SelectedScale)
                FillScaleList()
                ' Moves the selection to the entry before the deleted one. Deleting index 0 keeps
                ' 0, which now holds the next scale; deleting the last scale leaves -1.
                If SelectedScale > 0 Or ScaleListCopy.Count = 0 Then SelectedScale -= 1
                If lstScales.Items.Count > 0 Then
                    lstScales.SelectedIndex = SelectedScale
                End If
            End If
        End If
    End Sub

    Private Sub txtNotes_GotFocus(sender As Object, e As EventArgs) Handles txtNotes.GotFocus
        txtNotes.SelectAll()
    End Sub

    Private Sub txtNotes_DoubleClick(sender As Object, e As EventArgs) Handles txtNotes.DoubleClick
        txtNotes.SelectAll()
    End Sub

    ''' <summary>
    ''' The parameter hides the SelectedScale field. Nothing is written when the notes box is empty
    ''' or the index is outside 0 to Count-1.
    ''' </summary>
    Private Sub StoreSettings(SelectedScale As Integer)
        If (txtNotes.Text.Length <> 0) Then
            If SelectedScale < 0 Or SelectedScale > ScaleListCopy.Count - 1 Then
            Else
                With ScaleListCopy.Item(SelectedScale)
                    .Notes = Form1.ScaleStrToNotes(PrepareNoteStr(txtNotes.Text), Form1.ScalConvM.ByNames)
                    ' The notes are always sized to 8 elements. Five parsed notes (upper bound 4)
                    ' gain three default entries, and ten notes are cut down to the first eight.
                    If UBound(.Notes) < 7 Then
                        ReDim Preserve .Notes(7)
                    End If
                    If UBound(.Notes) > 7 Then
                        ReDim Preserve .Notes(7)
                    End If
                    .Name = txtName.Text
                    .Instrument = cbInstrument.SelectedIndex
                    .NoteDuration = numDuration.Value
                End With
            End If
        End If
    End Sub

    ''' <summary>
    ''' Only the notes are updated live here; the other fields have their own handlers.
    ''' </summary>
    Private Sub txtNotes_TextChanged(sender As Object, e As EventArgs) Handles txtNotes.TextChanged
        If SelectedScale < 0 Or SelectedScale > ScaleListCopy.Count - 1 Then
        ElseIf (txtNotes.Text.Length <> 0) Then
            With ScaleListCopy.Item(SelectedScale)
                .Notes = Form1.ScaleStrToNotes(PrepareNoteStr(txtNotes.Text), Form1.ScalConvM.ByNames)
                If UBound(.Notes) < 7 Then
                    ReDim Preserve .Notes(7)
                End If
                If UBound(.Notes) > 7 Then
                    ReDim Preserve .Notes(7)
                End If
            End With
        End If
    End Sub

    Private Sub cbInstrument_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cbInstrument.SelectedIndexChanged

        If SelectedScale < 0 Or SelectedScale > ScaleListCopy.Count - 1 Then
        Else

            ' The combo index is stored as the instrument number, matching the order in which the
            ' load event filled the list.
            ScaleListCopy.Item(SelectedScale).Instrument = cbInstrument.SelectedIndex
        End If
    End Sub

    Private Sub numDuration_ValueChanged(sender As Object, e As EventArgs) Handles numDuration.ValueChanged
        If SelectedScale < 0 Or SelectedScale > ScaleListCopy.Count - 1 Then
        Else
            ScaleListCopy.Item(SelectedScale).NoteDuration = numDuration.Value
        End If
    End Sub

    ''' <summary>
    ''' The name is written only when the notes box has text. The list box caption is updated later,
    ''' in txtName_LostFocus.
    ''' </summary>
    Private Sub txtName_TextChanged(sender As Object, e As EventArgs) Handles txtName.TextChanged
        If (txtNotes.Text.Length <> 0) Then
            If SelectedScale < 0 Or SelectedScale > ScaleListCopy.Count - 1 Then
            Else
                ScaleListCopy.Item(SelectedScale).Name = txtName.Text
            End If
        End If
    End Sub

    Private Sub cbInstrument_SelectionChangeCommitted(sender As Object, e As EventArgs) Handles cbInstrument.SelectionChangeCommitted
    End Sub

    Private Sub ImportScaleToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ImportScaleToolStripMenuItem.Click
        With New System.Windows.Forms.OpenFileDialog
            .Filter = "XML Config File (*.xml)|*.xml"
            .FilterIndex = 0
            .Multiselect = False
            ' Only one existing XML file can be chosen.
            .CheckFileExists = True

            If IO.Directory.Exists(strActUserPath) Then
                .InitialDirectory = strActUserPath
            End If

            If .ShowDialog() = Windows.Forms.DialogResult.OK Then
                ' save the User-xml's dir
                strActUserPath = IO.Path.GetDirectoryName(.FileName)
                strActFileOpened = IO.Path.GetFileName(.FileName)
                Dim cfgtmp As New Form1.clsCfg
                ' The file is read as a full configuration, and only its notes, duration and
                ' instrument are taken into the new scale.
                Form1.ReadCfg(cfgtmp, .FileName)
                ScaleListCopy.Add(New Form1.scaleCfg)
                ' The copy loop below reads cfgtmp.Notes up to the new entry's upper bound, so
                ' padding makes sure indexes 0 to 7 exist.
                If UBound(cfgtmp.Notes) < 7 Then
                    ReDim Preserve cfgtmp.Notes(7)
                End If
                With ScaleListCopy.Item(ScaleListCopy.Count - 1)
                    For i As Integer = 0 To UBound(.Notes)
                        .Notes(i) = cfgtmp.Notes(i)
                    Next
                    .NoteDuration = cfgtmp.NoteDuration
                    .Instrument = cfgtmp.Instrument
                    ' Every imported scale gets this fixed name, which the user can edit
                    ' afterwards.
                    .Name = "User Scale"
                End With
                ' fill selection list:
                FillScaleList()
                ' Selecting the new last entry loads it into the controls.
                lstScales.SelectedIndex = ScaleListCopy.Count - 1
            End If
        End With
    End Sub

    Private Sub lstScales_SelectedIndexChanged(sender As Object, e As EventArgs) Handles lstScales.SelectedIndexChanged
        SelectedScale = lstScales.SelectedIndex
        If SelectedScale <> -1 Then
            txtName.Text = ScaleListCopy.Item(SelectedScale).Name
            ' Setting this text fires txtNotes_TextChanged with SelectedScale already updated, so
            ' the displayed string is parsed back into the same entry's notes.
            txtNotes.Text = Form1.NotesToScaleStr(ScaleListCopy.Item(SelectedScale).Notes, Form1.ScalConvM.ByNames)
            cbInstrument.SelectedIndex = ScaleListCopy.Item(SelectedScale).Instrument
            numDuration.Value = ScaleListCopy.Item(SelectedScale).NoteDuration
        Else
            ' With no selection the controls fall back to their defaults; the change handlers
            ' ignore them because the index is -1.
            txtName.Text = ""
            txtNotes.Text = ""
            cbInstrument.SelectedIndex = 0
            numDuration.Value = 500
        End If
    End Sub

    Private Sub txtName_LostFocus(sender As Object, e As EventArgs) Handles txtName.LostFocus
        If SelectedScale <> -1 Then
            ' The list caption is updated only when focus leaves the name box, not on every
            ' keystroke.
            lstScales.Items.Item(SelectedScale) = txtName.Text
        End If
    End Sub

    Private Sub txtName_GotFocus(sender As Object, e As EventArgs) Handles txtName.GotFocus
        ' Focus selects the whole name so that typing replaces it.
        txtName.SelectAll()
    End Sub

    Private Sub txtName_DoubleClick(sender As Object, e As EventArgs) Handles txtName.DoubleClick
        txtName.SelectAll()
    End Sub
End Class

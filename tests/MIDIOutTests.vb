''' <summary>
''' Exercises MIDIOut directly, without a form, and reads back the log to see which messages reach a
''' device. A handler on MIDIActivity counts how often the activity event fires. The tests cover
''' data bytes out of range, opening a second device while one is open, and SendLongMSG turning each
''' character into one byte.
''' </summary>
Public Class MIDIOutTests

    <Fact>
    Public Sub ShortMessagesReachOnlyAnOpenDeviceWithDataBytesInRange()
        Dim strLog As String = NewLog(2)
        Dim nActivity As Integer = 0
        Dim midi As New MIDIOut
        AddHandler midi.MIDIActivity, Sub(lit) nActivity += 1
        Assert.Equal({"Stand-in MIDI Out 1", "Stand-in MIDI Out 2"}, midi.GetDevNames)

        midi.SendShortMSG(&H90, 0, 60, 100)
        midi.OpenMIDIOut(0)
        midi.SendShortMSG(&H90, 1, 60, 100)
        midi.SendShortMSG(&H90, 0, 128, 100)
        midi.SendShortMSG(&H90, 0, 60, -1)
        ' The second device is gone before a refresh, so opening it fails.
        Environment.SetEnvironmentVariable("WINMM_DEVICES", "1")
        midi.OpenMIDIOut(1)
        midi.SendShortMSG(&H90, 0, 60, 100)

        ' Only the channel-1 note-on is logged, as 91. The first send comes before any open, 128
        ' and -1 lie outside 0 to 127, and the last send follows an open that failed after closing
        ' the first device.
        Assert.Equal({"Stand-in MIDI Out 1: open", "Stand-in MIDI Out 1: 91 3C 64", "Stand-in MIDI Out 1: close"}, LogLines(strLog))
        Assert.Equal(1, nActivity)
    End Sub

    <Fact>
    Public Sub ReopeningClosesThePreviousDevice()
        Dim strLog As String = NewLog(2)
        Dim midi As New MIDIOut
        midi.OpenMIDIOut(0)
        midi.OpenMIDIOut(1)
        midi.Reset()
        midi.CloseMIDIOut()
        midi.Reset()

        Assert.Equal({"Stand-in MIDI Out 1: open", "Stand-in MIDI Out 1: close", "Stand-in MIDI Out 2: open",
                      "Stand-in MIDI Out 2: reset", "Stand-in MIDI Out 2: close"}, LogLines(strLog))
    End Sub

    <Fact>
    Public Sub SendLongMSGSendsOneBytePerCharacter()
        Dim strLog As String = NewLog(1)
        Dim midi As New MIDIOut
        midi.OpenMIDIOut(0)
        midi.SendLongMSG(ChrW(&HF0) & ChrW(&H7E) & ChrW(&H7F) & ChrW(9) & ChrW(1) & ChrW(&HF7))

        Assert.Equal("Stand-in MIDI Out 1: F0 7E 7F 09 01 F7", LogLines(strLog).Last)
    End Sub

End Class

' Wraps the Windows winmm MIDI output API so that one output device at a time can be listed,
' opened, sent messages and closed. The constructor enumerates devices into a compacted array of
' MIDIOutDev slots and a parallel name list. The caller picks a slot index from that list and
' passes it to OpenMIDIOut. The send and reset methods act on the slot held in iActDevice and do
' nothing while no device is open, and each one that reaches an open device raises MIDIActivity
' with True.
Imports System.Runtime.InteropServices
Imports System.Collections.Generic

Public Class MIDIOut

    ''' <summary>
    ''' Sequential layout mirrors the header winmm reads for long messages; strData points at
    ''' unmanaged memory holding the bytes to send, and nBufferLen is their count.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential)> Public Structure MIDIHDR
        Public strData As IntPtr
        Public nBufferLen As Integer
        Public nBytesRecorded As Integer
        Public nUser As Integer
        Public nFlags As Integer
        Public nNext As Integer
        Public nReserved As Integer
    End Structure

    ''' <summary>
    ''' Filled by the ANSI midiOutGetDevCapsA entry point: 2+2+4 bytes, a 32-byte name, four 2-byte
    ''' fields and a 4-byte flag word sum to the 52 bytes in MIDIOUTCAPSLEN.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential)> Public Structure MIDIOUTCAPS
        Public ManuID As Short
        Public ProdID As Short
        Public DriverVer As Integer
        <MarshalAs(UnmanagedType.ByValTStr, SizeConst:=MAXPNAMELEN)> Public Name As String
        Public Technology As MIDITechnology
        Public Voices As Short
        Public Notes As Short
        Public Channels As Short
        Public Support As SupportFlags
    End Structure

    ''' <summary>
    ''' DevNum is the winmm device ID, and it can differ from the slot's index in MOutDevs when an
    ''' earlier device failed to report its capabilities.
    ''' </summary>
    Public Structure MIDIOutDev
        Public DevNum As Integer
        Public hMidi As IntPtr
        Public OutCaps As MIDIOUTCAPS
        Public Opened As Boolean
    End Structure

    Private Const MAXPNAMELEN As Integer = 32
    Private Const MIDIOUTCAPSLEN As Integer = 52
    Private Const NO_DEVICE As Integer = -1
    Private Const MIDIERR_STILLPLAYING As Integer = 65
    Private Const Msg_No_OutDevs As String = "No MIDI Output Devices available."

    ''' <summary>
    ''' Slot index in MOutDevs of the open device, or NO_DEVICE; every send and reset method checks
    ''' it first.
    ''' </summary>
    Dim iActDevice As Integer = NO_DEVICE
    Dim MOutDevs() As MIDIOutDev
    ''' <summary>
    ''' Holds the highest winmm device ID during enumeration, which is one less than the device
    ''' count and -1 when there are no devices.
    ''' </summary>
    Dim nDevs As Integer = 0
    ''' <summary>
    ''' Gets one name per slot that kept its capabilities, in slot order, so name index i matches
    ''' MOutDevs(i).
    ''' </summary>
    Dim DevNameList As New List(Of String)

    Public Enum MMSysErrors As Integer
        NoError = 0
        UnspecError = 1
        BadDeviceID = 2
        NotEnabled = 3
        DeviceAlreadyAllocated = 4
        InvalidHandle = 5
        NoDriver = 6
        NoMem = 7
        NotSupported = 8
        BadErrNum = 9
        InvalidFlag = 10
        InvalidParam = 11
        HandleBusy = 12
        InvalidAlias = 13
        BadDB = 14
        KeyNotFound = 15
        ReadError = 16
        WriteError = 17
        DeleteError = 18
        RegistryValueNotFound = 19
        NoDriverCallback = 20
        LastError = 20
        MoreData = 21
    End Enum

    Public Enum MIDITechnology As Short
        MIDIPort = 1
        Synth = 2
        SQSynth = 3
        FMSynth = 4
        Mapper = 5
        WaveTable = 6
        SoftSynth = 7
    End Enum

    Public Enum SupportFlags As Integer
        Volume = &H1
        LRVolume = &H2
        Cache = &H4
        Stream = &H8
    End Enum

    <DllImport("winmm.dll", SetLastError:=True, CharSet:=CharSet.Auto)> _
    Public Shared Function midiOutGetNumDevs() As Integer
    End Function

    <DllImport("winmm.dll", EntryPoint:="midiOutGetDevCapsA", SetLastError:=True, CharSet:=CharSet.Auto)> _
    Public Shared Function midiOutGetDevCaps(ByVal uDeviceID As Integer, ByRef lpCaps As MIDIOUTCAPS, ByVal uSize As Integer) As Integer
    End Function

    <DllImport("winmm.dll", SetLastError:=True, CharSet:=CharSet.Auto)> _
    Public Shared Function midiOutGetID(ByVal hMidiOut As IntPtr, ByRef lpDeviceID As Integer) As Integer
    End Function

    <DllImport("winmm.dll", SetLastError:=True, CharSet:=CharSet.Auto)> _
    Public Shared Function midiOutGetErrorText(ByVal err As Integer, <MarshalAs(UnmanagedType.VBByRefStr)> ByRef lpText As String, ByVal uSize As Integer) As Integer
    End Function

    <DllImport("winmm.dll", SetLastError:=True, CharSet:=CharSet.Auto)> _
    Public Shared Function midiOutOpen(ByRef lphMidiOut As IntPtr, ByVal uDeviceID As Integer, ByVal dwCallback As Integer, ByVal dwInstance As Integer, ByVal dwFlags As Integer) As Integer
    End Function

    <DllImport("winmm.dll", SetLastError:=True, CharSet:=CharSet.Auto)> _
    Public Shared Function midiOutClose(ByVal hMidiOut As IntPtr) As Integer
    End Function

    <DllImport("winmm.dll", SetLastError:=True, CharSet:=CharSet.Auto)> _
    Public Shared Function midiOutPrepareHeader(ByVal hMidiOut As IntPtr, ByRef lpMidiOutHdr As MIDIHDR, ByVal uSize As Integer) As MMSysErrors
    End Function


    <DllImport("winmm.dll", SetLastError:=True, CharSet:=CharSet.Auto)> _
    Public Shared Function midiOutUnprepareHeader(ByVal hMidiOut As IntPtr, ByRef lpMidiOutHdr As MIDIHDR, ByVal uSize As Integer) As Integer
    End Function

    <DllImport("winmm.dll", SetLastError:=True, CharSet:=CharSet.Auto)> _
    Public Shared Function midiOutLongMsg(ByVal hMidiOut As IntPtr, ByRef lpMidiOutHdr As MIDIHDR, ByVal uSize As Integer) As Integer
    End Function

    <DllImport("winmm.dll", SetLastError:=True, CharSet:=CharSet.Auto)> _
    Public Shared Function midiOutMessage(ByVal hMidiOut As IntPtr, ByVal msg As Integer, ByVal dw1 As Integer, ByVal dw2 As Integer) As Integer
    End Function

    <DllImport("winmm.dll", SetLastError:=True, CharSet:=CharSet.Auto)> _
    Public Shared Function midiOutShortMsg(ByVal hMidiOut As IntPtr, ByVal dwMsg As Integer) As Integer
    End Function

    <DllImport("winmm.dll", SetLastError:=True, CharSet:=CharSet.Auto)> _
    Public Shared Function midiOutReset(ByVal hMidiOut As IntPtr) As MMSysErrors
    End Function

    ''' <summary>
    ''' Raised only with True in this class, after each send or reset that reaches an open device.
    ''' </summary>
    Public Event MIDIActivity(ByVal Lit As Boolean)

    Public Sub New()
        GetAllDevs()
    End Sub

    ''' <summary>
    ''' Slots are compacted because cnt only advances on success, so a failed query leaves its slot
    ''' to be overwritten by the next device. For example, with three devices where ID 1 fails,
    ''' nDevs is 2, slot 0 gets ID 0, slot 1 is written by ID 1 and then by ID 2, cnt ends at 2, and
    ''' the array is trimmed to two slots.
    ''' </summary>
    Private Sub GetAllDevs()
        Dim ret As Integer
        Dim cnt As Integer
        Dim i As Integer

        DevNameList.Clear()
        nDevs = midiOutGetNumDevs() - 1
        ' Preserve keeps hMidi and Opened in existing slots across a refresh; only OutCaps and
        ' DevNum are rewritten. An open device whose slot is cut off is closed first.
        If iActDevice > nDevs Then CloseMIDIOut()
        ReDim Preserve MOutDevs(nDevs)
        cnt = 0
        For i = 0 To nDevs
            With MOutDevs(cnt)
                ret = midiOutGetDevCaps(i, .OutCaps, MIDIOUTCAPSLEN)
                .DevNum = i
                If ret = MMSysErrors.NoError Then
                    DevNameList.Add(.OutCaps.Name)
                    cnt = cnt + 1
                End If
            End With
        Next
        If cnt = 0 Then
            MsgBox(Msg_No_OutDevs)
        End If

        ' After the loop i is nDevs + 1, the number of IDs tried, so this trims only when some
        ' device failed; with zero devices i stays 0 and nothing is trimmed.
        If i > cnt Then
            If iActDevice > cnt - 1 Then CloseMIDIOut()
            ReDim Preserve MOutDevs(cnt - 1)
        End If


    End Sub

    Public Sub RefreshMidiList()
        GetAllDevs()
    End Sub

    ''' <summary>
    ''' nPort is a slot index matching the position in GetDevNames, not a winmm ID, and an index
    ''' outside MOutDevs throws. Any open device is closed first, and iActDevice changes only if the
    ''' open succeeds, so a failed open leaves no device active.
    ''' </summary>
    Public Sub OpenMIDIOut(ByVal nPort As Integer)
        If iActDevice <> NO_DEVICE Then
            CloseMIDIOut()
        End If
        With MOutDevs(nPort)
            ' Zero callback and flags open the device with no notification callback; the handle is
            ' written back into the slot through ByRef.
            .Opened = midiOutOpen(.hMidi, .DevNum, 0, 0, 0) = MMSysErrors.NoError
        End With
        If MOutDevs(nPort).Opened Then iActDevice = nPort
    End Sub

    ''' <summary>
    ''' Does nothing when no device is open; otherwise it closes the handle and clears both the
    ''' slot's Opened flag and iActDevice.
    ''' </summary>
    Public Sub CloseMIDIOut()
        If iActDevice <> NO_DEVICE Then
            With MOutDevs(iActDevice)
                midiOutClose(.hMidi)
                .Opened = False
            End With
            iActDevice = NO_DEVICE
        End If
    End Sub

    Public Sub Reset()
        If iActDevice <> NO_DEVICE Then
            midiOutReset(MOutDevs(iActDevice).hMidi)
            RaiseEvent MIDIActivity(True)
        End If
    End Sub

    ''' <summary>
    ''' The string is copied to unmanaged memory as ANSI and sent as one buffer of strData.Length
    ''' bytes, one byte per character, so a complete message such as a SysEx block goes out in a
    ''' single call.
    ''' </summary>
    Public Sub SendLongMSG(ByVal strData As String)
        Dim myhdr As MIDIHDR

        If iActDevice <> NO_DEVICE Then
            myhdr.nBufferLen = strData.Length
            myhdr.strData = Marshal.StringToHGlobalAnsi(strData)
            ' The header must be prepared before midiOutLongMsg and unprepared afterwards, in this
            ' order; the data stays allocated until winmm has finished sending it.
            midiOutPrepareHeader(MOutDevs(iActDevice).hMidi, myhdr, Marshal.SizeOf(myhdr))
            midiOutLongMsg(MOutDevs(iActDevice).hMidi, myhdr, Marshal.SizeOf(myhdr))
            ' Spins without sleeping until winmm stops reporting the buffer as still playing, so
            ' the call blocks until the whole message has gone out, and only then is the memory
            ' freed.
            Do While midiOutUnprepareHeader(MOutDevs(iActDevice).hMidi, myhdr, Marshal.SizeOf(myhdr)) = MIDIERR_STILLPLAYING : Loop
            Marshal.FreeHGlobal(myhdr.strData)
            RaiseEvent MIDIActivity(True)
        End If
    End Sub

    Public Sub SendShortMSG(ByVal nType As Integer, ByVal nChannel As Integer, ByVal nData1 As Integer, ByVal nData2 As Integer)

        If iActDevice <> NO_DEVICE Then
            ' Only the two data bytes are range-checked to 0..127; a value outside that range
            ' drops the message with no event, while nType and nChannel are added as given.
            If Not (nData1 < 0 Or nData1 > 127) And Not (nData2 < 0 Or nData2 > 127) Then
                ' The low byte is type plus channel, then data1, then data2. For example, &H90 + 0
                ' + 60*&H100 + 100*&H10000 = &H643C90.
                midiOutShortMsg(MOutDevs(iActDevice).hMidi, nType + nChannel + nData1 * &H100 + nData2 * &H10000)
                RaiseEvent MIDIActivity(True)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Returns the internal list itself, not a copy, so a later RefreshMidiList clears and refills
    ''' the same object the caller holds.
    ''' </summary>
    Public ReadOnly Property GetDevNames() As List(Of String)
        Get
            Return DevNameList
        End Get
    End Property

End Class

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Points the winmm stand-in at a fresh log and drives forms the way their message loop would.
''' </summary>
Module StandIn

    Public Function NewLog(ByVal nDevices As Integer) As String
        Dim strLog As String = IO.Path.GetTempFileName()
        Environment.SetEnvironmentVariable("WINMM_LOG", strLog)
        Environment.SetEnvironmentVariable("WINMM_DEVICES", nDevices.ToString)
        Return strLog
    End Function

    Public Function LogLines(ByVal strLog As String) As String()
        Return IO.File.ReadAllLines(strLog)
    End Function

    ''' <summary>
    ''' Pumps messages until cond holds, for 5 seconds at most.
    ''' </summary>
    Public Sub PumpUntil(ByVal cond As Func(Of Boolean))
        Dim tEnd As Date = Now.AddSeconds(5)
        Do Until cond() OrElse Now > tEnd
            Application.DoEvents()
            Threading.Thread.Sleep(10)
        Loop
    End Sub

    ''' <summary>
    ''' Runs action on the open form of type T as soon as a modal loop shows it.
    ''' </summary>
    Public Sub WhenOpen(Of T As Form)(ByVal action As Action(Of T))
        Dim tmr As New Timer With {.Interval = 50}
        AddHandler tmr.Tick, Sub()
                                 Dim frm As T = Application.OpenForms.OfType(Of T).FirstOrDefault
                                 If frm IsNot Nothing Then
                                     tmr.Stop()
                                     action(frm)
                                 End If
                             End Sub
        tmr.Start()
    End Sub

    Public Function NoteLabels(ByVal frm As Form1) As String
        Return String.Join(" ", {frm.btnNote0, frm.btnNote1, frm.btnNote2, frm.btnNote3, frm.btnNote4, frm.btnNote5, frm.btnNote6, frm.btnNote7}.Select(Function(b) b.Text))
    End Function

End Module

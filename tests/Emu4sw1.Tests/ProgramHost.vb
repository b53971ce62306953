Imports System.Threading

''' <summary>
''' Runs Emu4sw1 in a child process as the program runs itself (My.MyApplication's Main, FrmMain as
''' the main window), with this test program's folder as the program's folder, and clicks through
''' one job from a second thread as a user would, printing what the job's window shows. The tests
''' start it with SerialLine.RunProgram.
''' </summary>
Module ProgramHost

    ''' <summary>
    ''' The script thread is a background thread, so it cannot keep the process alive by itself. The
    ''' program's Main runs the forms and their message loop on this thread.
    ''' </summary>
    Sub Main(ByVal args As String())
        Dim thdScript As New Thread(Sub() RunScript(args(0)))
        thdScript.IsBackground = True
        thdScript.Start()
        Emu4sw1.My.MyApplication.Main(args)
    End Sub

    ''' <summary>
    ''' This runs off the forms' thread, so controls are read or clicked through Invoke or
    ''' BeginInvoke, and waits poll with sleeps. Every job ends with the main window's Exit click.
    ''' </summary>
    Private Sub RunScript(ByVal strJob As String)
        Dim frmMain As FrmMain = WaitForm(Of FrmMain)()
        Select Case strJob
            Case "monitor"
                Click(frmMain, frmMain.butRealTime)
                Dim frmMonitor As FrmRealTimeMonitoring = WaitForm(Of FrmRealTimeMonitoring)()
                Dim blnOffThread As Boolean = False
                ' InvokeRequired is true when the handler runs on a thread other than the grid's.
                ' The flag therefore records whether any cell change came from another thread.
                AddHandler frmMonitor.dgvDataList.CellValueChanged, Sub() blnOffThread = blnOffThread Or frmMonitor.dgvDataList.InvokeRequired
                Click(frmMonitor, frmMonitor.btnStart)
                ' Waits until no row has an empty column 4, reading the grid on the form's thread.
                WaitUntil(Function() frmMonitor.Invoke(Function() RowsOf(frmMonitor.dgvDataList, 4).All(Function(r) r <> "")))
                Print(frmMonitor, frmMonitor.dgvDataList, 0, 1, 5, 6)
                If blnOffThread Then Console.WriteLine("CELLS WRITTEN OFF THE FORM'S THREAD")
                Click(frmMonitor, frmMonitor.btnStop)
                Click(frmMonitor, frmMonitor.btnClose)
            Case "acquire", "lastresult"
                Click(frmMain, frmMain.butDataAcq)
                Dim frmAcq As FrmDataAcquisition = WaitForm(Of FrmDataAcquisition)()
                ' "acquire" checks the minute option and "lastresult" the hour option. Only
                ' "acquire" waits for LastResult.csv before opening the result view.
                frmAcq.Invoke(Sub() frmAcq.rdoMinute.Checked = (strJob = "acquire"))
                frmAcq.Invoke(Sub() frmAcq.rdoHour.Checked = (strJob <> "acquire"))
                Click(frmAcq, frmAcq.butStart)
                If strJob = "acquire" Then
                    WaitUntil(Function() File.Exists("LastResult.csv"))
                End If
                Click(frmAcq, frmAcq.butResult)
                Dim frmView As FrmLastResultView = WaitForm(Of FrmLastResultView)()
                Console.WriteLine("TIME|" & CStr(frmView.Invoke(Function() frmView.txtLastExecTime.Text)))
                Print(frmView, frmView.dgdvLastResult, 0, 1, 2)
                Click(frmView, frmView.btnClose)
                Click(frmAcq, frmAcq.butStop)
                Click(frmAcq, frmAcq.butClose)
        End Select
        Click(frmMain, frmMain.butExit)
    End Sub

    Private Function WaitForm(Of T As Form)() As T
        Dim frmFound As T = Nothing
        WaitUntil(Function()
                      frmFound = Application.OpenForms.OfType(Of T)().FirstOrDefault(Function(f) f.Visible)
                      Return frmFound IsNot Nothing
                  End Function)
        ' Gives the form half a second after it becomes visible before the script uses it.
        Thread.Sleep(500)
        Return frmFound
    End Function

    Private Sub WaitUntil(ByVal fncDone As Func(Of Boolean))
        ' Each wait gets ninety seconds. On timeout the process prints TIMEOUT and
        ' Environment.Exit ends it with code 2, the program included.
        Dim dtLimit As Date = Now.AddSeconds(90)
        Do Until fncDone()
            If Now > dtLimit Then
                Console.WriteLine("TIMEOUT")
                Environment.Exit(2)
            End If
            Thread.Sleep(200)
        Loop
    End Sub

    ''' <summary>Clicks as a user does: the click returns at once, a dialog it opens stays open.</summary>
    Private Sub Click(ByVal frm As Form, ByVal btn As Button)
        ' The click is posted, so this thread does not wait while a modal dialog it opens runs;
        ' the sleep gives the click time to take effect.
        frm.BeginInvoke(New MethodInvoker(AddressOf btn.PerformClick))
        Thread.Sleep(500)
    End Sub

    Private Function RowsOf(ByVal dgv As DataGridView, ByVal intColumn As Integer) As String()
        Return dgv.Rows.Cast(Of DataGridViewRow)().Select(Function(r) CStr(r.Cells(intColumn).FormattedValue)).ToArray()
    End Function

    ''' <summary>Prints each row's cells and back colour: ROW|cell|...|colour.</summary>
    Private Sub Print(ByVal frm As Form, ByVal dgv As DataGridView, ByVal ParamArray intColumns As Integer())
        frm.Invoke(Sub()
                       For Each row As DataGridViewRow In dgv.Rows
                           ' Color.Name gives a known colour's name, otherwise its ARGB value in
                           ' hex digits.
                           Console.WriteLine("ROW|" & String.Join("|", intColumns.Select(Function(c) CStr(row.Cells(c).FormattedValue))) & "|" & row.DefaultCellStyle.BackColor.Name)
                       Next
                   End Sub)
    End Sub

End Module

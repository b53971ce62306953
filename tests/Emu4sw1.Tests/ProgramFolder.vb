Imports System.Reflection
Imports System.Threading

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' The test's output folder is the program's folder (xunit.runner.json turns shadow copying off,
''' so My.Application.Info.DirectoryPath is that folder) and the current directory, as the program
''' is started in it: the build copies Language/ and ConfigInfo.xml there, the tests write what
''' each job needs.
''' </summary>
Friend Module ProgramFolder

    Friend ReadOnly Property Dir As String
        Get
            Return AppDomain.CurrentDomain.BaseDirectory
        End Get
    End Property

    ''' <summary>A single-circuit meter: voltage scaled by the point, energy by the multiplier register 200.</summary>
    Friend Const C_MODEL_0001 As String = _
        "<ModelInfo><ProductName>Power meter</ProductName><ModelName>PM-1</ModelName>" & _
        "<MultiplierItems><Item id=""1""><RegisterAddress>200</RegisterAddress></Item></MultiplierItems>" & _
        "<ConfigItems><Item id=""1""><SubItem id=""1""><Name>Mode</Name><RegisterAddress>10</RegisterAddress><RegisterLength>1</RegisterLength>" & _
        "<SetType>0</SetType><DefaultValue>0</DefaultValue><Unit /><ListItems><ListItem id=""1""><Display>Normal</Display><Value>0</Value>" & _
        "</ListItem><ListItem id=""2""><Display>Fast</Display><Value>1</Value></ListItem></ListItems></SubItem></Item><Item id=""2""><SubItem id=""1""><Name>CT</Name><RegisterAddress>11</RegisterAddress>" & _
        "<RegisterLength>1</RegisterLength><SetType>1</SetType><MinimumValue>1</MinimumValue><MaximumValue>6000</MaximumValue><DefaultValue>5</DefaultValue>" & _
        "<Unit>A</Unit></SubItem></Item></ConfigItems><MeasureItems><Item id=""1""><Name>Voltage</Name><RegisterAddress>100</RegisterAddress>" & _
        "<RegisterLength>1</RegisterLength><MeasureType>0</MeasureType><Unit>V</Unit><MultiplierId>0</MultiplierId></Item>" & _
        "<Item id=""2""><Name>Energy</Name><RegisterAddress>102</RegisterAddress><RegisterLength>2</RegisterLength><MeasureType>1</MeasureType>" & _
        "<Unit>kWh</Unit><MultiplierId>1</MultiplierId><MaximumCountValue>99999999</MaximumCountValue></Item></MeasureItems></ModelInfo>"

    ''' <summary>Writes Language.set, a configuration and one model, removes the logs of earlier tests, and makes the folder current.</summary>
    Friend Sub Prepare(ByVal strConfigXml As String)
        Directory.SetCurrentDirectory(Dir)
        SynchronizationContext.SetSynchronizationContext(New WindowsFormsSynchronizationContext())
        File.WriteAllText(Path.Combine(Dir, "Language.set"), "0409")
        File.WriteAllText(Path.Combine(Dir, "ConfigInfo.xml"), strConfigXml)
        If Directory.Exists(Path.Combine(Dir, "LogData")) Then Directory.Delete(Path.Combine(Dir, "LogData"), True)
        File.Delete(Path.Combine(Dir, "LastResult.csv"))
        Dim strModels As String = Path.Combine(Dir, "Language", "0409", "Models")
        If Directory.Exists(strModels) Then Directory.Delete(strModels, True)
        Directory.CreateDirectory(strModels)
        File.WriteAllText(Path.Combine(strModels, "0001.xml"), C_MODEL_0001)
    End Sub

    Friend Function Config(ByVal strPortNo As String, ByVal strTerminals As String) As String
        Return "<?xml version=""1.0"" encoding=""utf-8""?><ConfigInfo><CommSettings>" & _
            "<CommPortNo>" & strPortNo & "</CommPortNo><CommBaudrate>19200</CommBaudrate><CommStopBit>1</CommStopBit>" & _
            "<CommParity>2</CommParity><CommSendWait>50</CommSendWait><CommTimeout>1</CommTimeout><CommRetry>1</CommRetry>" & _
            "</CommSettings><Terminals>" & strTerminals & "</Terminals></ConfigInfo>"
    End Function

    ''' <summary>Runs the program's own start-up (My.MyApplication's Startup handler).</summary>
    Friend Sub RunStartup()
        Dim app As Emu4sw1.My.MyApplication = Emu4sw1.My.MyProject.Application
        Dim startup As MethodInfo = GetType(Emu4sw1.My.MyApplication).GetMethod("MyApplication_Startup", BindingFlags.NonPublic Or BindingFlags.Instance)
        Dim args As New ApplicationServices.StartupEventArgs(New ObjectModel.ReadOnlyCollection(Of String)(New String() {}))
        startup.Invoke(app, New Object() {app, args})
    End Sub

End Module

''' <summary>
''' Answers the program's dialogs: a timer on the test's thread hands each form that opens,
''' message boxes included, to the test's answer, and keeps the message boxes' texts.
''' </summary>
Friend Class FormDriver
    Implements IDisposable

    Private WithEvents mTimer As New System.Windows.Forms.Timer With {.Interval = 100}
    Private ReadOnly mAnswer As Action(Of Form)
    Private ReadOnly mSeen As New List(Of Form)
    Public ReadOnly Texts As New List(Of String)

    Public Sub New(ByVal answer As Action(Of Form))
        mAnswer = answer
        mSeen.AddRange(Application.OpenForms.Cast(Of Form))
        mTimer.Start()
    End Sub

    Private Sub mTimer_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles mTimer.Tick
        For Each frm As Form In Application.OpenForms.Cast(Of Form).ToList()
            If frm.Visible AndAlso Not mSeen.Contains(frm) Then
                mSeen.Add(frm)
                ' Mono's message box draws its text, which it keeps in the field msgbox_text.
                Dim fldText As FieldInfo = frm.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)
                If fldText IsNot Nothing Then Texts.Add(CStr(fldText.GetValue(frm)))
                ' Posted, so that the tick ends and the timer goes on ticking in a dialog the
                ' answer opens.
                Dim frmSeen As Form = frm
                frm.BeginInvoke(New MethodInvoker(Sub() mAnswer(frmSeen)))
            End If
        Next
    End Sub

    ''' <summary>Answers a save dialog with a file's full path, as a user types it and clicks Save.</summary>
    Public Shared Sub SaveAs(ByVal dlg As Form, ByVal strFile As String)
        dlg.Controls.OfType(Of ComboBox)().First(Function(c) Not c.Text.StartsWith("*")).Text = strFile
        dlg.Controls.OfType(Of Button)().First(Function(b) b.Text = "Save").PerformClick()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        mTimer.Stop()
        mTimer.Dispose()
    End Sub

End Class

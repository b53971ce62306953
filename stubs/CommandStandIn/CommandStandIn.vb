''' <summary>
''' Stand-in for the Windows command interpreter (%ComSpec%) and the task scheduler behind it (host
''' programs: not rebuilt). It does the work of the only commands the programs send:
'''   /c SCHTASKS /CREATE ... /TN name /TR command ... /SC MINUTE|HOURLY ...   registers a task
'''   /c SCHTASKS /QUERY /NH [| FIND "text" /C]                                lists the tasks, or counts the lines holding text
'''   /c SCHTASKS /DELETE /TN name /F                                          removes a task
''' with exit code 0 on success. The tasks are kept in SchTasks.txt beside this program, one
''' "name|schedule|command" line each; nothing is run on a schedule.
''' </summary>
Module CommandStandIn

    Function Main(ByVal args As String()) As Integer
        Dim strTaskFile As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "SchTasks.txt")
        Dim lstTasks As List(Of String) = If(File.Exists(strTaskFile), File.ReadAllLines(strTaskFile).ToList(), New List(Of String))
        Dim lstArgs As List(Of String) = args.ToList()
        Dim intSchTasks As Integer = lstArgs.FindIndex(Function(a) a.ToUpper() = "SCHTASKS")
        If intSchTasks < 0 OrElse intSchTasks + 1 >= lstArgs.Count Then
            Console.Error.WriteLine("not supported: " & String.Join(" ", args))
            Return 1
        End If
        Dim strName As String = ValueOf(lstArgs, "/TN")
        Select Case lstArgs(intSchTasks + 1).ToUpper()
            Case "/CREATE"
                lstTasks.RemoveAll(Function(t) t.Split("|"c)(0) = strName)
                lstTasks.Add(strName & "|" & ValueOf(lstArgs, "/SC") & "|" & ValueOf(lstArgs, "/TR"))
                File.WriteAllLines(strTaskFile, lstTasks)
                Console.WriteLine("SUCCESS: The scheduled task """ & strName & """ has successfully been created.")
                Return 0
            Case "/QUERY"
                Dim lstLines As List(Of String) = lstTasks.Select(Function(t) t.Split("|"c)(0).PadRight(40) & "N/A                    Ready").ToList()
                Dim intFind As Integer = lstArgs.FindIndex(Function(a) a.ToUpper() = "FIND")
                If intFind < 0 Then
                    lstLines.ForEach(AddressOf Console.WriteLine)
                    Return 0
                End If
                Dim intCount As Integer = lstLines.Where(Function(l) l.Contains(lstArgs(intFind + 1))).Count()
                Console.WriteLine(intCount)
                Return If(intCount > 0, 0, 1)
            Case "/DELETE"
                If lstTasks.RemoveAll(Function(t) t.Split("|"c)(0) = strName) = 0 Then
                    Console.Error.WriteLine("ERROR: The system cannot find the file specified.")
                    Return 1
                End If
                File.WriteAllLines(strTaskFile, lstTasks)
                Console.WriteLine("SUCCESS: The scheduled task """ & strName & """ was successfully deleted.")
                Return 0
        End Select
        Console.Error.WriteLine("not supported: " & String.Join(" ", args))
        Return 1
    End Function

    Private Function ValueOf(ByVal lstArgs As List(Of String), ByVal strOption As String) As String
        Dim intAt As Integer = lstArgs.FindIndex(Function(a) a.ToUpper() = strOption)
        Return If(intAt < 0 OrElse intAt + 1 >= lstArgs.Count, "", lstArgs(intAt + 1))
    End Function

End Module

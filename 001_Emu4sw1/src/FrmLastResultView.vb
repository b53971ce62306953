''' <summary>
''' Shows the results of the last execution, read through ClsLastResult, in a read-only three-column
''' grid with the execution time above it. Load translates the form, locks the grid against editing
''' and row resizing, and fills it through SetLastResult; the refresh button rebuilds it the same
''' way. Rows whose flag is not "0" are painted pink and the others white. Row selection is
''' suppressed so that only those colors show.
''' </summary>
Public Class FrmLastResultView

    ''' <summary>
    ''' Positions inside each record from GetLastResultData: a flag at 0, followed by the three
    ''' values shown in the grid columns.
    ''' </summary>
    Private Enum E_COL
        E_ROW_RESULT_FLG = 0
        E_ROW_MEASURE_POINT
        E_ROW_TERMINAL
        E_ROW_RESULT
    End Enum

    Private Const C_DELIMETED As String = ","

    ''' <summary>
    ''' At most this many records are shown; any beyond it are ignored.
    ''' </summary>
    Private Const C_MAX_ROW_CNT As Integer = 128

    Private Sub FrmLastResultView_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        Call gClsStrings.SetTranslationForm(Me)
        With Me.dgdvLastResult
            .ReadOnly = True
            .RowTemplate.Resizable = DataGridViewTriState.False
            .AllowUserToAddRows = False
            .AllowUserToDeleteRows = False
        End With

        Call SetLastResult()
    End Sub

    Private Sub DataGridView1_SelectionChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles dgdvLastResult.SelectionChanged
        '選択解除
        If Me.dgdvLastResult.CurrentRow IsNot Nothing Then
            ' Deselecting on every selection change, together with a transparent selection color,
            ' keeps the result colors visible.
            Me.dgdvLastResult.CurrentRow.Selected = False
        End If
        '背景色を変更
        Me.dgdvLastResult.DefaultCellStyle.SelectionBackColor = System.Drawing.Color.Transparent
    End Sub

    Private Sub SetLastResult()

        Dim objClsLastResult As New ClsLastResult
        Dim intCnt As Integer
        Dim i As Integer
        Dim strsResult() As String
        Dim iRet As Integer

        Dim strDatetime As DateTime

        Me.txtLastExecTime.Text = ""

        ' Rows are cleared and columns rebuilt on each call, so a refresh never appends to old
        ' data and the row indexes used below start at 0.
        Me.dgdvLastResult.Rows.Clear()
        Me.dgdvLastResult.ColumnCount = 3

        With Me.dgdvLastResult.Columns.Item(0)
            .HeaderText = gClsStrings.GetStrings("ID1202001")
            .Width = 370
            .DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
        End With

        With Me.dgdvLastResult.Columns.Item(1)
            .HeaderText = gClsStrings.GetStrings("ID1202002")
            .Width = 370
            .DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
        End With

        With Me.dgdvLastResult.Columns.Item(2)
            .HeaderText = gClsStrings.GetStrings("ID1202003")
            .Width = 100
            .DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
        End With

        iRet = objClsLastResult.ReadLastResultFile
        ' Return code 1 means there is no result to show and 2 means a read error. Both leave the
        ' grid with headers only, and any other value continues.
        If iRet = 1 Then
            'ファンクションがないとき
            Me.txtLastExecTime.Text = ""
            MessageBox.Show(gClsStrings.GetStrings("ID1202004"), gClsStrings.GetApplicationTitle(), _
         MessageBoxButtons.OK, MessageBoxIcon.Information)
            Exit Sub
        ElseIf iRet = 2 Then
            'エラーのとき
            Me.txtLastExecTime.Text = ""
            MessageBox.Show(gClsStrings.GetStrings("ID1202005"), gClsStrings.GetApplicationTitle(), _
         MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End If

        strDatetime = objClsLastResult.GetLastResultTime()

        Me.txtLastExecTime.Text = FormatDateTime(strDatetime, DateFormat.GeneralDate)

        intCnt = objClsLastResult.GetLastResultCnt()

        For i = 0 To intCnt - 1

            If i >= C_MAX_ROW_CNT Then
                Exit For
            End If

            ' Each record needs at least four elements: element 0 is the flag and elements 1 to 3
            ' fill the columns.
            strsResult = objClsLastResult.GetLastResultData(i)

            Me.dgdvLastResult.Rows.Add(strsResult(1), strsResult(2), strsResult(3))

            ' Rows(i) is the row just added, since the grid starts empty and gains one row per
            ' iteration.
            If strsResult(0).Equals("0") Then

                Me.dgdvLastResult.Rows(i).DefaultCellStyle.BackColor = System.Drawing.Color.White

            Else

                Me.dgdvLastResult.Rows(i).DefaultCellStyle.BackColor = System.Drawing.Color.Pink

            End If

        Next

    End Sub

    Private Sub btnReflesh_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnReflesh.Click
        Call SetLastResult()
        ' Clears any selection left behind after the grid is rebuilt.
        Me.dgdvLastResult.ClearSelection()
    End Sub

    Private Sub btnClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClose.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Select(0, 0) removes the text highlighting that focusing the time box would otherwise show.
    ''' </summary>
    Private Sub txtLastExecTime_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) _
    Handles txtLastExecTime.GotFocus
        '' テキストの選択を解除する
        Me.txtLastExecTime.Select(0, 0)
    End Sub

End Class

' Drives one hidden Excel instance through late-bound COM calls so the program can create or open
' a workbook, add sheets, write cells and ranges, and save it in the older .xls format. StartExcel
' must succeed first: it creates the application object in mExcelApp and quiets it, and every
' other method returns False while that field is Nothing. The workbook methods act on whichever
' workbook Excel has active, so OpenWorkbook sets the context that SaveWorkbook, SheetAdd and the
' cell writers then use. Each method releases the COM references it takes, and TermExcel quits
' Excel and clears the field. Failures are caught and reported as False, with the exception text
' kept for GetRunTimeErrMsg.
Option Strict Off
Option Explicit On
Imports System.Runtime.InteropServices.Marshal
Imports Microsoft.VisualBasic

Public Class ClsExcel

    ''---------------------------------------------------------------------------------------------------------------------
    ''<summary>Excel定数（自動割当）</summary>
    ''---------------------------------------------------------------------------------------------------------------------
    Private Const C_OBJ_EXCEL As String = "Excel.Application"  '定数定義
    Private Const Excel_XlDirection_xlDown As Integer = -4121
    Private Const C_DEBUG_NAME As String = "[EXCEL] "


    ''---------------------------------------------------------------------------------------------------------------------
    ''<summary>Excelファイルのフォーマット</summary>
    ''---------------------------------------------------------------------------------------------------------------------
    Private Const xlExcel8 As Integer = 56         ' // 0x38

    ''---------------------------------------------------------------------------------------------------------------------
    ''<summary>エクセルアプリケーション</summary>
    ''---------------------------------------------------------------------------------------------------------------------
    Protected mExcelApp As Object = Nothing

    ''---------------------------------------------------------------------------------------------------------------------
    ''<summary>の最終エラーメッセージ</summary>
    ''---------------------------------------------------------------------------------------------------------------------
    Private RunTimeErrMsg As String = ""

    ''---------------------------------------------------------------------------------------------------------------------
    ''<summary>Excelアプリケーション開始</summary>
    ''<returns>エラー時 False</returns>
    ''---------------------------------------------------------------------------------------------------------------------
    Public Function StartExcel() As Boolean
        ' An instance that already exists is reused as it is, and SetMode is not run again for it.
        If Not IsNothing(mExcelApp) Then
            Return True
        End If

        ' Stays False on every path except full success, so the Finally block can tell whether to
        ' undo a partly started instance.
        Dim Success As Boolean = False

        Try
            ' A False result here returns through the Finally block below, which still runs
            ' TermExcel.
            If Not CreateExcelObject() Then Return False

            If Not SetMode() Then Return False

            Success = True
            Return True
        Catch ex As Exception
            RunTimeErrMsg = ex.Message
            Return False
        Finally
            If Not Success Then
                ' Quits and releases whatever was created, so a failed start leaves mExcelApp at
                ' Nothing and the next StartExcel begins from scratch.
                TermExcel()
            End If
        End Try
    End Function

    ''---------------------------------------------------------------------------------------------------------------------
    ''<summary>エクセルオブジェクト作成</summary>
    ''<returns>エラー時 False</returns>
    ''---------------------------------------------------------------------------------------------------------------------
    Protected Function CreateExcelObject() As Boolean
        If Not IsNothing(mExcelApp) Then
            Return True
        End If

        Try
            ' Creates the application by its ProgID with late binding. Member calls on the
            ' resulting Object depend on Option Strict Off.
            mExcelApp = CreateObject(C_OBJ_EXCEL)
            Return True
        Catch ex As Exception
            RunTimeErrMsg = ex.Message

            ' mExcelApp may still be Nothing here, and ReleaseComObject returns at once for
            ' Nothing.
            ReleaseComObject(mExcelApp, "CreateExcelObject", "mExcelApp")
            Return False
        End Try
    End Function

    ''---------------------------------------------------------------------------------------------------------------------
    ''<summary>モード設定</summary>
    ''<returns>エラー時 False</returns>
    ''---------------------------------------------------------------------------------------------------------------------
    Protected Function SetMode() As Boolean
        Dim error_check As Object
        Dim version As String

        error_check = Nothing

        If IsNothing(mExcelApp) Then
            Return False
        End If

        Try
            version = mExcelApp.Version

            ' Version is a string such as "16.0"; parsed to 16, it passes the test. Below 10 the
            ' error-checking options are left alone.
            If Double.Parse(version) >= 10 Then
                'オートコレ解除
                error_check = mExcelApp.ErrorCheckingOptions               'エラーチェック設定の取得
                error_check.BackgroundChecking = False                      'オートコレ解除（バックグラウンドチェック）
                error_check.NumberAsText = False                            'オートコレ解除（文字列保存された数字など）
            End If

            ' Runs unattended: the window is hidden, redraws are suspended, and Excel's prompts
            ' are suppressed and take their default answers.
            mExcelApp.Visible = False                                        '非表示
            mExcelApp.ScreenUpdating = False                                '画面更新停止
            mExcelApp.DisplayAlerts = False                                 'ダイアログの抑止
            Return True
        Catch ex As Exception
            RunTimeErrMsg = ex.Message
            Return False

        Finally
            ' Runs whether or not the version branch ran; if error_check was never assigned it is
            ' still Nothing and the release does nothing.
            ReleaseComObject(error_check, "SetMode", "error_check")
        End Try
    End Function

    ''---------------------------------------------------------------------------------------------------------------------
    ''<summary>エクセルアプリケーション終了</summary>
    ''<returns>エラー時 False</returns>
    ''---------------------------------------------------------------------------------------------------------------------
    Public Function TermExcel() As Boolean
        If IsNothing(mExcelApp) Then
            Return True
        End If

        Try
            ' Redraws are turned back on before quitting, because SetMode turned them off.
            mExcelApp.ScreenUpdating = True

            ' Closes only the active workbook, without saving. Its result is not checked, so Quit
            ' runs even if the close fails.
            CloseActiveWorkbook()

            mExcelApp.Quit()
            Return True
        Catch ex As System.Exception
            RunTimeErrMsg = ex.Message
            Return False
        Finally
            ' Runs even if Quit throws, so the field is always cleared and the next StartExcel
            ' creates a new instance.
            ReleaseComObject(mExcelApp, "TermExcel", "mExcelApp")
            mExcelApp = Nothing
        End Try
    End Function

    ''---------------------------------------------------------------------------------------------------------------------
    ''<summary>エクセルファイルを開く</summary>
    '''<param name="file_path">[I ]: エクセルパス</param>
    ''<returns>エラー時 False</returns>
    ''---------------------------------------------------------------------------------------------------------------------
    Public Function OpenWorkbook(ByVal file_path As String) As Boolean
        Dim excel_workbooks As Object = Nothing
        Dim excel_workbook As Object = Nothing

        If IsNothing(mExcelApp) Then
            Return False
        End If

        Try
            excel_workbooks = mExcelApp.Workbooks

            ' An argument of Nothing creates a new blank workbook; any other string is opened as a
            ' file. UpdateLinks 0 keeps Excel from updating external links while opening.
            If IsNothing(file_path) Then excel_workbook = excel_workbooks.Add() Else excel_workbook = excel_workbooks.Open(Filename:=file_path, UpdateLinks:=0)

            Return True
        Catch ex As Exception
            RunTimeErrMsg = ex.Message
            Return False

        Finally
            ' Only the reference is released. The workbook stays open and active in Excel, and the
            ' later methods reach it through ActiveWorkbook and Sheets.
            ReleaseComObject(excel_workbook, "OpenWorkbook", "excel_workbook")
            ReleaseComObject(excel_workbooks, "OpenWorkbook", "excel_workbooks")
        End Try
    End Function

    '---------------------------------------------------------------------------------------------------------------------
    ''<summary>エクセルファイルを名前を付けて保存</summary>
    '''<param name="NewFilePath">[I ]: エクセルパス</param>
    ''<returns>エラー時 False</returns>
    '---------------------------------------------------------------------------------------------------------------------
    Public Function SaveWorkbook(ByVal NewFilePath As String) As Boolean
        Dim excel_workbook As Object = Nothing
        Dim excel_worksheet As Object = Nothing
        Dim excel_cells As Object = Nothing
        Dim excel_cell As Object = Nothing

        If IsNothing(mExcelApp) Then
            Return False
        End If

        Try
            excel_workbook = mExcelApp.ActiveWorkbook

            ' Sheets(1) is the first sheet of the active workbook. It is activated and A1 selected
            ' so the saved file opens on that sheet and cell.
            excel_worksheet = mExcelApp.Sheets(1)
            excel_worksheet.Activate()
            excel_cells = excel_worksheet.Cells
            excel_cell = excel_cells(1, 1)
            excel_cell.Select()

            Dim version As String = mExcelApp.Version
            ' From version 12 on, the format is given explicitly as xlExcel8; for example "12.0"
            ' parses to 12 and takes this branch. Older versions save in their default format.
            If Double.Parse(version) >= 12 Then
                excel_workbook.SaveAs(Filename:=NewFilePath, FileFormat:=xlExcel8)
            Else
                excel_workbook.SaveAs(Filename:=NewFilePath)
            End If

            Return True
        Catch ex As Exception
            RunTimeErrMsg = ex.Message
            Return False

        Finally
            ' References are released in reverse order of acquisition, the cell first and the
            ' workbook last.
            ReleaseComObject(excel_cell, "SaveWorkbook", "excel_cell")
            ReleaseComObject(excel_cells, "SaveWorkbook", "excel_cells")
            ReleaseComObject(excel_worksheet, "SaveWorkbook", "excel_worksheet")
            ReleaseComObject(excel_workbook, "SaveWorkbook", "excel_workbook")
        End Try
    End Function

    '---------------------------------------------------------------------------------------------------------------------
    ''<summary>アクティブブック　クローズ</summary>
    ''<returns>エラー時 False</returns>
    '---------------------------------------------------------------------------------------------------------------------
    Public Function CloseActiveWorkbook() As Boolean
        Dim active_workbook As Object = Nothing

        If IsNothing(mExcelApp) Then
            Return False
        End If

        Try
            ' 現在開いているexcel objectの内、操作を行っているExcel Workbook(開いているファイル)
            active_workbook = mExcelApp.ActiveWorkbook

            ' If no workbook is open there is nothing to close, and this still counts as success.
            If IsNothing(active_workbook) Then
                Return True
            End If

            ' False closes the workbook without saving, so any unsaved edits are lost.
            active_workbook.Close(False)
            Return True
        Catch ex As Exception
            RunTimeErrMsg = ex.Message
            Return False

        Finally
            ReleaseComObject(active_workbook, "CloseActiveWorkbook", "active_workbook")
        End Try
    End Function

    ''---------------------------------------------------------------------------------------------------------------------
    ''<summary>シートに新しいシートを追加する</summary>
    '''<param name="add_sheet_name">[I ]: シートに追加する</param>
    ''<returns>エラー時 False</returns>
    ''---------------------------------------------------------------------------------------------------------------------
    Public Function SheetAdd(ByVal add_sheet_name As String, ByVal after_sheet_name As String) As Boolean
        Dim sheets As Object = Nothing
        Dim sheet As Object = Nothing
        Dim after_sheet As Object = Nothing

        If IsNothing(mExcelApp) Then
            Return False
        End If

        Try
            sheets = mExcelApp.Sheets
            ' Add inserts the new sheet after the named sheet, and the new sheet becomes active.
            after_sheet = sheets.Item(after_sheet_name)
            sheet = sheets.Add(After:=after_sheet)

            If IsNothing(sheet) Then Return False

            ' A name already used in the workbook makes this assignment throw. The sheet added on
            ' the line above then stays in the workbook under Excel's default name.
            sheet.Name = add_sheet_name
            ' Formats column A of the new sheet to display values as date and time; the ;@ section
            ' shows text entries as they are.
            sheet.Columns("A").NumberFormatLocal = "yyyy/m/d h:mm;@"

            Return True
        Catch ex As Exception
            RunTimeErrMsg = ex.Message
            Return False

        Finally
            ReleaseComObject(after_sheet, "SheetInsert", "after_sheet")
            ReleaseComObject(sheet, "SheetInsert", "excel_worksheet")
            ReleaseComObject(sheets, "SheetInsert", "excel_sheets")
        End Try
    End Function

    '---------------------------------------------------------------------------------------------------------------------
    ''<summary>シート名の一覧を取得する</summary>
    '''<param name="sheetName_list">[I/O]: シート名リスト</param>
    ''<returns>エラー時 False</returns>
    '---------------------------------------------------------------------------------------------------------------------
    Public Function getSheetNameList(ByRef sheetName_list As ArrayList) As Boolean
        ' The list is appended to, not cleared, so names from earlier calls stay in it. A list of
        ' Nothing makes Add throw, and the method then returns False.
        Dim work_sheets As Object = Nothing
        Dim excel_chk_worksheet As Object = Nothing

        If IsNothing(mExcelApp) Then
            Return False
        End If

        Try
            work_sheets = mExcelApp.Worksheets
            ' Worksheets counts only worksheets, not chart sheets, and indexes from 1. Count is
            ' read once, when the loop starts.
            For sheet_no As Integer = 1 To work_sheets.count
                excel_chk_worksheet = work_sheets(sheet_no)
                sheetName_list.Add(excel_chk_worksheet.Name)
                ' Each sheet reference is released inside the loop before the next is taken. The
                ' Finally block covers a reference still held when an exception stops the loop.
                ReleaseComObject(excel_chk_worksheet, "getSheetNameList", "excel_chk_worksheet")
            Next

            Return True
        Catch ex As Exception
            RunTimeErrMsg = ex.Message
            Return False

        Finally
            ReleaseComObject(excel_chk_worksheet, "getSheetNameList", "excel_chk_worksheet")
            ReleaseComObject(work_sheets, "getSheetNameList", "excel_sheets")
        End Try
    End Function

    '---------------------------------------------------------------------------------------------------------------------
    ''<summary>シートのちかにセルにデータを格納する</summary>
    '''<param name="sheet_name">[I ]: セットするシート名</param>
    '''<param name="row">[I ]: 開始行</param>
    '''<param name="col">[I ]: 開始列</param>
    '''<param name="value">[I ]: セット内容</param>
    ''<returns>エラー時 False</returns>
    '---------------------------------------------------------------------------------------------------------------------
    Public Function SetCellData(ByVal sheet_name As String, ByVal row As Integer, ByVal col As Integer, ByVal value As Object) As Boolean
        Dim sheets As Object = Nothing
        Dim sheet As Object = Nothing
        Dim cells As Object = Nothing
        Dim cell As Object = Nothing

        If IsNothing(mExcelApp) Then
            Return False
        End If

        Try
            sheets = mExcelApp.Sheets
            sheet = sheets.Item(sheet_name)
            ' Activation leaves the target sheet active after the write. Row and col are 1-based,
            ' so (1, 1) is A1.
            sheet.Activate()
            cells = sheet.Cells
            cell = cells(row, col)
            ' The value is written as given, and Excel converts it to its own cell type.
            cell.Value = value

            Return True
        Catch ex As Exception
            RunTimeErrMsg = ex.Message
            Return False

        Finally
            ReleaseComObject(cell, "SetCellData", "excel_cell")
            ReleaseComObject(cells, "SetCellData", "excel_cells")
            ReleaseComObject(sheet, "SetCellData", "excel_worksheet")
            ReleaseComObject(sheets, "SetCellData", "excel_sheets")
        End Try
    End Function

    '---------------------------------------------------------------------------------------------------------------------
    ''<summary>シートのちかにセルにデータを格納する</summary>
    '''<param name="sheet_name">[I ]: セットするシート名</param>
    '''<param name="row">[I ]: 開始行</param>
    '''<param name="col">[I ]: 開始列</param>
    '''<param name="row2">[I ]: 終了行</param>
    '''<param name="col2">[I ]: 終了列</param>
    '''<param name="obj_array">[I ]: セット内容</param>
    ''<returns>エラー時 False</returns>
    '---------------------------------------------------------------------------------------------------------------------
    Public Function SetRangeData(ByVal sheet_name As String, _
                                 ByVal row As Integer, ByVal col As Integer, _
                                 ByVal row2 As Integer, ByVal col2 As Integer, _
                                 ByVal obj_array(,) As Object) As Boolean

        Dim sheets As Object = Nothing
        Dim sheet As Object = Nothing
        Dim cells As Object = Nothing
        Dim excel_cell_1 As Object = Nothing
        Dim excel_cell_2 As Object = Nothing
        Dim cell As Object = Nothing

        If IsNothing(mExcelApp) Then
            Return False
        End If

        Try
            sheets = mExcelApp.Sheets
            sheet = sheets.Item(sheet_name)
            sheet.Activate()
            cells = sheet.Cells
            excel_cell_1 = cells(row, col)
            ' The corners of the range are read as absolute addresses. For example, (3, 2) and (5,
            ' 4) give "$B$3" and "$D$5", joined below into "$B$3:$D$5", a block of 3 rows by 3
            ' columns.
            excel_cell_2 = cells(row2, col2)

            Dim Str1, Str2 As String
            Str1 = excel_cell_1.Address
            Str2 = excel_cell_2.Address

            cell = sheet.Range(Str1 + ":" + Str2)
            ' The whole 2-D array is written in one assignment instead of cell by cell; its shape
            ' should match the rows and columns between the two corners.
            cell.Value = obj_array

            Return True
        Catch ex As Exception
            RunTimeErrMsg = ex.Message
            Return False

        Finally
            ReleaseComObject(cell, "SetRangeData", "excel_cell")
            ReleaseComObject(excel_cell_2, "SetRangeData", "excel_cell_2")
            ReleaseComObject(excel_cell_1, "SetRangeData", "excel_cell_1")
            ReleaseComObject(cells, "SetRangeData", "excel_cells")
            ReleaseComObject(sheet, "SetRangeData", "excel_worksheet")
            ReleaseComObject(sheets, "SetRangeData", "excel_sheets")
        End Try
    End Function

    ' 参照解放
    'ExcelApplicationのVersion10.0でReleaseComObjectによる開放ができなかったのでその対応
    Public Shared Sub ReleaseComObject(ByRef objCom As Object, ByVal func_name As String, ByVal obj_name As String)
        Try
            ReleaseComObject(Of Object)(objCom)
        Catch ex As Exception
        End Try
    End Sub

    ' 参照解放
    Public Shared Sub ReleaseComObject(Of T As Class)(ByRef objCom As T, Optional ByVal force As Boolean = False)
        Dim count As Integer

        If objCom Is Nothing Then
            Exit Sub
        End If
        Try
            If System.Runtime.InteropServices.Marshal.IsComObject(objCom) Then
                If force Then
                    ' FinalReleaseComObject drops every reference at once and returns 0, so this
                    ' branch ends here.
                    count = System.Runtime.InteropServices.Marshal.FinalReleaseComObject(objCom)

                    If count <> 0 Then
                        Exit Sub
                    End If
                Else
                    ' ReleaseComObject returns the count left after one release. If it is not yet
                    ' zero, the loop below releases once more for each remaining reference.
                    count = System.Runtime.InteropServices.Marshal.ReleaseComObject(objCom)

                    If count <> 0 Then
                        ' The loop bound is fixed from count when the loop starts, so reassigning
                        ' count inside does not change the number of passes. For example, a count
                        ' of 2 after the first release gives two more releases and reaches 0.
                        For i As Integer = 0 To (count - 1)
                            count = System.Runtime.InteropServices.Marshal.ReleaseComObject(objCom)
                        Next i
                    End If
                End If

                Exit Sub
            End If
        Finally
            ' Runs on every path, including the early exits and any exception, so the caller's
            ' variable never keeps a released wrapper.
            objCom = Nothing
        End Try
    End Sub

    ''---------------------------------------------------------------------------------------------------------------------
    ''<summary>引数のシート名のインデックス番号を返す</summary>
    ''<param name="sheet_name">[I]: シート名</param>
    ''<param name="sheet_index">[O]: シートインデックス名</param>
    ''<returns>エラー時 False</returns>
    ''---------------------------------------------------------------------------------------------------------------------
    Public Function GetSheetIndex(ByVal sheet_name As String,
                                  ByRef sheet_index As Integer) As Boolean
        Dim excel_sheets As Object = Nothing
        Dim excel_worksheet As Object = Nothing

        If IsNothing(mExcelApp) Then
            Return False
        End If

        Try
            excel_sheets = mExcelApp.Sheets
            ' Throws if no sheet has that name; sheet_index is then left unchanged and the method
            ' returns False.
            excel_worksheet = excel_sheets.item(sheet_name)
            ' Index is the 1-based position in Sheets, which includes chart sheets. It can
            ' therefore differ from the position in the list that getSheetNameList builds.
            sheet_index = excel_worksheet.index

            Return True
        Catch ex As System.Exception
            RunTimeErrMsg = ex.Message
            Return False
        Finally
            ReleaseComObject(excel_worksheet, "GetSheetIndex", "excel_worksheet")
            ReleaseComObject(excel_sheets, "GetSheetIndex", "excel_sheets")
        End Try
    End Function

    ''---------------------------------------------------------------------------------------------------------------------
    ''<summary>最終エラーメッセージ</summary>
    ''<returns>最終エラーメッセージ</returns>
    ''---------------------------------------------------------------------------------------------------------------------
    Public Function GetRunTimeErrMsg() As String
        ' Returns the message from the most recent failure in any method; it is not reset by later
        ' successful calls.
        Return (RunTimeErrMsg)
    End Function

End Class

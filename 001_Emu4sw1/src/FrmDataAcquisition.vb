' Lets the user start and stop a periodic data-acquisition task running every minute or every
' hour, and keeps the controls in step with FrmMain's running state. Load reads
' FrmMain.DataAcquisitionStatus and the shared gstrTaskCyc to restore the form. Start writes the
' cycle code and next request time into shared globals before calling
' FrmMain.DataAcquisitionStart. Stop resets the controls and then calls
' FrmMain.DataAcquisitionStop. Close calls FrmMain.CallBtnSetting before the form closes.
Imports System.Windows.Forms


Public Class FrmDataAcquisition

    ''' <summary>
    ''' The CS_NOCLOSE class style disables the window's close box, so the form can be left only
    ''' through butClose, which also calls FrmMain.CallBtnSetting.
    ''' </summary>
    Protected Overrides ReadOnly Property CreateParams() As CreateParams
        <Security.Permissions.SecurityPermission(Security.Permissions.SecurityAction.LinkDemand, Flags:=Security.Permissions.SecurityPermissionFlag.UnmanagedCode)> Get
            ' System flag
            Const CS_NOCLOSE As Int32 = &H200
            Dim myCp As CreateParams
            myCp = MyBase.CreateParams
            ' OR keeps every class style from the base class and adds only CS_NOCLOSE.
            myCp.ClassStyle = myCp.ClassStyle Or CS_NOCLOSE
            Return myCp
        End Get
    End Property


    Private Sub FrmDataAcquisition_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Try
            '○フォーム変換処理
            gClsStrings.SetTranslationForm(Me)

            ' When the status is False, acquisition is idle, so the cycle choice and Start are
            ' enabled and Stop and Result are disabled. When it is True, the radio choice is
            ' restored from gstrTaskCyc, and any value other than "1M" shows as hourly.
            If FrmMain.DataAcquisitionStatus = False Then
                Me.prgBarStatus.Style = ProgressBarStyle.Blocks
                Me.lblStatus.Text = gClsStrings.GetStrings("ID0402001")

                rdoMinute.Enabled = True
                rdoHour.Enabled = True

                butStart.Enabled = True
                butStop.Enabled = False
                butResult.Enabled = False

            Else
                If String.Compare(gstrTaskCyc, "1M") = 0 Then
                    rdoMinute.Checked = True
                    rdoHour.Checked = False
                Else
                    rdoMinute.Checked = False
                    rdoHour.Checked = True
                End If
                Me.prgBarStatus.Style = ProgressBarStyle.Marquee
                Me.lblStatus.Text = gClsStrings.GetStrings("ID0402002")

                rdoMinute.Enabled = False
                rdoHour.Enabled = False

                butStart.Enabled = False
                butStop.Enabled = True
                butResult.Enabled = True


            End If


        Catch ex As Exception

        Finally

        End Try

    End Sub

    Private Sub butStart_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles butStart.Click
        '開始
        Dim newTime As DateTime = Now
        Try

            If rdoMinute.Checked = True Then
                gstrTaskCyc = "1M"
                ' Drops the seconds so the first request falls on a minute boundary. For example,
                ' a start at 10:23:45 gives 10:23:00, so the next request is at 10:24:00.
                newTime = New DateTime( _
                    newTime.Year, newTime.Month, newTime.Day, newTime.Hour, newTime.Minute, 0)
                gdtNextReqAcquisitionTime = newTime.AddMinutes(1)
            Else
                gstrTaskCyc = "1H"
                ' Drops minutes and seconds. For example, a start at 10:23:45 gives 10:00:00, so
                ' the next request is at 11:00:00.
                newTime = New DateTime( _
                    newTime.Year, newTime.Month, newTime.Day, newTime.Hour, 0, 0)
                gdtNextReqAcquisitionTime = newTime.AddHours(1)
            End If

            ' Both globals are already set when acquisition starts. When the form is reopened,
            ' Load reads gstrTaskCyc back to restore the same radio choice.
            FrmMain.DataAcquisitionStart()

            rdoMinute.Enabled = False
            rdoHour.Enabled = False

            butStart.Enabled = False
            butResult.Enabled = True
            butStop.Enabled = True

            Me.prgBarStatus.Style = ProgressBarStyle.Marquee
            Me.lblStatus.Text = gClsStrings.GetStrings("ID0402002")

        Catch ex As Exception

        Finally

        End Try


    End Sub

    Private Sub butStop_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles butStop.Click
        '停止
        Try
            ' Puts the controls back into the same idle state that Load sets when acquisition is
            ' not running.
            Me.prgBarStatus.Style = ProgressBarStyle.Blocks
            butStop.Enabled = False
            butResult.Enabled = False
            butStart.Enabled = True
            rdoHour.Enabled = True
            rdoMinute.Enabled = True
            Me.lblStatus.Text = gClsStrings.GetStrings("ID0402001")

            FrmMain.DataAcquisitionStop()
        Catch ex As Exception

        Finally

        End Try

    End Sub

    Private Sub butResult_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles butResult.Click
        '最新結果
        Me.Enabled = False

        Try
            '収集タスクの実施結果を表示するフォーム
            FrmLastResultView.ShowDialog()
            ' FrmLastResultView is a default form instance, so disposing it makes the next access
            ' create a new instance.
            FrmLastResultView.Dispose()
        Catch ex As Exception

        Finally
            Me.Enabled = True
        End Try

    End Sub

    Private Sub butClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles butClose.Click
        '閉じる
        FrmMain.CallBtnSetting()
        Me.Close()

    End Sub
End Class

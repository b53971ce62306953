' Shows a splash window with an optional image, waits about three seconds on a background worker
' started once the form is shown, then closes itself. Any earlier close request is cancelled,
' because only the worker's completion sets the flag that permits closing.
Option Strict On
Option Explicit On

Public Class frmSplash
    Inherits System.Windows.Forms.Form

    '------------------------------------------------------------------------------
    Dim mPict As Image
    Dim mCloseFlg As Boolean

    '------------------------------------------------------------------------------
    Sub New(ByVal pict As Image)

        ' この呼び出しは、Windows フォーム デザイナで必要です。
        InitializeComponent()

        ' Kept for the Load handler to apply; a Nothing image leaves the picture box untouched.
        mPict = pict

    End Sub

    '------------------------------------------------------------------------------
    Private Sub frmSplash_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown

        Me.bgwSplash.RunWorkerAsync()

    End Sub


    '------------------------------------------------------------------------------
    Private Sub frmSplash_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        If (Not (mPict Is Nothing)) Then
            Me.Image1.Image = mPict
            Me.Image1.Visible = True
        End If

        mCloseFlg = False

    End Sub

    Private Sub frmSplash_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Until the worker finishes, every close attempt, including the user's, is cancelled here.
        If (mCloseFlg = False) Then
            e.Cancel = True
        End If

    End Sub

    '------------------------------------------------------------------------------
    Private Sub bgwSplash_DoWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles bgwSplash.DoWork

        ' Sleeping on the worker thread keeps the form responsive during the three-second wait.
        System.Threading.Thread.Sleep(CInt(3000))

    End Sub

    '------------------------------------------------------------------------------
    Private Sub bgwSplash_RunWorkerCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles bgwSplash.RunWorkerCompleted

        ' Must be set before Close, or FormClosing would cancel this close as well.
        mCloseFlg = True
        Me.Close()

    End Sub


End Class

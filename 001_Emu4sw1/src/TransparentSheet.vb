''' <summary>
''' Laid over a button so that its tooltip can tell why the button is unusable. It is shown only
''' while it is enabled, so that it neither hides nor blocks the button otherwise, and it paints
''' the controls beneath it, so that the unusable button stays in sight.
''' </summary>
Public Class TransparentSheet
    Inherits Control

    Protected Overrides Sub OnEnabledChanged(ByVal e As System.EventArgs)
        MyBase.OnEnabledChanged(e)
        Me.Visible = Me.Enabled
    End Sub

    Protected Overrides Sub OnPaintBackground(ByVal e As PaintEventArgs)
        Dim ctlBelow As Control
        Dim i As Integer

        MyBase.OnPaintBackground(e)
        If Me.Parent Is Nothing Then
            Return
        End If
        For i = Me.Parent.Controls.Count - 1 To Me.Parent.Controls.GetChildIndex(Me) + 1 Step -1
            ctlBelow = Me.Parent.Controls(i)
            If ctlBelow.Visible And ctlBelow.Bounds.IntersectsWith(Me.Bounds) Then
                Using bmpBelow As New Bitmap(ctlBelow.Width, ctlBelow.Height)
                    ctlBelow.DrawToBitmap(bmpBelow, New Rectangle(Point.Empty, ctlBelow.Size))
                    e.Graphics.DrawImage(bmpBelow, ctlBelow.Left - Me.Left, ctlBelow.Top - Me.Top)
                End Using
            End If
        Next
    End Sub

End Class

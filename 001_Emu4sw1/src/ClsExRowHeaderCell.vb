Imports System.Windows.Forms.VisualStyles.VisualStyleInformation

''' <summary>
''' Row header cell that draws its value centred both ways over the cell.
''' </summary>
Public Class ClsExRowHeaderCell
    Inherits DataGridViewRowHeaderCell
    Protected Overrides Sub Paint(ByVal graphics As System.Drawing.Graphics, ByVal clipBounds As System.Drawing.Rectangle,
                                  ByVal cellBounds As System.Drawing.Rectangle, ByVal rowIndex As Integer,
                                  ByVal cellState As System.Windows.Forms.DataGridViewElementStates, ByVal value As Object,
                                  ByVal formattedValue As Object, ByVal errorText As String,
                                  ByVal cellStyle As System.Windows.Forms.DataGridViewCellStyle,
                                  ByVal advancedBorderStyle As System.Windows.Forms.DataGridViewAdvancedBorderStyle,
                                  ByVal paintParts As System.Windows.Forms.DataGridViewPaintParts)

        ' Let the DataGridViewRowHeaderCell.Paint method draw everything
        ' except the ContentForeground. Pass an empty formattedValue
        ' so the base class doesn't paint it.
        MyBase.Paint(graphics, clipBounds, cellBounds, rowIndex,
            cellState, Nothing, String.Empty, errorText, cellStyle,
            advancedBorderStyle, Not DataGridViewPaintParts.ContentForeground)

        ' Paint the ContentForeground.
        Dim ContentFlags As TextFormatFlags =
        TextFormatFlags.HorizontalCenter Or TextFormatFlags.VerticalCenter

        ' Set the text color such that it obeys the Application.EnableVisualStyles setting
        Dim foreColor As Color

        ' IsEnabledByUser comes from VisualStyleInformation. While the user has visual styles on,
        ' the text is always ControlText, even in selected rows. The cell style colours apply only
        ' when styles are off.
        If (IsEnabledByUser) Then

            foreColor = SystemColors.ControlText

        Else

            If ((cellState And DataGridViewElementStates.Selected) <> 0) Then

                foreColor = cellStyle.SelectionForeColor

            Else

                foreColor = cellStyle.ForeColor

            End If
        End If

        ' Retrieve the formatted value as a string and draw it.
        Dim formattedString As String = CType(formattedValue, String)

        ' The text is centred across the full cellBounds, including the area the base class paints
        ' its row glyph in.
        TextRenderer.DrawText(graphics, formattedString, cellStyle.Font, cellBounds, foreColor, Color.Transparent, ContentFlags)

    End Sub

    '----End of Class
End Class

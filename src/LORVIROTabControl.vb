' The side-tab control of the main forms. With tabs on the left a TabControl turns their text
' sideways; this one draws each tab's image and text horizontally.
Namespace LORVIROClientTool

    Public Class LORVIROTabControl
        Inherits TabControl

        Public Sub New()
            DrawMode = TabDrawMode.OwnerDrawFixed
        End Sub

        Protected Overrides Sub OnDrawItem(e As DrawItemEventArgs)
            Dim page As TabPage = TabPages(e.Index)
            Dim textLeft As Integer = e.Bounds.Left + 6

            e.Graphics.FillRectangle(If(e.Index = SelectedIndex, SystemBrushes.Window, SystemBrushes.Control), e.Bounds)

            Dim img As Image = Nothing
            If ImageList IsNot Nothing Then
                If page.ImageIndex >= 0 Then img = ImageList.Images(page.ImageIndex) Else img = ImageList.Images(page.ImageKey)
            End If
            If img IsNot Nothing Then
                e.Graphics.DrawImage(img, textLeft, e.Bounds.Top + (e.Bounds.Height - img.Height) \ 2, img.Width, img.Height)
                textLeft += img.Width + 6
            End If

            TextRenderer.DrawText(e.Graphics, page.Text, Font, New Rectangle(textLeft, e.Bounds.Top, e.Bounds.Right - 6 - textLeft, e.Bounds.Height),
                                  ForeColor, TextFormatFlags.VerticalCenter Or TextFormatFlags.WordBreak)
        End Sub

    End Class

End Namespace

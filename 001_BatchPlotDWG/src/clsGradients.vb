' Paints a control's background with a diagonal linear gradient, running from StartColor at the
' top-left corner to EndColor at the bottom-right. Each overload draws the gradient once into a
' bitmap of the control's current size. It then sets that bitmap as BackgroundImage with Stretch
' layout, so a later resize scales the image instead of redrawing it. VB picks the overload by the
' declared type of the argument: Control, TabControl (which paints every TabPage), TabPage or
' Panel.
Imports System.Drawing


Public Class clsGradients


    Public Shared Sub PaintControl(ByRef ctl As Control, ByRef StartColor As Color, ByRef EndColor As Color)
        Dim brshBackground As New System.Drawing.Drawing2D.LinearGradientBrush(New Point(0, 0), New Point(ctl.Width, ctl.Height), StartColor, EndColor)
        brshBackground.WrapMode = Drawing2D.WrapMode.TileFlipX
        ' Bitmap needs a width and height of at least 1, so a control with a zero size still gets
        ' an image; for example, 0 x 40 becomes 1 x 40.
        Dim bmpNew As Bitmap = New Bitmap(Math.Max(ctl.Width, 1), Math.Max(ctl.Height, 1))
        Dim graphicsNew As Graphics = Graphics.FromImage(bmpNew)
        graphicsNew.FillRectangle(brshBackground, New Rectangle(0, 0, Math.Max(ctl.Width, 1), Math.Max(ctl.Height, 1)))
        ctl.BackgroundImage = bmpNew
        ctl.BackgroundImageLayout = ImageLayout.Stretch
        ' Dispose all resources.
        brshBackground.Dispose()
        graphicsNew.Dispose()

    End Sub

    Public Shared Sub PaintControl(ByRef oTabControl As TabControl, ByRef StartColor As Color, ByRef EndColor As Color)
        ' Each page gets its own bitmap sized from that page, so pages of different sizes each
        ' show the full gradient from corner to corner.
        For Each ctl As TabPage In oTabControl.TabPages
            Dim brshBackground As New System.Drawing.Drawing2D.LinearGradientBrush(New Point(0, 0), New Point(ctl.Width, ctl.Height), StartColor, EndColor)
            brshBackground.WrapMode = Drawing2D.WrapMode.TileFlipX

            Dim bmpNew As Bitmap = New Bitmap(ctl.Width, ctl.Height + 1)
            Dim graphicsNew As Graphics = Graphics.FromImage(bmpNew)
            graphicsNew.FillRectangle(brshBackground, New Rectangle(0, 0, Math.Max(ctl.Width, 1), Math.Max(ctl.Height, 1)))
            ctl.BackgroundImage = bmpNew
            ctl.BackgroundImageLayout = ImageLayout.Stretch
        Next
    End Sub


    Public Shared Sub PaintControl(ByRef ctl As TabPage, ByRef StartColor As Color, ByRef EndColor As Color)
        Dim brshBackground As New System.Drawing.Drawing2D.LinearGradientBrush(New Point(0, 0), New Point(ctl.Width, ctl.Height), StartColor, EndColor)
        brshBackground.WrapMode = Drawing2D.WrapMode.TileFlipX

        ' The page's width must be at least 1 for Bitmap to accept it; the added row means a page
        ' of height 0 still gives a bitmap 1 pixel high.
        Dim bmpNew As Bitmap = New Bitmap(ctl.Width, ctl.Height + 1)
        Dim graphicsNew As Graphics = Graphics.FromImage(bmpNew)
        graphicsNew.FillRectangle(brshBackground, New Rectangle(0, 0, Math.Max(ctl.Width, 1), Math.Max(ctl.Height, 1)))
        ctl.BackgroundImage = bmpNew
        ctl.BackgroundImageLayout = ImageLayout.Stretch


    End Sub

    Public Shared Sub PaintControl(ByRef ctl As Panel, ByRef StartColor As Color, ByRef EndColor As Color)
        Dim brshBackground As New System.Drawing.Drawing2D.LinearGradientBrush(New Point(0, 0), New Point(ctl.Width, ctl.Height), StartColor, EndColor)
        brshBackground.WrapMode = Drawing2D.WrapMode.TileFlipX

        Dim bmpNew As Bitmap = New Bitmap(ctl.Width, ctl.Height + 1)
        Dim graphicsNew As Graphics = Graphics.FromImage(bmpNew)
        graphicsNew.FillRectangle(brshBackground, New Rectangle(0, 0, Math.Max(ctl.Width, 1), Math.Max(ctl.Height, 1)))
        ctl.BackgroundImage = bmpNew
        ctl.BackgroundImageLayout = ImageLayout.Stretch

    End Sub


End Class

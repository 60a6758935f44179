' Paints tool strips and menus in two colours, black and
' ConfigFile.Application.UnchangedRecordColor. Each RenderX override lets ToolStripRenderer draw
' first, then paints over the result and reports any exception through MessageControl.ErrMsgX
' instead of passing it to the paint caller. FormResize derives width and height ratios between
' the primary screen and a designer size. When the screen is wider, it applies them to a form
' through Form.Scale.
Imports System.Windows.Forms
Imports NameSpaceX

Public Class RenderX
    Inherits ToolStripRenderer

    Protected Overrides Sub OnRenderItemCheck(e As System.Windows.Forms.ToolStripItemImageRenderEventArgs)
        Try
            MyBase.OnRenderItemCheck(e)

            ' A 20 x 20 square at (3, 1) is filled, then the check image is drawn at (5, 3), two
            ' pixels inside its top-left corner.
            Dim r_Rect As New Rectangle(3, 1, 20, 20)
            Dim r_SolidBrush As New SolidBrush(ConfigFile.Application.UnchangedRecordColor)
            e.Graphics.FillRectangle(r_SolidBrush, r_Rect)
            e.Graphics.DrawImage(e.Image, New Point(5, 3))
            r_SolidBrush.Dispose()
        Catch Except As Exception
            MessageControl.ErrMsgX(Except, "", True)
        End Try
    End Sub

    Protected Overrides Sub OnRenderMenuItemBackground(e As ToolStripItemRenderEventArgs)
        Try
            MyBase.OnRenderMenuItemBackground(e)

            ' The unselected black fill is inset one pixel on every side: an item 100 x 22 gets
            ' (1, 1, 98, 20), leaving a 1-pixel edge of what the base renderer drew. A selected
            ' item is filled edge to edge in the record colour with black text; otherwise the text
            ' takes the record colour, so text always contrasts with its fill.
            Dim r_Rect As New Rectangle(1, 1, e.Item.Width - 2, e.Item.Height - 2)
            Dim r_SolidBrush As New SolidBrush(Color.Black)
            If e.Item.Selected Then
                Dim t_Rect As New Rectangle(0, 0, e.Item.Width, e.Item.Height)
                Dim t_Solidbrush As New SolidBrush(ConfigFile.Application.UnchangedRecordColor)
                e.Graphics.FillRectangle(t_Solidbrush, t_Rect)
                t_Solidbrush.Dispose()
                e.Item.ForeColor = Color.Black
            Else
                e.Graphics.FillRectangle(r_SolidBrush, r_Rect)
                e.Item.ForeColor = ConfigFile.Application.UnchangedRecordColor
            End If
            r_SolidBrush.Dispose()
        Catch Except As Exception
            MessageControl.ErrMsgX(Except, "", True)
        End Try
    End Sub

    Protected Overrides Sub OnRenderToolStripBackground(e As System.Windows.Forms.ToolStripRenderEventArgs)
        Try
            MyBase.OnRenderToolStripBackground(e)

            ' Menu strips keep the base background; Exit Try leaves before any rectangle or brush
            ' is made.
            If TypeOf e.ToolStrip Is MenuStrip Then Exit Try
            ' Right and Bottom are passed as width and height, which matches AffectedBounds when
            ' Left and Top are 0: bounds (0, 0, 200, 25) give an outer 200 x 25 fill and an inner
            ' black 198 x 23 at (1, 1), leaving a 1-pixel coloured frame.
            Dim r_Rect As New Rectangle(e.AffectedBounds.Left, e.AffectedBounds.Top, e.AffectedBounds.Right, e.AffectedBounds.Bottom)
            Dim r_Rect1 As New Rectangle(e.AffectedBounds.Left + 1, e.AffectedBounds.Top + 1, e.AffectedBounds.Right - 2, e.AffectedBounds.Bottom - 2)
            Dim r_SolidBrush As New SolidBrush(ConfigFile.Application.UnchangedRecordColor)
            Dim r_SolidBrush1 As New SolidBrush(Color.Black)
            e.Graphics.FillRectangle(r_SolidBrush, r_Rect)
            e.Graphics.FillRectangle(r_SolidBrush1, r_Rect1)
            r_SolidBrush.Dispose()
            r_SolidBrush1.Dispose()
        Catch Except As Exception
            MessageControl.ErrMsgX(Except, "", True)
        End Try
    End Sub
End Class

Public Class FormResize

    Public Shared Sub DetermineRatios(DesignerWidth As Integer, DesignerHeight As Integer,
                                      ByRef RatioX As Double, ByRef RatioY As Double)
        Try

            Dim f_desiredheight, f_screenwidth, f_screenheight, f_desiredwidth As Integer

            f_desiredheight = DesignerHeight
            f_desiredwidth = DesignerWidth

            f_screenheight = Screen.PrimaryScreen.Bounds.Height
            f_screenwidth = Screen.PrimaryScreen.Bounds.Width

            ' The / operator converts the integers to Double, so fractions are kept: a 1024 x 768
            ' designer size on a 1920 x 1080 screen gives RatioX 1.875 and RatioY 1.40625. A zero
            ' designer size yields Infinity or NaN rather than an exception, and on an exception
            ' the ByRef ratios keep their incoming values.
            RatioX = f_screenwidth / f_desiredwidth
            RatioY = f_screenheight / f_desiredheight

        Catch Except As OverflowException
            MessageControl.ErrMsgX(Except, "", True)
        Catch Except As Exception
            MessageControl.ErrMsgX(Except, "", True)
        End Try

    End Sub

    Public Shared Sub ResizeForm(ByRef ObjForm As Form, ByVal RatioX As Double, ByVal RatioY As Double)

        ' increase width of respective controls for objForm 
        ' ratio greater than 1 mean the screen resolution is greater than the resolution of formDesigner
        Try
            ' Only RatioX decides whether to scale; a screen no wider than the designer leaves the
            ' form untouched even when RatioY is above 1.
            If RatioX > 1 Then

                ' MaximumSize is pinned to the pre-scale size, and AutoScaleMode is set to None
                ' before Scale runs, so no automatic scaling is added on top of the given ratios.
                ObjForm.MaximumSize = New Size(ObjForm.Size.Width, ObjForm.Size.Height)
                ObjForm.AutoScaleMode = AutoScaleMode.None

                ' increase form size
                ObjForm.Scale(New SizeF(RatioX, RatioY))

                For Each ObjCtl As Control In ObjForm.Controls
                    If ObjCtl.HasChildren = True Then
                    End If
                Next ObjCtl
            End If
        Catch Except As OverflowException
            MessageControl.ErrMsgX(Except, "", True)
        Catch Except As Exception
            MessageControl.ErrMsgX(Except, "", True)
        End Try
    End Sub

    Private Shared Sub ResizeControlStore(objCtl As Control, f_WidthRatio As Double, f_HeightRatio As Double)


        Try
            If objCtl.HasChildren Then
                ' loop through the child controls of this control
                For Each ObjControl As Control In objCtl.Controls
                    ' call this function recursively
                    If ObjControl.HasChildren Then
                        ResizeControlStore(ObjControl, f_WidthRatio, f_HeightRatio)
                    End If
                Next
            End If
        Catch Except As OverflowException
            MessageControl.ErrMsgX(Except, "", True)
        Catch Except As Exception
            MessageControl.ErrMsgX(Except, "", True)
        End Try
    End Sub
End Class

' A label-style Windows Forms control that draws its own border and text. Border style, font name,
' size and style, and text alignment are kept in private fields behind plain properties. On every
' paint it builds a new pen, brush and font from those fields, draws, disposes them and then
' raises labelPaint. Clicks are passed on as labelClick. The property setters only store the value
' and do not repaint the control.
Option Explicit On
Option Strict On
Imports System.Drawing

Module CustomLabel
    Public Class clsLabel
        Inherits System.Windows.Forms.Control
        Public Event labelPaint(ByVal sender As Object, ByVal e As System.EventArgs)
        Public Event labelClick(ByVal sender As Object, ByVal e As System.EventArgs)

        Private bStyle As System.Windows.Forms.BorderStyle = System.Windows.Forms.BorderStyle.None
        Private txtAlignment As System.Drawing.ContentAlignment = ContentAlignment.TopLeft
        Private fntName As String = "Tahoma"
        Private fntSize As Integer = 10
        Private fntStyle As System.Drawing.FontStyle = System.Drawing.FontStyle.Regular

        Public Property BorderStyle() As System.Windows.Forms.BorderStyle
            Get
                BorderStyle = bStyle
            End Get
            Set(ByVal Value As System.Windows.Forms.BorderStyle)
                bStyle = Value
            End Set
        End Property

        Public Property FontName() As String
            Get
                FontName = fntName
            End Get
            Set(ByVal Value As String)
                fntName = Value
            End Set
        End Property

        Public Property FontSize() As Integer
            Get
                FontSize = fntSize
            End Get
            Set(ByVal Value As Integer)
                fntSize = Value
            End Set
        End Property

        Public Property FontStyle() As System.Drawing.FontStyle
            Get
                FontStyle = fntStyle
            End Get
            Set(ByVal Value As System.Drawing.FontStyle)
                fntStyle = Value
            End Set
        End Property

        Public Property TextAlignment() As System.Drawing.ContentAlignment
            Get
                TextAlignment = txtAlignment
            End Get
            Set(ByVal Value As System.Drawing.ContentAlignment)
                txtAlignment = Value
            End Set
        End Property

        Private Sub clsLabelPaint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles MyBase.Paint
            Dim grph As Graphics = e.Graphics
            Dim pen As New Pen(Color.Black)
            Dim brush As New SolidBrush(Me.ForeColor)
            ' The font is rebuilt from the three font fields on each paint, so the inherited Font
            ' property has no effect on the drawing.
            Dim font As New Font(fntName, CSng(fntSize), fntStyle)

            ' None draws no border, and Fixed3D draws the same flat black rectangle as
            ' FixedSingle. The minus one matters because DrawRectangle covers width plus one
            ' pixels: a 100-pixel-wide control gets edges at x = 0 and x = 99.
            If Me.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle Then
                grph.DrawRectangle(pen, 0, 0, Me.Width - 1, Me.Height - 1)
            ElseIf Me.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D Then
                grph.DrawRectangle(pen, 0, 0, Me.ClientRectangle.Width - 1, Me.ClientRectangle.Height - 1)
            End If

            Dim textSize As SizeF = grph.MeasureString(Me.Text, font)
            ' Only the three Top alignments draw text, and any other alignment leaves the control
            ' blank. All three centre the text vertically: with Height 20 and a text height of 14,
            ' y = 3. Left and right use a 2-pixel inset.
            Select Case txtAlignment
                Case ContentAlignment.TopCenter
                    grph.DrawString(Me.Text, font, brush, CSng(Me.Width - textSize.Width) / 2, CSng(Me.Height - textSize.Height) / 2)
                Case ContentAlignment.TopLeft
                    grph.DrawString(Me.Text, font, brush, 2, CSng(Me.Height - textSize.Height) / 2)
                Case ContentAlignment.TopRight
                    grph.DrawString(Me.Text, font, brush, Me.Width - textSize.Width - 2, CSng(Me.Height - textSize.Height) / 2)
            End Select

            pen.Dispose()
            brush.Dispose()
            font.Dispose()
            ' This fires after the border and text are drawn, so subscribers draw on top of them
            ' with the same Graphics.
            RaiseEvent labelPaint(sender, e)
        End Sub

        Private Sub clsLabelClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Click
            RaiseEvent labelClick(sender, e)
        End Sub

    End Class

End Module

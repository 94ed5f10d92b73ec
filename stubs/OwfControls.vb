' Stand-ins for the Owf.Controls library's A1Panel and DigitalDisplayControl, with only the members
' that MeterControl sets: a gradient panel, and the digits drawn as plain text.
Imports System.Drawing.Drawing2D

Namespace Owf.Controls

    Public Class A1Panel
        Inherits Panel

        Public Property BorderColor As Color
        Public Property GradientStartColor As Color
        Public Property GradientEndColor As Color
        Public Property Image As Image
        Public Property ImageLocation As Point

        Public Sub New()
            ResizeRedraw = True
        End Sub

        ' Painted as the background, so that transparent children show the gradient.
        Protected Overrides Sub OnPaintBackground(ByVal e As PaintEventArgs)
            Using brush As New LinearGradientBrush(ClientRectangle, GradientStartColor, GradientEndColor, LinearGradientMode.Vertical)
                e.Graphics.FillRectangle(brush, ClientRectangle)
            End Using
            If Image IsNot Nothing Then e.Graphics.DrawImage(Image, ImageLocation)
            Using pen As New Pen(BorderColor)
                e.Graphics.DrawRectangle(pen, 0, 0, ClientSize.Width - 1, ClientSize.Height - 1)
            End Using
        End Sub

    End Class

    Public Class DigitalDisplayControl
        Inherits Control

        Private mDigitColor As Color
        Private mDigitText As String = String.Empty

        Public Sub New()
            SetStyle(ControlStyles.SupportsTransparentBackColor Or ControlStyles.ResizeRedraw, True)
        End Sub

        Public Property DigitColor As Color
            Get
                Return mDigitColor
            End Get
            Set(ByVal value As Color)
                mDigitColor = value
                Invalidate()
            End Set
        End Property

        Public Property DigitText As String
            Get
                Return mDigitText
            End Get
            Set(ByVal value As String)
                mDigitText = value
                Invalidate()
            End Set
        End Property

        ' The text is drawn as large as the control allows.
        Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
            Using font As New Font(FontFamily.GenericMonospace, Math.Max(ClientSize.Height * 0.7F, 1), FontStyle.Bold, GraphicsUnit.Pixel)
                Dim size As SizeF = e.Graphics.MeasureString(mDigitText, font)
                Dim scale As Single = Math.Min(1, ClientSize.Width / Math.Max(size.Width, 1))
                Using fitted As New Font(font.FontFamily, Math.Max(font.Size * scale, 1), FontStyle.Bold, GraphicsUnit.Pixel),
                      brush As New SolidBrush(mDigitColor),
                      format As New StringFormat() With {.Alignment = StringAlignment.Center, .LineAlignment = StringAlignment.Center}
                    e.Graphics.DrawString(mDigitText, fitted, brush, ClientRectangle, format)
                End Using
            End Using
        End Sub

    End Class

End Namespace

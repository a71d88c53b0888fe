' Stand-in for the FontAwesome.Sharp library (not served by NuGet here): a Button that shows one
' glyph of the FontAwesome font family (Debian's fonts-font-awesome), with only the members that
' ValviZa uses. Its root namespace is FontAwesome.Sharp.
''' <summary>The font's code points of the icons that ValviZa names.</summary>
Public Enum IconChar
    Check = &HF00C
    Road = &HF018
    Sync = &HF021
    TimesCircle = &HF057
    Minus = &HF068
    Save = &HF0C7
    Bars = &HF0C9
End Enum

Public Enum FlipOrientation
    Normal = 0
End Enum

Public Class IconButton
    Inherits Button


    Private vIconChar As IconChar
    Private vIconColor As Color = Color.Black
    Private vIconSize As Integer = 48

    Public Property Flip As FlipOrientation = FlipOrientation.Normal
    Public Property Rotation As Double = 0

    Public Property IconChar As IconChar
        Get
            Return vIconChar
        End Get
        Set(value As IconChar)
            vIconChar = value
            DesenhaIcone()
        End Set
    End Property

    Public Property IconColor As Color
        Get
            Return vIconColor
        End Get
        Set(value As Color)
            vIconColor = value
            DesenhaIcone()
        End Set
    End Property

    Public Property IconSize As Integer
        Get
            Return vIconSize
        End Get
        Set(value As Integer)
            vIconSize = value
            DesenhaIcone()
        End Set
    End Property

    ''' <summary>Renders the glyph into Image with the installed FontAwesome family.</summary>
    Private Sub DesenhaIcone()
        If vIconChar = 0 OrElse vIconSize <= 0 Then
            Image = Nothing
            Return
        End If
        Dim vBitmap As New Bitmap(vIconSize, vIconSize)
        Using vFont As New Font("FontAwesome", vIconSize * 0.75F, GraphicsUnit.Pixel),
              vGraph As Graphics = Graphics.FromImage(vBitmap),
              vBrush As New SolidBrush(vIconColor),
              vFormat As New StringFormat()
            vFormat.Alignment = StringAlignment.Center
            vFormat.LineAlignment = StringAlignment.Center
            vGraph.TextRenderingHint = Drawing.Text.TextRenderingHint.AntiAlias
            vGraph.DrawString(ChrW(vIconChar), vFont, vBrush, New RectangleF(0, 0, vIconSize, vIconSize), vFormat)
        End Using
        Image = vBitmap
    End Sub
End Class

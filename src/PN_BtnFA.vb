' A flat FontAwesome icon button that paints a rounded border over its own surface, swaps its icon
' colour on hover, and can act as a checkable toggle where checking one button unchecks every
' other PN_BtnFA with the same parent. The Paint handler calls DesenhaBorda with the border size,
' radius and corner fill colour held in fields set through the PN_ properties. The checked setter,
' the Enabled handler and the hover handlers each save a colour before changing it and restore it
' later. vBackColorOrigem is written both by PN_Checked and by the disabled branch, so both paths
' restore the same saved background.
Imports System.Drawing.Drawing2D

Public Class PN_BtnFA
    Inherits FontAwesome.Sharp.IconButton

    Private vBorderRadius As Integer
    Private vBorderSize As Integer
    ''' <summary>
    ''' Colour used to fill the corner areas outside the rounded arcs, so it should match whatever
    ''' lies behind the button.
    ''' </summary>
    Private vBackColorParent As Color
    ''' <summary>
    ''' Background saved before checking or disabling and restored on uncheck or re-enable;
    ''' Color.Empty, which Nothing compares equal to, means nothing has been saved.
    ''' </summary>
    Private vBackColorOrigem As Color
    Private vChkColorChecked As Color
    ''' <summary>
    ''' MouseOverBackColor saved when the button is checked with a checked colour set, and restored
    ''' when it is unchecked.
    ''' </summary>
    Private vChkColorOrigem As Color
    Private vChkColorHover As Color

    ''' <summary>
    ''' Icon colour saved on MouseMove while a hover colour is set, and restored on MouseLeave.
    ''' </summary>
    Private vIconColorOrigem As Color
    Private vIconColorHover As Color
    Private vIsCheck As Boolean
    Private vChecked As Boolean

    Private vStyle As String

    Public Sub New()
        MyBase.New
        Me.InitializeComponent()
        MyBase.BackColor = Color.FromArgb(40, 172, 100)
        MyBase.FlatAppearance.BorderColor = System.Drawing.Color.FromArgb(36, 155, 89)
        MyBase.FlatAppearance.BorderSize = 0
        MyBase.FlatAppearance.MouseDownBackColor = System.Drawing.Color.FromArgb(36, 155, 89)
        MyBase.FlatAppearance.MouseOverBackColor = System.Drawing.Color.FromArgb(86, 186, 131)
        MyBase.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        MyBase.Flip = FontAwesome.Sharp.FlipOrientation.Normal
        Me.Font = New System.Drawing.Font("Segoe UI", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ForeColor = System.Drawing.Color.White
        MyBase.IconChar = FontAwesome.Sharp.IconChar.Check
        MyBase.IconColor = System.Drawing.Color.White
        MyBase.Location = New System.Drawing.Point(132, 556)
        MyBase.Margin = New System.Windows.Forms.Padding(0)
        MyBase.Rotation = 0.0R
        MyBase.Size = New System.Drawing.Size(160, 42)
        MyBase.TabIndex = 141
        MyBase.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        MyBase.UseVisualStyleBackColor = False

        ' Until PN_BorderBackColor is set, the corners are filled with the button's own green, so
        ' they only look rounded when this matches the surface behind the button.
        vBackColorParent = MyBase.BackColor

        ' A radius of 4 gives 2-pixel corner cut-outs, but vBorderSize stays 0, so no border or
        ' rounding is painted until PN_BorderSize is set above zero.
        vBorderRadius = 4
        vIsCheck = False
        vChecked = False

    End Sub

    Private Sub PN_BtnFA_Paint(sender As Object, e As PaintEventArgs) Handles MyBase.Paint
        Dim vCorBorda As Color = MyBase.FlatAppearance.BorderColor
        If vBorderSize = 0 Then vCorBorda = Me.BackColor

        DesenhaBorda(e, vBackColorParent, vCorBorda, vBorderSize, vBorderRadius)

    End Sub

    ''' <summary>
    ''' Draws the border stroke, then for each corner covers the square-corner pixels outside a
    ''' quarter circle with varCorFundo and strokes that quarter arc in the border colour. The
    ''' Double arguments reach the Rectangle constructors through VB's implicit conversion, which
    ''' rounds halves to even, so a radius of 5 gives halves of 2 pixels.
    ''' </summary>
    Private Sub DesenhaBorda(ByRef e As PaintEventArgs, varCorFundo As Color, varCorBorda As Color, varSBorder As Double, varRadius As Double)

        ' With no border the method draws nothing, rounded corners included, so a radius on its
        ' own has no visible effect.
        If (varSBorder = 0) Then Exit Sub

        Dim graph As Graphics = e.Graphics
        Dim brush As Brush = New System.Drawing.SolidBrush(varCorFundo)
        graph.SmoothingMode = SmoothingMode.AntiAlias

        Dim pen As New Pen(varCorBorda, CInt(varSBorder)) 'Cor do contorno
        Dim penMiolo As New Pen(varCorBorda, CInt(varSBorder)) 'Cor do contorno
        Dim pencheck As New Pen(Color.Green, CInt(varSBorder)) 'Cor Check

        Dim rectBase As New Rectangle(0, 0, Me.Width - 1, Me.Height - 1)
        ' The rectangle is inset by half the pen width so that the stroke, which is centred on the
        ' path, lies inside the control: size 2 on a 160×42 button gives (1,1,158,40), whose
        ' vertical edges at x 1 and 159 paint pixels 0–2 and 158–160.
        Dim rectContorno = New Rectangle(varSBorder / 2, varSBorder / 2, Me.Width - varSBorder, Me.Height - varSBorder)

        graph.DrawRectangle(pen, rectContorno)

        ' A zero radius leaves the plain square border.
        If varRadius = 0 Then Exit Sub

        ' Top-left corner: removing the right half and the bottom half of the radius-sized square
        ' leaves its outer quarter (2×2 for radius 4), and removing the inscribed circle then
        ' leaves only the pixels outside the curve, which get the corner fill.
        Dim rectCorner As New Rectangle(0, 0, varRadius, varRadius)
        Dim rectRegion As New Region(rectCorner)
        Dim rectPath As New GraphicsPath
        Dim rectAdd = New Rectangle(rectCorner.X + varRadius / 2, rectCorner.Y, varRadius / 2, varRadius)

        'Cead
        rectPath.AddRectangle(rectAdd)
        rectRegion.Exclude(rectPath)

        'Pescoço
        rectPath = New GraphicsPath()
        rectAdd = New Rectangle(rectCorner.X, rectCorner.Y + varRadius / 2, varRadius, varRadius / 2)
        rectPath.AddRectangle(rectAdd)
        rectRegion.Exclude(rectPath)

        ' The circle is moved in by half the border width so that its arc lines up with the inset
        ' border stroke.
        rectCorner.X += CInt(varSBorder / 2)
        rectCorner.Y += CInt(varSBorder / 2)
        'Circulo
        rectPath = New GraphicsPath()
        rectPath.AddEllipse(rectCorner)
        rectRegion.Exclude(rectPath)

        graph.FillRegion(brush, rectRegion)
        ' Angles 180 to 270 trace the upper-left quarter of the circle, joining the top and left
        ' border lines.
        graph.DrawArc(penMiolo, rectCorner, 180, 90)

        '----------------------------------------
        rectCorner = New Rectangle(rectBase.Width - CInt(varRadius), 0, varRadius, varRadius)
        ' Top-right corner: with Width 160 and radius 4, rectBase.Width is 159, so the square
        ' starts at x 155. The region is one pixel wider to reach the last column, and after the
        ' bottom and left halves are removed the filled area spans x 157–160, y 0–2.
        rectRegion = New Region(New Rectangle(rectCorner.X, rectCorner.Y, rectCorner.Width + 1, rectCorner.Height))

        rectPath = New GraphicsPath()
        rectAdd = New Rectangle(rectCorner.X, rectCorner.Y + CInt(varRadius / 2), CInt(varRadius) + 1, varRadius / 2)
        rectPath.AddRectangle(rectAdd)
        rectRegion.Exclude(rectPath)

        rectPath = New GraphicsPath()
        rectAdd = New Rectangle(rectCorner.X, rectCorner.Y, varRadius / 2, varRadius)
        rectPath.AddRectangle(rectAdd)
        rectRegion.Exclude(rectPath)

        rectPath = New GraphicsPath()
        rectPath.AddEllipse(rectCorner)
        rectRegion.Exclude(rectPath)

        graph.FillRegion(brush, rectRegion)

        ' 270 to 360 degrees is the upper-right quarter.
        graph.DrawArc(penMiolo, rectCorner, 270, 90)

        '----------------------------------------
        rectCorner = New Rectangle(rectBase.X + rectBase.Width - CInt(varRadius), rectBase.X + rectBase.Height - CInt(varRadius), varRadius, varRadius)
        ' Bottom-right corner: for a 160×42 button and radius 4 the square is at (155,37). The
        ' region is shifted one pixel down and right, and removing the top and left halves leaves
        ' x 157–160, y 39–42. The arc from 0 to 90 degrees is the lower-right quarter.
        rectRegion = New Region(New Rectangle(rectCorner.X + 1, rectCorner.Y + 1, rectCorner.Width, rectCorner.Height))

        rectPath = New GraphicsPath()
        rectAdd = New Rectangle(rectCorner.X, rectCorner.Y, CInt(varRadius) + 1, varRadius / 2)
        rectPath.AddRectangle(rectAdd)
        rectRegion.Exclude(rectPath)

        rectPath = New GraphicsPath()
        rectAdd = New Rectangle(rectCorner.X, rectCorner.Y, varRadius / 2, CInt(varRadius) + 1)
        rectPath.AddRectangle(rectAdd)
        rectRegion.Exclude(rectPath)

        rectPath = New GraphicsPath()
        rectPath.AddEllipse(rectCorner)
        rectRegion.Exclude(rectPath)

        graph.FillRegion(brush, rectRegion)


        graph.DrawArc(penMiolo, rectCorner, 0, 90)

        '----------------------------------------
        rectCorner = New Rectangle(0, rectBase.Y + rectBase.Height - CInt(varRadius), varRadius, varRadius)
        ' Bottom-left corner: for height 42 the square is at (0,37). The region moves one pixel
        ' down, and removing the top and right halves leaves x 0–2, y 39–42. The arc from 90 to
        ' 180 degrees is the lower-left quarter.
        rectRegion = New Region(New Rectangle(rectCorner.X, rectCorner.Y + 1, rectCorner.Width, rectCorner.Height))

        rectPath = New GraphicsPath()
        rectAdd = New Rectangle(rectCorner.X, rectCorner.Y, varRadius, varRadius / 2)
        rectPath.AddRectangle(rectAdd)
        rectRegion.Exclude(rectPath)

        rectPath = New GraphicsPath()
        rectAdd = New Rectangle(rectCorner.X + CInt(varRadius / 2), rectCorner.Y, varRadius / 2, CInt(varRadius) + 1)
        rectPath.AddRectangle(rectAdd)
        rectRegion.Exclude(rectPath)

        rectPath = New GraphicsPath()
        rectPath.AddEllipse(rectCorner)
        rectRegion.Exclude(rectPath)

        graph.FillRegion(brush, rectRegion)

        graph.DrawArc(penMiolo, rectCorner, 90, 90)

    End Sub

    Private Sub DesenhaBorda2(ByRef e As PaintEventArgs, varCorFundo As Color, varCorBorda As Color, varSBorder As Double, Optional varRadius As Double = 4)

        Dim graph As Graphics = e.Graphics
        Dim brush As Brush = New System.Drawing.SolidBrush(varCorFundo)
        graph.SmoothingMode = SmoothingMode.AntiAlias

        Dim pen As New Pen(Color.Black, 1) 'Cor do contorno
        Dim penMiolo As New Pen(Color.Red, CInt(varSBorder)) 'Cor do contorno

        Dim rectBase As New Rectangle(0, 0, Me.Width - 1, Me.Height - 1)
        Dim rectContorno = New Rectangle(varSBorder / 2, varSBorder / 2, Me.Width - varSBorder, Me.Height - varSBorder)

        graph.DrawRectangle(penMiolo, rectContorno)

        Dim rectCorner As New Rectangle(0, 0, varRadius, varRadius)
        Dim rectRegion As New Region(rectCorner)
        Dim rectPath As New GraphicsPath
        Dim rectAdd = New Rectangle(rectCorner.X + varRadius / 2, rectCorner.Y, varRadius / 2, varRadius)

        'Cead
        rectPath.AddRectangle(rectAdd)
        rectRegion.Exclude(rectPath)

        'Pescoço
        rectPath = New GraphicsPath()
        rectAdd = New Rectangle(rectCorner.X, rectCorner.Y + varRadius / 2, varRadius, varRadius / 2)
        rectPath.AddRectangle(rectAdd)
        rectRegion.Exclude(rectPath)

        rectCorner.X += CInt(varSBorder / 2)
        rectCorner.Y += CInt(varSBorder / 2)
        'Circulo
        rectPath = New GraphicsPath()
        rectPath.AddEllipse(rectCorner)
        rectRegion.Exclude(rectPath)

        graph.FillRegion(brush, rectRegion)
        graph.DrawArc(penMiolo, rectCorner, 180, 90)

        '----------------------------------------
        rectCorner = New Rectangle(rectBase.Width - CInt(varRadius) + 1, 0, varRadius, varRadius)
        rectRegion = New Region(rectCorner)

        rectPath = New GraphicsPath()
        rectAdd = New Rectangle(rectCorner.X, rectCorner.Y + CInt(varRadius / 2), varRadius, varRadius / 2)
        rectPath.AddRectangle(rectAdd)
        rectRegion.Exclude(rectPath)

        rectPath = New GraphicsPath()
        rectAdd = New Rectangle(rectCorner.X, rectCorner.Y, varRadius / 2, varRadius)
        rectPath.AddRectangle(rectAdd)
        rectRegion.Exclude(rectPath)

        rectCorner.X -= CInt(varSBorder / 2)
        rectCorner.Y += CInt(varSBorder / 2)
        rectPath = New GraphicsPath()
        rectPath.AddEllipse(rectCorner)
        rectRegion.Exclude(rectPath)

        graph.FillRegion(brush, rectRegion)

        graph.DrawArc(penMiolo, rectCorner, 270, 90)

        '----------------------------------------
        rectCorner = New Rectangle(rectBase.X + rectBase.Width - CInt(varRadius) + 1, rectBase.X + rectBase.Height - CInt(varRadius) + 1, varRadius, varRadius)
        rectRegion = New Region(rectCorner)

        rectPath = New GraphicsPath()
        rectAdd = New Rectangle(rectCorner.X, rectCorner.Y, varRadius, varRadius / 2)
        rectPath.AddRectangle(rectAdd)
        rectRegion.Exclude(rectPath)

        rectPath = New GraphicsPath()
        rectAdd = New Rectangle(rectCorner.X, rectCorner.Y, varRadius / 2, varRadius)
        rectPath.AddRectangle(rectAdd)
        rectRegion.Exclude(rectPath)

        rectCorner.X -= CInt(varSBorder / 2)
        rectCorner.Y -= CInt(varSBorder / 2)
        rectPath = New GraphicsPath()
        rectPath.AddEllipse(rectCorner)
        rectRegion.Exclude(rectPath)

        graph.FillRegion(brush, rectRegion)

        graph.DrawArc(penMiolo, rectCorner, 0, 90)

        '----------------------------------------
        rectCorner = New Rectangle(0, rectBase.Y + rectBase.Height - CInt(varRadius) + 1, varRadius, varRadius)
        rectRegion = New Region(rectCorner)

        rectPath = New GraphicsPath()
        rectAdd = New Rectangle(rectCorner.X, rectCorner.Y, varRadius, varRadius / 2)
        rectPath.AddRectangle(rectAdd)
        rectRegion.Exclude(rectPath)

        rectPath = New GraphicsPath()
        rectAdd = New Rectangle(rectCorner.X + CInt(varRadius / 2), rectCorner.Y, varRadius / 2, varRadius)
        rectPath.AddRectangle(rectAdd)
        rectRegion.Exclude(rectPath)

        rectCorner.X += CInt(varSBorder / 2)
        rectCorner.Y -= CInt(varSBorder / 2)
        rectPath = New GraphicsPath()
        rectPath.AddEllipse(rectCorner)
        rectRegion.Exclude(rectPath)

        graph.FillRegion(brush, rectRegion)

        graph.DrawArc(penMiolo, rectCorner, 90, 90)

    End Sub


    ''' <summary>
    ''' Estilo do Botão.
    ''' </summary>
    Public Property PN_Style As String
        Get
            Return Me.vStyle
        End Get
        Set(ByVal Value As String)
            Me.vStyle = Value
        End Set
    End Property


    ''' <summary>
    ''' Setting the radius, size or corner colour only stores the value and does not invalidate the
    ''' control, so the change shows on the next repaint.
    ''' </summary>
    Public Property PN_BorderRadius As Integer
        Get
            Return Me.vBorderRadius
        End Get
        Set(ByVal Value As Integer)
            Me.vBorderRadius = Value
        End Set
    End Property

    Public Property PN_BorderSize As Integer
        Get
            Return Me.vBorderSize
        End Get
        Set(ByVal Value As Integer)
            Me.vBorderSize = Value
        End Set
    End Property

    ''' <summary>
    ''' Colour painted into the corner areas; set it to the parent's background for the corners to
    ''' look cut away.
    ''' </summary>
    Public Property PN_BorderBackColor As Color
        Get
            Return Me.vBackColorParent
        End Get
        Set(ByVal Value As Color)

            Me.vBackColorParent = Value

        End Set
    End Property

    ''' <summary>
    ''' Icon colour used while the mouse is over the button; leaving it as Color.Empty turns the
    ''' hover swap off.
    ''' </summary>
    Public Property PN_IconColorHover As Color
        Get
            Return Me.vIconColorHover
        End Get
        Set(ByVal Value As Color)
            Me.vIconColorHover = Value
        End Set
    End Property

    Private Sub PN_BtnFA_MouseMove(sender As Object, e As MouseEventArgs) Handles MyBase.MouseMove
        If Not (Me.vIconColorHover = Nothing) Then
            ' The original colour is saved only while the icon is not already showing the hover
            ' colour, so repeated MouseMove events do not overwrite it with the hover colour.
            If Not (MyBase.IconColor = vIconColorHover) Then vIconColorOrigem = MyBase.IconColor
            MyBase.IconColor = vIconColorHover
        End If

    End Sub

    Private Sub PN_BtnFA_MouseLeave(sender As Object, e As EventArgs) Handles MyBase.MouseLeave
        ' Restores only after a hover has saved a colour, so leaving the button has no effect when
        ' no hover colour was ever set.
        If Not Me.vIconColorOrigem = Nothing Then MyBase.IconColor = vIconColorOrigem

    End Sub

    ''' <summary>
    ''' Habilita a opção de ficar CHECK, caso propriedade CHECK Seja declarada como TRUE, implica em que Botão Tenha um estado On/Off, individualmente cada botão,
    ''' com uma cor padrão de seleção. 
    ''' </summary>
    Public Property PN_IsCheck As Boolean
        Get
            Return Me.vIsCheck
        End Get
        Set(ByVal Value As Boolean)
            Me.vIsCheck = Value
        End Set
    End Property

    ''' <summary>
    ''' Setting True saves the current background and MouseOverBackColor, applies the checked
    ''' colours if PN_ColorChecked is set, and then unchecks every other PN_BtnFA in the same
    ''' Parent, which makes radio-style groups per container. Setting False restores the saved
    ''' colours where any were saved. The setter does not look at PN_IsCheck, so code can check a
    ''' button whose clicks do not toggle.
    ''' </summary>
    Public Property PN_Checked As Boolean
        Get
            Return Me.vChecked
        End Get
        Set(ByVal Value As Boolean)
            Me.vChecked = Value

            If Value Then
                If Not (Me.vChkColorChecked = Nothing) Then
                    'salva Cor Atual Caso Mude
                    vBackColorOrigem = Me.BackColor

                    'Nova Cor
                    Me.BackColor = vChkColorChecked

                    vChkColorOrigem = MyBase.FlatAppearance.MouseOverBackColor
                    ' Without a checked hover colour, the existing MouseOverBackColor stays in use
                    ' while the button is checked.
                    If Not (Me.vChkColorHover = Nothing) Then
                        Me.FlatAppearance.MouseOverBackColor = vChkColorHover
                    End If

                End If

                'Desmarca os outros botoes FA na area do painel que estão denotando estado de Check
                Dim vParent As System.Windows.Forms.Control = MyBase.Parent
                ' A button not yet placed in a container is checked without unchecking anything.
                If Not IsNothing(vParent) Then
                    For i As Integer = 0 To vParent.Controls.Count - 1
                        If TypeOf vParent.Controls(i) Is PN_BtnFA Then
                            Dim vChkBtn As PN_BtnFA = vParent.Controls(i)
                            ' Siblings are told apart by reference, so buttons without a Name are
                            ' unchecked too, as are siblings with PN_IsCheck off. Unchecking a
                            ' sibling does not cascade, because the False branch never loops.
                            If vChkBtn IsNot Me Then
                                vChkBtn.PN_Checked = False
                            End If
                        End If
                    Next
                End If

            Else
                'Restaura Cor Original
                If Not Me.vBackColorOrigem = Nothing Then Me.BackColor = vBackColorOrigem
                If Not Me.vChkColorOrigem = Nothing Then Me.FlatAppearance.MouseOverBackColor = vChkColorOrigem
            End If

        End Set
    End Property


    ''' <summary>
    ''' Se o BOTAO Estiver em estado de CHECK, cor que vai preencher seu fundo, na situação de estar Checado (Ativo)
    ''' </summary>
    ''' <returns>System.Color</returns>
    Public Property PN_ColorChecked As Color
        Get
            Return Me.vChkColorChecked
        End Get
        Set(value As Color)
            Me.vChkColorChecked = value
        End Set
    End Property


    ''' <summary>
    ''' Se o BOTAO Estiver em estado de CHECK, cor que vai preencher seu fundo, na situação de estar Checado (Ativo), numa condição de Passagem de Mouse por cima.
    ''' </summary>
    Public Property PN_ColorCheckedHover As Color
        Get
            Return Me.vChkColorHover
        End Get
        Set(value As Color)
            Me.vChkColorHover = value
        End Set
    End Property

    Private Sub PN_BtnFA_Click(sender As Object, e As EventArgs) Handles MyBase.Click
        ' Clicks toggle only when PN_IsCheck is on. Turning a checked button off this way leaves
        ' its siblings unchecked, so a group can end up with none checked.
        If Me.vIsCheck Then PN_Checked = Not PN_Checked
    End Sub

    ''' <summary>
    ''' Disabling greys the button and enabling restores the saved colour, or the checked colour
    ''' while the button is checked. The colour is saved only if none is stored yet, so a repeated
    ''' disable cannot store Silver as the original.
    ''' </summary>
    Private Sub PN_BtnFA_EnabledChanged(sender As Object, e As EventArgs) Handles Me.EnabledChanged
        If Me.Enabled Then
            If Me.vChecked And Not (Me.vChkColorChecked = Nothing) Then
                Me.BackColor = vChkColorChecked
            ElseIf Not Me.vBackColorOrigem = Nothing Then
                Me.BackColor = vBackColorOrigem
            End If

        Else

            If (Me.vBackColorOrigem = Nothing) Then
                Me.vBackColorOrigem = Me.BackColor
            End If

            ' A transparent background is left unchanged when the button is disabled.
            If Not (Me.BackColor = Color.Transparent) Then
                Me.BackColor = Color.Silver
            End If
        End If

    End Sub

End Class

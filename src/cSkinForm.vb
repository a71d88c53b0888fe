''' <summary>
''' Recolors a form and its nested controls from a skin image by reading every color from fixed
''' pixel positions through Get_Color. Skin_Form loads a PNG chosen by model name and copies it into
''' a bitmap. It first lets SubControls walk the control tree recursively, styling by control type
''' and name, then overrides specific named panels and buttons so that these targeted assignments
''' win. Buttons with a PN_Style take their colors from a separate per-style PNG instead. The skin
''' bitmap is shared by every call and disposed at the end of Skin_Form.
''' </summary>
Public Class cSkinForm

    Public Shared Sub Skin_Form(ByRef varForm As Form, ByVal varModelo As String)

        ' Falls back to the default skin when varModelo is empty; otherwise the model name goes
        ' into the file name, e.g. varModelo "azul" gives "\Skin\tela-azul.png" under the
        ' application path.
        Dim vPath As String = Funcoes.App_Path & "\Skin\tela-default.png"
        If varModelo <> "" Then
            vPath = Funcoes.App_Path & "\Skin\tela-" & varModelo & ".png"
        End If
        ' With no skin file the form keeps its current colors and nothing else runs.
        If cFile.Exists(vPath) = False Then
            Exit Sub
        End If

        ' The copy keeps no hold on the file, which is released at once.
        Dim vImagem As Image = Image.FromFile(vPath)
        Dim bitSkin As New Bitmap(vImagem)
        vImagem.Dispose()


        ' From here any failing step, such as a named control missing from this form, is skipped
        ' and the next line runs; an error raised inside SubControls abandons the rest of that
        ' tree walk and resumes after the call.
        On Error Resume Next
        ' Runs first so that the generic per-type colors it assigns, such as every Panel getting
        ' the body color, are overwritten by the targeted assignments below.
        SubControls(bitSkin, varForm)
        varForm.Controls("pnlTitulo").BackColor = Get_Color(bitSkin, 30, 5)
        varForm.Controls("pnlTitulo").Controls("lblTitulo").ForeColor = Get_Color(bitSkin, 22, 20)
        varForm.Controls("pnlTitulo").Controls("lblTitulo").BackColor = Get_Color(bitSkin, 32, 20)

        With CType(varForm.Controls("pnlMenuL").Controls("btnTitMenuL"), FontAwesome.Sharp.IconButton)
            .IconColor = Get_Color(bitSkin, 12, 60)
            .ForeColor = Get_Color(bitSkin, 12, 60)
        End With

        With CType(varForm.Controls("pnlMenuL").Controls("btnTitMenuH"), FontAwesome.Sharp.IconButton)
            .IconColor = Get_Color(bitSkin, 12, 60)
            .ForeColor = Get_Color(bitSkin, 12, 60)
        End With

        ' Only direct children of pnlMenuL are styled here; nested controls keep what SubControls
        ' gave them.
        For x = 0 To varForm.Controls("pnlMenuL").Controls.Count - 1

            If TypeOf (varForm.Controls("pnlMenuL").Controls(x)) Is PN_BtnFA Then
                With CType(varForm.Controls("pnlMenuL").Controls(x), PN_BtnFA)
                    .ForeColor = Get_Color(bitSkin, 22, 90)
                    .FlatAppearance.MouseOverBackColor = Get_Color(bitSkin, 26, 94)
                    .FlatAppearance.BorderColor = Get_Color(bitSkin, 20, 45)
                    .FlatAppearance.MouseDownBackColor = Get_Color(bitSkin, 32, 88)
                    .PN_ColorChecked = Get_Color(bitSkin, 26, 94)
                    .PN_ColorCheckedHover = Get_Color(bitSkin, 26, 94)
                End With
            End If
            ' Menu panels take the menu background, replacing the body color SubControls set on
            ' them.
            If TypeOf (varForm.Controls("pnlMenuL").Controls(x)) Is Panel Then
                varForm.Controls("pnlMenuL").Controls(x).BackColor = Get_Color(bitSkin, 20, 45)

                If varForm.Controls("pnlMenuL").Controls(x).Name = "pnlLinhaTitulo" Then
                    Dim pnlO As Panel = CType(varForm.Controls("pnlMenuL").Controls(x), Panel)
                    ' Each channel moves two thirds of the way toward white: a channel of 60 gives
                    ' (60 + 255 + 255) / 3 = 190.
                    Dim rO As Double = (pnlO.BackColor.R + 255 + 255) / 3
                    Dim gO As Double = (pnlO.BackColor.G + 255 + 255) / 3
                    Dim bO As Double = (pnlO.BackColor.B + 255 + 255) / 3
                    pnlO.BackColor = Color.FromArgb(CInt(rO), CInt(gO), CInt(bO))
                    pnlO.Visible = False
                End If
            End If

        Next
        varForm.Controls("pnlBody").BackColor = Get_Color(bitSkin, 55, 50)

        ' The top menu and the fixed left menu are styled only when the form name contains
        ' "principal" after lowering its case.
        If varForm.Name.ToLower.Contains("principal") Then
            For x = 0 To varForm.Controls("pnlTitulo").Controls("pnlMenuSup").Controls.Count - 1
                If TypeOf (varForm.Controls("pnlTitulo").Controls("pnlMenuSup").Controls(x)) Is PN_BtnFA Then
                    With CType(varForm.Controls("pnlTitulo").Controls("pnlMenuSup").Controls(x), PN_BtnFA)
                        .ForeColor = Get_Color(bitSkin, 84, 24)
                        .FlatAppearance.MouseOverBackColor = Get_Color(bitSkin, 95, 26)
                        .FlatAppearance.BorderColor = Get_Color(bitSkin, 62, 12)
                        .FlatAppearance.MouseDownBackColor = Get_Color(bitSkin, 95, 32)
                        .PN_ColorChecked = Get_Color(bitSkin, 95, 32)
                        .PN_ColorCheckedHover = Get_Color(bitSkin, 95, 32)
                        .PN_BorderBackColor = Get_Color(bitSkin, 30, 5)
                        .IconColor = Get_Color(bitSkin, 72, 24)
                        .BackColor = Get_Color(bitSkin, 62, 16)
                    End With
                End If
            Next

            For x = 0 To varForm.Controls("pnlBorda").Controls("pnlMenuLFixo").Controls.Count - 1
                If TypeOf (varForm.Controls("pnlBorda").Controls("pnlMenuLFixo").Controls(x)) Is FontAwesome.Sharp.IconButton Then
                    With CType(varForm.Controls("pnlBorda").Controls("pnlMenuLFixo").Controls(x), FontAwesome.Sharp.IconButton)
                        .ForeColor = Get_Color(bitSkin, 24, 114)
                        .FlatAppearance.MouseOverBackColor = Get_Color(bitSkin, 38, 118)
                        .FlatAppearance.BorderColor = Get_Color(bitSkin, 2, 102)
                        .FlatAppearance.MouseDownBackColor = Get_Color(bitSkin, 38, 124)
                        .IconColor = Get_Color(bitSkin, 12, 114)
                        .BackColor = Get_Color(bitSkin, 40, 110)
                    End With
                End If
            Next
        End If

        ' Unlike the earlier lookups, this one is checked, so the form and menu back colors change
        ' only when pnlMenuL exists.
        If IsNothing(varForm.Controls("pnlMenuL")) = False Then
            varForm.Controls("pnlMenuL").BackColor = Get_Color(bitSkin, 20, 45)
            varForm.BackColor = Get_Color(bitSkin, 20, 45)
        End If
        bitSkin.Dispose()

    End Sub
    ''' <summary>
    ''' Reads one pixel and returns it as an opaque color, dropping the image's alpha; coordinates
    ''' outside the bitmap make GetPixel throw, and Skin_Form's error handling absorbs that.
    ''' </summary>
    Private Shared Function Get_Color(ByVal varImg As Bitmap, ByVal X As Integer, ByVal Y As Integer) As Color
        Dim R As Integer = varImg.GetPixel(X, Y).R
        Dim G As Integer = varImg.GetPixel(X, Y).G
        Dim B As Integer = varImg.GetPixel(X, Y).B
        Return Color.FromArgb(R, G, B)
    End Function


    Private Shared Sub SubControls(b As Bitmap, varControl As Control)
        ' Walks only the direct children of varControl and recurses into containers at the end of
        ' the loop body, so each control is styled before its own children.
        For Each c As Control In varControl.Controls

            ' TabPage derives from Panel, so tab pages also match the Panel test below, which sets
            ' the same color again and recurses into them.
            If TypeOf (c) Is TabPage Then
                c.BackColor = Get_Color(b, 55, 50)
            End If
            ' Label colors depend on the name's first letter: "L" recolors only transparent
            ' labels, while "l" recolors the text of transparent ones or, when opaque, both text
            ' and background.
            If TypeOf (c) Is Label Then
                If c.BackColor = Color.Transparent And cFormat.Left(c.Name, 1) = "L" Then
                    c.ForeColor = Get_Color(b, 62, 70)
                End If
                If cFormat.Left(c.Name, 1) = "l" Then
                    If c.BackColor = Color.Transparent Then
                        c.ForeColor = Get_Color(b, 62, 90)
                    Else
                        c.ForeColor = Get_Color(b, 82, 90)
                        c.BackColor = Get_Color(b, 94, 90)
                    End If
                End If
            End If
            If TypeOf (c) Is PN_Text Then
                With CType(c, PN_Text)
                    .ForeColor = Get_Color(b, 62, 90)
                    .PN_BackColorText = Get_Color(b, 72, 90)
                    .PN_BorderColorOn = Get_Color(b, 78, 90)
                End With
            End If
            If TypeOf (c) Is CheckBox Then
                c.ForeColor = Get_Color(b, 30, 5)
            End If

            If TypeOf (c) Is FontAwesome.Sharp.IconButton Then
                With CType(c, FontAwesome.Sharp.IconButton)
                    ' Buttons still on the default cursor get hover and pressed colors equal to
                    ' their current back color, so pointing at or pressing one shows no visual
                    ' change.
                    If .Cursor = Cursors.Default Then
                        .IconColor = Get_Color(b, 12, 60)
                        .ForeColor = Get_Color(b, 12, 60)
                        .FlatAppearance.MouseOverBackColor = .BackColor
                        .FlatAppearance.MouseDownBackColor = .BackColor
                    Else
                        .ForeColor = Get_Color(b, 22, 90)
                        .FlatAppearance.MouseOverBackColor = Get_Color(b, 26, 94)
                        .FlatAppearance.BorderColor = Get_Color(b, 20, 45)
                        .FlatAppearance.MouseDownBackColor = Get_Color(b, 32, 88)
                    End If
                End With
            End If


            If TypeOf (c) Is PN_BtnFA Then
                ' Buttons whose direct parent is pnlTitulo are left unchanged here.
                If c.Parent.Name <> "pnlTitulo" Then
                    With CType(c, PN_BtnFA)
                        ' Buttons with empty text take the icon color from the same pixel as the
                        ' title bar.
                        If c.Text = "" Then
                            .IconColor = Get_Color(b, 30, 5)
                        End If
                        ' A non-empty PN_Style gives the button a hand cursor and, when a matching
                        ' btn-<style>.png exists, draws all its colors from that second image
                        ' instead of the form skin.
                        If .PN_Style <> "" Then
                            .Cursor = Cursors.Hand
                            Dim varSkin As String = Funcoes.App_Path & "\Skin\btn-" & .PN_Style & ".png"
                            If cFile.Exists(varSkin) = True Then
                                Dim vImagemBT As Image = Image.FromFile(varSkin)
                                Dim bBT As New Bitmap(vImagemBT)
                                vImagemBT.Dispose()
                                ' The border surround takes the parent's back color, which for a
                                ' panel parent SubControls has already set before reaching its
                                ' children.
                                .PN_BorderBackColor = .Parent.BackColor
                                .FlatAppearance.BorderColor = Get_Color(bBT, 2, 2)
                                .ForeColor = Get_Color(bBT, 22, 14)
                                .IconColor = Get_Color(bBT, 12, 14)
                                .BackColor = Get_Color(bBT, 40, 12)
                                .FlatAppearance.MouseOverBackColor = Get_Color(bBT, 40, 16)
                                .FlatAppearance.MouseDownBackColor = Get_Color(bBT, 40, 22)
                                bBT.Dispose()
                            End If
                        End If
                        Dim varSkinICO As String
                        varSkinICO = Funcoes.App_Path() & "/skin/ico-" & .IconChar.ToString & ".png"
                        If cFile.Exists(varSkinICO) = True Then

                        End If
                    End With
                End If
            End If


            ' Header text uses the title pixel, and the grid lines are that color lightened two
            ' thirds toward white, e.g. a channel of 0 becomes (0 + 255 + 255) / 3 = 170.
            If TypeOf c Is DataGridView Then
                With CType(c, DataGridView)
                    .ColumnHeadersDefaultCellStyle.ForeColor = Get_Color(b, 30, 5)
                    Dim r1 As Double = (.ColumnHeadersDefaultCellStyle.ForeColor.R + 255 + 255) / 3
                    Dim g1 As Double = (.ColumnHeadersDefaultCellStyle.ForeColor.G + 255 + 255) / 3
                    Dim b1 As Double = (.ColumnHeadersDefaultCellStyle.ForeColor.B + 255 + 255) / 3
                    .GridColor = Color.FromArgb(CInt(r1), CInt(g1), CInt(b1))
                End With
            End If


            ' Only TabControl, Panel and GroupBox are descended into; children of other container
            ' types are not restyled.
            If TypeOf (c) Is TabControl Then
                Call SubControls(b, c)
            End If
            If TypeOf (c) Is Panel Then
                c.BackColor = Get_Color(b, 55, 50)
                Call SubControls(b, c)
            End If
            If TypeOf (c) Is GroupBox Then
                Call SubControls(b, c)
            End If


        Next
    End Sub


End Class

''' <summary>The main window's handling, its log, and the PN_ controls.</summary>
Public Class JanelaTests

    ''' <summary>
    ''' Calls a private instance method by name with the given arguments. It throws when no such
    ''' method exists.
    ''' </summary>
    Private Shared Sub Chama(ByVal varObjeto As Object, ByVal varMetodo As String, ByVal ParamArray varArgs() As Object)
        varObjeto.GetType().GetMethod(varMetodo, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(varObjeto, varArgs)
    End Sub

    <Fact>
    Public Sub Janela_ArrastaAlternaMinimizaEVolta()
        NovoBanco("valviza_janela")
        EscreveIni("ValviZa", "ModoBackup=0", "BDCliente=valviza_janela")
        Dim vPrincipal = AbrePrincipal()
        Try
            Dim vInicio As Point = vPrincipal.Location
            ' The first move, with no button, records the point (10,10). The second, with the left
            ' button at (25,3), moves the window by (+15, -7).
            Chama(vPrincipal, "lblTitulo_MouseMove", vPrincipal.lblTitulo, New MouseEventArgs(MouseButtons.None, 0, 10, 10, 0))
            Chama(vPrincipal, "lblTitulo_MouseMove", vPrincipal.lblTitulo, New MouseEventArgs(MouseButtons.Left, 0, 25, 3, 0))
            Assert.Equal(New Point(vInicio.X + 15, vInicio.Y - 7), vPrincipal.Location)

            Dim vPagina As Integer = vPrincipal.PN_Tab1.SelectedIndex
            vPrincipal.btnMenuH.PerformClick()
            ' btnMenuH switches pages, and a second click returns to the first page.
            Assert.NotEqual(vPagina, vPrincipal.PN_Tab1.SelectedIndex)
            vPrincipal.btnMenuH.PerformClick()
            Assert.Equal(vPagina, vPrincipal.PN_Tab1.SelectedIndex)

            ' Kept to show later that showing the window again did not rebuild the title's window.
            Dim vTitulo As IntPtr = vPrincipal.lblTitulo.Handle
            vPrincipal.btnMin.PerformClick()
            Assert.False(vPrincipal.Visible)
            Chama(vPrincipal, "NotifyIcon1_MouseClick", vPrincipal.NotifyIcon1, New MouseEventArgs(MouseButtons.Right, 1, 0, 0, 0))
            ' A right click on the tray icon leaves the window hidden; the left click below shows
            ' it.
            Assert.False(vPrincipal.Visible)
            Chama(vPrincipal, "NotifyIcon1_MouseClick", vPrincipal.NotifyIcon1, New MouseEventArgs(MouseButtons.Left, 1, 0, 0, 0))
            NoCanto(vPrincipal)
            ' Load ran once, and the title's windows were not rebuilt (a rebuild stacks lblTitulo
            ' over ☰ and –).
            Assert.Single(Text.RegularExpressions.Regex.Matches(vPrincipal.txtLog.Text, "-> Modo Brigdge"))
            Assert.Equal(vTitulo, vPrincipal.lblTitulo.Handle)
            vPrincipal.btnMin.PerformClick()
            ' The Logs menu item also brings the hidden window back to the corner.
            vPrincipal.LogsToolStripMenuItem.PerformClick()
            NoCanto(vPrincipal)

            ' The log keeps its last 500 characters and shows the end.
            For I = 1 To 40
                Chama(vPrincipal, "AddLogTXT", "linha " & I)
            Next
            ' Forty lines on top of the text already logged at load pass 500 characters. Only the
            ' last 500 remain, ending with the newest line, and the caret sits at the end.
            Assert.Equal(500, vPrincipal.txtLog.Text.Length)
            Assert.EndsWith("linha 40" & vbCrLf, vPrincipal.txtLog.Text)
            Assert.Equal(500, vPrincipal.txtLog.SelectionStart)
        Finally
            vPrincipal.Dispose()
        End Try
    End Sub

    ''' <summary>After the message loop has run, the window shows at the bottom right of the working area.</summary>
    Private Shared Sub NoCanto(ByVal varPrincipal As ValviZa.fPrincipal)
        ' The condition is never true, so this only pumps messages for one second before the
        ' checks.
        Espera(Function() False, 1)
        Assert.True(varPrincipal.Visible)
        Dim vArea As Rectangle = Screen.PrimaryScreen.WorkingArea
        ' The bottom right corner is worked out from the width and height of the primary screen's
        ' working area.
        Assert.Equal(New Point(vArea.Width - varPrincipal.Width, vArea.Height - varPrincipal.Height), varPrincipal.Location)
    End Sub

    <Fact>
    Public Sub ModoBackup_BandejaELogsMostramAJanela()
        NovoBanco("valviza_janela")
        EscreveIni("ValviZa", "ModoBackup=1", "BDCliente=valviza_janela")
        Dim vPrincipal = AbrePrincipal()
        Try
            ' ModoBackup 1 hides the window to the tray once load ends.
            Assert.True(Espera(Function() Not vPrincipal.Visible, 10))
            Dim vProximo As String = vPrincipal.lblProximoBCK.Text
            Chama(vPrincipal, "NotifyIcon1_MouseClick", vPrincipal.NotifyIcon1, New MouseEventArgs(MouseButtons.Left, 1, 0, 0, 0))
            NoCanto(vPrincipal)
            vPrincipal.btnMin.PerformClick()
            vPrincipal.LogsToolStripMenuItem.PerformClick()
            NoCanto(vPrincipal)
            ' Showing the window from the tray or from Logs leaves the next backup time unchanged.
            Assert.Equal(vProximo, vPrincipal.lblProximoBCK.Text)
        Finally
            vPrincipal.Dispose()
        End Try
    End Sub

    <Fact>
    Public Sub LogArquivo_PorNomeEDia()
        ValviZa.cFile.AddLogArqTXT("teste do log", "janela")
        ' The log goes to Log-<name>-yyyyMMdd.TXT, and each line holds " - " before the text.
        Assert.Contains(" - teste do log", File.ReadAllText(Path.Combine(Pasta, "Logs", "Log-janela-" & Format(Date.Now, "yyyyMMdd") & ".TXT")))
    End Sub

    ''' <summary>Raises the mouse events that a pointer over the button would.</summary>
    Private Class Botao
        Inherits ValviZa.PN_BtnFA
        ''' <summary>
        ''' Passa and Sai make the protected mouse handlers callable from the test.
        ''' </summary>
        Public Sub Passa()
            OnMouseMove(New MouseEventArgs(MouseButtons.None, 0, 5, 5, 0))
        End Sub
        Public Sub Sai()
            OnMouseLeave(EventArgs.Empty)
        End Sub
    End Class

    <Fact>
    Public Sub PN_BtnFA_Contorno_Foco_Desabilitado_E_Check()
        ' Made at run time, without a Name.
        Using vPainel As New Panel(), vA As New Botao With {.PN_IsCheck = True, .PN_ColorChecked = Color.Navy},
              vB As New Botao With {.PN_IsCheck = True, .PN_ColorChecked = Color.Navy}
            ' The two check buttons share one parent, and the clicks below rely on that.
            vPainel.Controls.AddRange({vA, vB})
            vA.PN_BorderSize = 2
            vA.FlatAppearance.BorderColor = Color.Red
            Using vImagem As New Bitmap(vA.Width, vA.Height)
                vA.DrawToBitmap(vImagem, New Rectangle(0, 0, vA.Width, vA.Height))
                ' With border size 2 in red, the pixel one column in at half height is red.
                Assert.Equal(Color.Red.ToArgb(), vImagem.GetPixel(1, vA.Height \ 2).ToArgb())
            End Using

            vA.PN_IconColorHover = Color.Orange
            vA.Passa()
            Assert.Equal(Color.Orange, vA.IconColor)
            vA.Sai()
            ' Leaving restores white after the hover colour.
            Assert.Equal(Color.White, vA.IconColor)

            Dim vCor As Color = vA.BackColor
            vA.Enabled = False
            ' Disabled shows silver. Enabling again restores the colour held before.
            Assert.Equal(Color.Silver, vA.BackColor)
            vA.Enabled = True
            Assert.Equal(vCor, vA.BackColor)

            vA.PerformClick()
            Assert.True(vA.PN_Checked)
            Assert.Equal(Color.Navy, vA.BackColor)
            vA.Enabled = False
            vA.Enabled = True
            ' A checked button keeps navy through disable and enable.
            Assert.Equal(Color.Navy, vA.BackColor)
            vB.PerformClick()
            Assert.True(vB.PN_Checked)
            Assert.False(vA.PN_Checked)
            ' Checking B unchecks A and gives A back its unchecked colour.
            Assert.Equal(vCor, vA.BackColor)
        End Using
    End Sub

    <Fact>
    Public Sub PN_Tab_SemAbas()
        Using vTab As New ValviZa.PN_Tab()
            vTab.PN_MostraAbas = False
            ' Hiding the tabs shrinks ItemSize to 1 by 1. Showing them sets 20 by 20.
            Assert.Equal(New Size(1, 1), vTab.ItemSize)
            vTab.PN_MostraAbas = True
            Assert.Equal(New Size(20, 20), vTab.ItemSize)
        End Using
    End Sub

End Class

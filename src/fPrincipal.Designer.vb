<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class fPrincipal
    Inherits System.Windows.Forms.Form

    'Descartar substituições de formulário para limpar a lista de componentes.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Exigido pelo Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'OBSERVAÇÃO: o procedimento a seguir é exigido pelo Windows Form Designer
    'Pode ser modificado usando o Windows Form Designer.  
    'Não o modifique usando o editor de códigos.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(fPrincipal))
        Me.pnlTitulo = New System.Windows.Forms.Panel()
        Me.lblTitulo = New System.Windows.Forms.Label()
        Me.picIcon = New FontAwesome.Sharp.IconButton()
        Me.pnlBody = New System.Windows.Forms.Panel()
        Me.LblValviZaINI = New System.Windows.Forms.Label()
        Me.lblEmpresaNF = New System.Windows.Forms.Label()
        Me.lblProximoBCK = New System.Windows.Forms.Label()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.lblDiaProcessando = New System.Windows.Forms.Label()
        Me.LblInicio = New System.Windows.Forms.Label()
        Me.lblEmpresa = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.lblTerminal = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.lblVersaoBuild = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.lblHora = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.lblStatus = New System.Windows.Forms.Label()
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.NotifyIcon1 = New System.Windows.Forms.NotifyIcon(Me.components)
        Me.ContextMenuStrip1 = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.LogsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.SairToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.PN_Tab1 = New ValviZa.PN_Tab()
        Me.TabPage1 = New System.Windows.Forms.TabPage()
        Me.txtLog = New System.Windows.Forms.RichTextBox()
        Me.TabPage2 = New System.Windows.Forms.TabPage()
        Me.lstIgnore = New System.Windows.Forms.ListBox()
        Me.PN_BtnFA1 = New ValviZa.PN_BtnFA()
        Me.btnBridge = New ValviZa.PN_BtnFA()
        Me.btnMenuH = New ValviZa.PN_BtnFA()
        Me.btnMin = New ValviZa.PN_BtnFA()
        Me.btnFechar = New ValviZa.PN_BtnFA()
        Me.pnlTitulo.SuspendLayout()
        Me.pnlBody.SuspendLayout()
        Me.ContextMenuStrip1.SuspendLayout()
        Me.PN_Tab1.SuspendLayout()
        Me.TabPage1.SuspendLayout()
        Me.TabPage2.SuspendLayout()
        Me.SuspendLayout()
        '
        'pnlTitulo
        '
        Me.pnlTitulo.BackColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(150, Byte), Integer), CType(CType(199, Byte), Integer))
        Me.pnlTitulo.Controls.Add(Me.btnMenuH)
        Me.pnlTitulo.Controls.Add(Me.btnMin)
        Me.pnlTitulo.Controls.Add(Me.lblTitulo)
        Me.pnlTitulo.Controls.Add(Me.picIcon)
        Me.pnlTitulo.Controls.Add(Me.btnFechar)
        Me.pnlTitulo.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlTitulo.Location = New System.Drawing.Point(0, 0)
        Me.pnlTitulo.Name = "pnlTitulo"
        Me.pnlTitulo.Size = New System.Drawing.Size(474, 58)
        Me.pnlTitulo.TabIndex = 3
        '
        'lblTitulo
        '
        Me.lblTitulo.Dock = System.Windows.Forms.DockStyle.Left
        Me.lblTitulo.Font = New System.Drawing.Font("Segoe UI", 24.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTitulo.ForeColor = System.Drawing.Color.White
        Me.lblTitulo.Location = New System.Drawing.Point(58, 0)
        Me.lblTitulo.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.lblTitulo.Name = "lblTitulo"
        Me.lblTitulo.Padding = New System.Windows.Forms.Padding(0, 0, 0, 4)
        Me.lblTitulo.Size = New System.Drawing.Size(341, 58)
        Me.lblTitulo.TabIndex = 4
        Me.lblTitulo.Text = "Veltatia - Sync"
        Me.lblTitulo.TextAlign = System.Drawing.ContentAlignment.BottomLeft
        '
        'picIcon
        '
        Me.picIcon.BackColor = System.Drawing.Color.Transparent
        Me.picIcon.Dock = System.Windows.Forms.DockStyle.Left
        Me.picIcon.FlatAppearance.BorderSize = 0
        Me.picIcon.FlatAppearance.MouseDownBackColor = System.Drawing.Color.Transparent
        Me.picIcon.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Transparent
        Me.picIcon.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.picIcon.Flip = FontAwesome.Sharp.FlipOrientation.Normal
        Me.picIcon.ForeColor = System.Drawing.Color.FromArgb(CType(CType(38, Byte), Integer), CType(CType(198, Byte), Integer), CType(CType(218, Byte), Integer))
        Me.picIcon.IconChar = FontAwesome.Sharp.IconChar.Sync
        Me.picIcon.IconColor = System.Drawing.Color.White
        Me.picIcon.IconSize = 44
        Me.picIcon.Location = New System.Drawing.Point(0, 0)
        Me.picIcon.Margin = New System.Windows.Forms.Padding(0)
        Me.picIcon.Name = "picIcon"
        Me.picIcon.Padding = New System.Windows.Forms.Padding(0, 10, 0, 0)
        Me.picIcon.Rotation = 0R
        Me.picIcon.Size = New System.Drawing.Size(58, 58)
        Me.picIcon.TabIndex = 5
        Me.picIcon.UseVisualStyleBackColor = False
        '
        'pnlBody
        '
        Me.pnlBody.BackColor = System.Drawing.SystemColors.Control
        Me.pnlBody.Controls.Add(Me.PN_Tab1)
        Me.pnlBody.Controls.Add(Me.LblValviZaINI)
        Me.pnlBody.Controls.Add(Me.lblEmpresaNF)
        Me.pnlBody.Controls.Add(Me.lblProximoBCK)
        Me.pnlBody.Controls.Add(Me.Label7)
        Me.pnlBody.Controls.Add(Me.Label5)
        Me.pnlBody.Controls.Add(Me.lblDiaProcessando)
        Me.pnlBody.Controls.Add(Me.LblInicio)
        Me.pnlBody.Controls.Add(Me.lblEmpresa)
        Me.pnlBody.Controls.Add(Me.Label2)
        Me.pnlBody.Controls.Add(Me.lblTerminal)
        Me.pnlBody.Controls.Add(Me.Label6)
        Me.pnlBody.Controls.Add(Me.lblVersaoBuild)
        Me.pnlBody.Controls.Add(Me.Label3)
        Me.pnlBody.Controls.Add(Me.lblHora)
        Me.pnlBody.Controls.Add(Me.Label4)
        Me.pnlBody.Controls.Add(Me.lblStatus)
        Me.pnlBody.Controls.Add(Me.PN_BtnFA1)
        Me.pnlBody.Controls.Add(Me.btnBridge)
        Me.pnlBody.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlBody.ForeColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.pnlBody.Location = New System.Drawing.Point(0, 58)
        Me.pnlBody.Name = "pnlBody"
        Me.pnlBody.Size = New System.Drawing.Size(474, 406)
        Me.pnlBody.TabIndex = 8
        '
        'LblValviZaINI
        '
        Me.LblValviZaINI.AutoSize = True
        Me.LblValviZaINI.BackColor = System.Drawing.Color.Transparent
        Me.LblValviZaINI.Font = New System.Drawing.Font("Segoe UI Semibold", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LblValviZaINI.ForeColor = System.Drawing.Color.Chocolate
        Me.LblValviZaINI.Location = New System.Drawing.Point(299, 338)
        Me.LblValviZaINI.Name = "LblValviZaINI"
        Me.LblValviZaINI.Size = New System.Drawing.Size(163, 17)
        Me.LblValviZaINI.TabIndex = 343
        Me.LblValviZaINI.Tag = ""
        Me.LblValviZaINI.Text = "Sem servidor (ValviZa.ini)"
        Me.LblValviZaINI.Visible = False
        '
        'lblEmpresaNF
        '
        Me.lblEmpresaNF.AutoSize = True
        Me.lblEmpresaNF.Font = New System.Drawing.Font("Segoe UI", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblEmpresaNF.ForeColor = System.Drawing.Color.SlateGray
        Me.lblEmpresaNF.Location = New System.Drawing.Point(161, 292)
        Me.lblEmpresaNF.Name = "lblEmpresaNF"
        Me.lblEmpresaNF.Size = New System.Drawing.Size(43, 21)
        Me.lblEmpresaNF.TabIndex = 342
        Me.lblEmpresaNF.Tag = ""
        Me.lblEmpresaNF.Text = "1.0.0"
        '
        'lblProximoBCK
        '
        Me.lblProximoBCK.AutoSize = True
        Me.lblProximoBCK.Font = New System.Drawing.Font("Segoe UI", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblProximoBCK.ForeColor = System.Drawing.Color.SlateGray
        Me.lblProximoBCK.Location = New System.Drawing.Point(103, 334)
        Me.lblProximoBCK.Name = "lblProximoBCK"
        Me.lblProximoBCK.Size = New System.Drawing.Size(137, 21)
        Me.lblProximoBCK.TabIndex = 341
        Me.lblProximoBCK.Tag = ""
        Me.lblProximoBCK.Text = "00/00/0000 00:00"
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label7.ForeColor = System.Drawing.Color.FromArgb(CType(CType(19, Byte), Integer), CType(CType(141, Byte), Integer), CType(CType(190, Byte), Integer))
        Me.Label7.Location = New System.Drawing.Point(13, 338)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(86, 17)
        Me.Label7.TabIndex = 340
        Me.Label7.Tag = ""
        Me.Label7.Text = "Próximo Bck :"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label5.ForeColor = System.Drawing.Color.FromArgb(CType(CType(19, Byte), Integer), CType(CType(141, Byte), Integer), CType(CType(190, Byte), Integer))
        Me.Label5.Location = New System.Drawing.Point(273, 316)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(31, 17)
        Me.Label5.TabIndex = 339
        Me.Label5.Tag = ""
        Me.Label5.Text = "DP :"
        '
        'lblDiaProcessando
        '
        Me.lblDiaProcessando.AutoSize = True
        Me.lblDiaProcessando.Font = New System.Drawing.Font("Segoe UI", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblDiaProcessando.ForeColor = System.Drawing.Color.FromArgb(CType(CType(55, Byte), Integer), CType(CType(55, Byte), Integer), CType(CType(55, Byte), Integer))
        Me.lblDiaProcessando.Location = New System.Drawing.Point(300, 313)
        Me.lblDiaProcessando.Name = "lblDiaProcessando"
        Me.lblDiaProcessando.Size = New System.Drawing.Size(28, 21)
        Me.lblDiaProcessando.TabIndex = 338
        Me.lblDiaProcessando.Tag = ""
        Me.lblDiaProcessando.Text = "00"
        '
        'LblInicio
        '
        Me.LblInicio.AutoSize = True
        Me.LblInicio.Font = New System.Drawing.Font("Segoe UI", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LblInicio.ForeColor = System.Drawing.Color.SlateGray
        Me.LblInicio.Location = New System.Drawing.Point(305, 31)
        Me.LblInicio.Name = "LblInicio"
        Me.LblInicio.Size = New System.Drawing.Size(149, 21)
        Me.LblInicio.TabIndex = 337
        Me.LblInicio.Tag = ""
        Me.LblInicio.Text = "Iniciando, novo dia..."
        Me.LblInicio.Visible = False
        '
        'lblEmpresa
        '
        Me.lblEmpresa.AutoSize = True
        Me.lblEmpresa.Font = New System.Drawing.Font("Segoe UI", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblEmpresa.ForeColor = System.Drawing.Color.SlateGray
        Me.lblEmpresa.Location = New System.Drawing.Point(102, 292)
        Me.lblEmpresa.Name = "lblEmpresa"
        Me.lblEmpresa.Size = New System.Drawing.Size(43, 21)
        Me.lblEmpresa.TabIndex = 336
        Me.lblEmpresa.Tag = ""
        Me.lblEmpresa.Text = "1.0.0"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.ForeColor = System.Drawing.Color.FromArgb(CType(CType(19, Byte), Integer), CType(CType(141, Byte), Integer), CType(CType(190, Byte), Integer))
        Me.Label2.Location = New System.Drawing.Point(39, 296)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(66, 17)
        Me.Label2.TabIndex = 335
        Me.Label2.Tag = ""
        Me.Label2.Text = "Empresa :"
        '
        'lblTerminal
        '
        Me.lblTerminal.AutoSize = True
        Me.lblTerminal.Font = New System.Drawing.Font("Segoe UI", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTerminal.ForeColor = System.Drawing.Color.SlateGray
        Me.lblTerminal.Location = New System.Drawing.Point(398, 292)
        Me.lblTerminal.Name = "lblTerminal"
        Me.lblTerminal.Size = New System.Drawing.Size(43, 21)
        Me.lblTerminal.TabIndex = 334
        Me.lblTerminal.Tag = ""
        Me.lblTerminal.Text = "1.0.0"
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label6.ForeColor = System.Drawing.Color.FromArgb(CType(CType(19, Byte), Integer), CType(CType(141, Byte), Integer), CType(CType(190, Byte), Integer))
        Me.Label6.Location = New System.Drawing.Point(334, 296)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(64, 17)
        Me.Label6.TabIndex = 333
        Me.Label6.Tag = ""
        Me.Label6.Text = "Terminal :"
        '
        'lblVersaoBuild
        '
        Me.lblVersaoBuild.AutoSize = True
        Me.lblVersaoBuild.Font = New System.Drawing.Font("Segoe UI", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblVersaoBuild.ForeColor = System.Drawing.Color.SlateGray
        Me.lblVersaoBuild.Location = New System.Drawing.Point(405, 313)
        Me.lblVersaoBuild.Name = "lblVersaoBuild"
        Me.lblVersaoBuild.Size = New System.Drawing.Size(43, 21)
        Me.lblVersaoBuild.TabIndex = 332
        Me.lblVersaoBuild.Tag = ""
        Me.lblVersaoBuild.Text = "0.0.0"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.ForeColor = System.Drawing.Color.FromArgb(CType(CType(19, Byte), Integer), CType(CType(141, Byte), Integer), CType(CType(190, Byte), Integer))
        Me.Label3.Location = New System.Drawing.Point(344, 317)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(55, 17)
        Me.Label3.TabIndex = 331
        Me.Label3.Tag = ""
        Me.Label3.Text = "Versão :"
        '
        'lblHora
        '
        Me.lblHora.AutoSize = True
        Me.lblHora.Font = New System.Drawing.Font("Segoe UI", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblHora.ForeColor = System.Drawing.Color.FromArgb(CType(CType(55, Byte), Integer), CType(CType(55, Byte), Integer), CType(CType(55, Byte), Integer))
        Me.lblHora.Location = New System.Drawing.Point(103, 313)
        Me.lblHora.Name = "lblHora"
        Me.lblHora.Size = New System.Drawing.Size(137, 21)
        Me.lblHora.TabIndex = 329
        Me.lblHora.Tag = ""
        Me.lblHora.Text = "00/00/0000 00:00"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.ForeColor = System.Drawing.Color.FromArgb(CType(CType(19, Byte), Integer), CType(CType(141, Byte), Integer), CType(CType(190, Byte), Integer))
        Me.Label4.Location = New System.Drawing.Point(13, 317)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(91, 17)
        Me.Label4.TabIndex = 328
        Me.Label4.Tag = ""
        Me.Label4.Text = "Em execução :"
        '
        'lblStatus
        '
        Me.lblStatus.BackColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(150, Byte), Integer), CType(CType(199, Byte), Integer))
        Me.lblStatus.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.lblStatus.Font = New System.Drawing.Font("Segoe UI", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblStatus.ForeColor = System.Drawing.Color.White
        Me.lblStatus.Location = New System.Drawing.Point(0, 361)
        Me.lblStatus.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.lblStatus.Name = "lblStatus"
        Me.lblStatus.Padding = New System.Windows.Forms.Padding(0, 0, 0, 4)
        Me.lblStatus.Size = New System.Drawing.Size(474, 45)
        Me.lblStatus.TabIndex = 327
        Me.lblStatus.Text = "---"
        Me.lblStatus.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Timer1
        '
        Me.Timer1.Enabled = True
        Me.Timer1.Interval = 10000
        '
        'NotifyIcon1
        '
        Me.NotifyIcon1.BalloonTipIcon = System.Windows.Forms.ToolTipIcon.Info
        Me.NotifyIcon1.BalloonTipText = "Sync está em execução"
        Me.NotifyIcon1.BalloonTipTitle = "Veltatia Sync"
        Me.NotifyIcon1.ContextMenuStrip = Me.ContextMenuStrip1
        Me.NotifyIcon1.Icon = CType(resources.GetObject("NotifyIcon1.Icon"), System.Drawing.Icon)
        Me.NotifyIcon1.Text = "Veltatia Sync"
        Me.NotifyIcon1.Visible = True
        '
        'ContextMenuStrip1
        '
        Me.ContextMenuStrip1.ImageScalingSize = New System.Drawing.Size(20, 20)
        Me.ContextMenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.LogsToolStripMenuItem, Me.SairToolStripMenuItem})
        Me.ContextMenuStrip1.Name = "ContextMenuStrip1"
        Me.ContextMenuStrip1.Size = New System.Drawing.Size(103, 48)
        '
        'LogsToolStripMenuItem
        '
        Me.LogsToolStripMenuItem.Name = "LogsToolStripMenuItem"
        Me.LogsToolStripMenuItem.Size = New System.Drawing.Size(102, 22)
        Me.LogsToolStripMenuItem.Text = "Log's"
        '
        'SairToolStripMenuItem
        '
        Me.SairToolStripMenuItem.Name = "SairToolStripMenuItem"
        Me.SairToolStripMenuItem.Size = New System.Drawing.Size(102, 22)
        Me.SairToolStripMenuItem.Text = "Sair"
        '
        'PN_Tab1
        '
        Me.PN_Tab1.Alignment = System.Windows.Forms.TabAlignment.Bottom
        Me.PN_Tab1.Controls.Add(Me.TabPage1)
        Me.PN_Tab1.Controls.Add(Me.TabPage2)
        Me.PN_Tab1.ItemSize = New System.Drawing.Size(1, 1)
        Me.PN_Tab1.Location = New System.Drawing.Point(7, 64)
        Me.PN_Tab1.Name = "PN_Tab1"
        Me.PN_Tab1.PN_MostraAbas = False
        Me.PN_Tab1.SelectedIndex = 0
        Me.PN_Tab1.Size = New System.Drawing.Size(459, 225)
        Me.PN_Tab1.TabIndex = 344
        '
        'TabPage1
        '
        Me.TabPage1.BackColor = System.Drawing.Color.WhiteSmoke
        Me.TabPage1.Controls.Add(Me.txtLog)
        Me.TabPage1.Location = New System.Drawing.Point(0, -4)
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage1.Size = New System.Drawing.Size(459, 229)
        Me.TabPage1.TabIndex = 0
        Me.TabPage1.Text = "TabPage1"
        '
        'txtLog
        '
        Me.txtLog.BackColor = System.Drawing.Color.FromArgb(CType(CType(245, Byte), Integer), CType(CType(247, Byte), Integer), CType(CType(251, Byte), Integer))
        Me.txtLog.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.txtLog.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtLog.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtLog.ForeColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.txtLog.Location = New System.Drawing.Point(3, 3)
        Me.txtLog.Name = "txtLog"
        Me.txtLog.ReadOnly = True
        Me.txtLog.Size = New System.Drawing.Size(453, 223)
        Me.txtLog.TabIndex = 330
        Me.txtLog.Text = ""
        '
        'TabPage2
        '
        Me.TabPage2.Controls.Add(Me.lstIgnore)
        Me.TabPage2.Location = New System.Drawing.Point(0, -4)
        Me.TabPage2.Name = "TabPage2"
        Me.TabPage2.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage2.Size = New System.Drawing.Size(459, 229)
        Me.TabPage2.TabIndex = 1
        Me.TabPage2.Text = "TabPage2"
        Me.TabPage2.UseVisualStyleBackColor = True
        '
        'lstIgnore
        '
        Me.lstIgnore.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lstIgnore.ForeColor = System.Drawing.Color.OrangeRed
        Me.lstIgnore.FormattingEnabled = True
        Me.lstIgnore.ItemHeight = 17
        Me.lstIgnore.Location = New System.Drawing.Point(9, 23)
        Me.lstIgnore.Name = "lstIgnore"
        Me.lstIgnore.Size = New System.Drawing.Size(288, 157)
        Me.lstIgnore.TabIndex = 0
        '
        'PN_BtnFA1
        '
        Me.PN_BtnFA1.BackColor = System.Drawing.Color.FromArgb(CType(CType(24, Byte), Integer), CType(CType(159, Byte), Integer), CType(CType(204, Byte), Integer))
        Me.PN_BtnFA1.FlatAppearance.BorderColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(134, Byte), Integer), CType(CType(178, Byte), Integer))
        Me.PN_BtnFA1.FlatAppearance.BorderSize = 0
        Me.PN_BtnFA1.FlatAppearance.MouseDownBackColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(134, Byte), Integer), CType(CType(178, Byte), Integer))
        Me.PN_BtnFA1.FlatAppearance.MouseOverBackColor = System.Drawing.Color.FromArgb(CType(CType(76, Byte), Integer), CType(CType(180, Byte), Integer), CType(CType(215, Byte), Integer))
        Me.PN_BtnFA1.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.PN_BtnFA1.Flip = FontAwesome.Sharp.FlipOrientation.Normal
        Me.PN_BtnFA1.Font = New System.Drawing.Font("Segoe UI", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.PN_BtnFA1.ForeColor = System.Drawing.Color.White
        Me.PN_BtnFA1.IconChar = FontAwesome.Sharp.IconChar.Save
        Me.PN_BtnFA1.IconColor = System.Drawing.Color.White
        Me.PN_BtnFA1.IconSize = 24
        Me.PN_BtnFA1.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.PN_BtnFA1.Location = New System.Drawing.Point(9, 14)
        Me.PN_BtnFA1.Margin = New System.Windows.Forms.Padding(0)
        Me.PN_BtnFA1.Name = "PN_BtnFA1"
        Me.PN_BtnFA1.PN_BorderBackColor = System.Drawing.SystemColors.Control
        Me.PN_BtnFA1.PN_BorderRadius = 4
        Me.PN_BtnFA1.PN_BorderSize = 1
        Me.PN_BtnFA1.PN_Checked = False
        Me.PN_BtnFA1.PN_ColorChecked = System.Drawing.Color.Empty
        Me.PN_BtnFA1.PN_ColorCheckedHover = System.Drawing.Color.Empty
        Me.PN_BtnFA1.PN_IconColorHover = System.Drawing.Color.Empty
        Me.PN_BtnFA1.PN_IsCheck = False
        Me.PN_BtnFA1.PN_Style = Nothing
        Me.PN_BtnFA1.Rotation = 0R
        Me.PN_BtnFA1.Size = New System.Drawing.Size(132, 38)
        Me.PN_BtnFA1.TabIndex = 195
        Me.PN_BtnFA1.Text = "Back Ups"
        Me.PN_BtnFA1.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.PN_BtnFA1.UseVisualStyleBackColor = False
        '
        'btnBridge
        '
        Me.btnBridge.BackColor = System.Drawing.Color.FromArgb(CType(CType(24, Byte), Integer), CType(CType(159, Byte), Integer), CType(CType(204, Byte), Integer))
        Me.btnBridge.FlatAppearance.BorderColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(134, Byte), Integer), CType(CType(178, Byte), Integer))
        Me.btnBridge.FlatAppearance.BorderSize = 0
        Me.btnBridge.FlatAppearance.MouseDownBackColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(134, Byte), Integer), CType(CType(178, Byte), Integer))
        Me.btnBridge.FlatAppearance.MouseOverBackColor = System.Drawing.Color.FromArgb(CType(CType(76, Byte), Integer), CType(CType(180, Byte), Integer), CType(CType(215, Byte), Integer))
        Me.btnBridge.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnBridge.Flip = FontAwesome.Sharp.FlipOrientation.Normal
        Me.btnBridge.Font = New System.Drawing.Font("Segoe UI", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnBridge.ForeColor = System.Drawing.Color.White
        Me.btnBridge.IconChar = FontAwesome.Sharp.IconChar.Road
        Me.btnBridge.IconColor = System.Drawing.Color.White
        Me.btnBridge.IconSize = 24
        Me.btnBridge.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.btnBridge.Location = New System.Drawing.Point(151, 14)
        Me.btnBridge.Margin = New System.Windows.Forms.Padding(0)
        Me.btnBridge.Name = "btnBridge"
        Me.btnBridge.PN_BorderBackColor = System.Drawing.SystemColors.Control
        Me.btnBridge.PN_BorderRadius = 4
        Me.btnBridge.PN_BorderSize = 1
        Me.btnBridge.PN_Checked = False
        Me.btnBridge.PN_ColorChecked = System.Drawing.Color.Empty
        Me.btnBridge.PN_ColorCheckedHover = System.Drawing.Color.Empty
        Me.btnBridge.PN_IconColorHover = System.Drawing.Color.Empty
        Me.btnBridge.PN_IsCheck = False
        Me.btnBridge.PN_Style = Nothing
        Me.btnBridge.Rotation = 0R
        Me.btnBridge.Size = New System.Drawing.Size(132, 38)
        Me.btnBridge.TabIndex = 194
        Me.btnBridge.Text = "Bridge"
        Me.btnBridge.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.btnBridge.UseVisualStyleBackColor = False
        Me.btnBridge.Visible = False
        '
        'btnMenuH
        '
        Me.btnMenuH.BackColor = System.Drawing.Color.Transparent
        Me.btnMenuH.Dock = System.Windows.Forms.DockStyle.Right
        Me.btnMenuH.FlatAppearance.BorderSize = 0
        Me.btnMenuH.FlatAppearance.MouseDownBackColor = System.Drawing.Color.Transparent
        Me.btnMenuH.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Transparent
        Me.btnMenuH.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnMenuH.Flip = FontAwesome.Sharp.FlipOrientation.Normal
        Me.btnMenuH.Font = New System.Drawing.Font("Segoe UI", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnMenuH.ForeColor = System.Drawing.Color.FromArgb(CType(CType(38, Byte), Integer), CType(CType(198, Byte), Integer), CType(CType(218, Byte), Integer))
        Me.btnMenuH.IconChar = FontAwesome.Sharp.IconChar.Bars
        Me.btnMenuH.IconColor = System.Drawing.Color.White
        Me.btnMenuH.IconSize = 32
        Me.btnMenuH.Location = New System.Drawing.Point(337, 0)
        Me.btnMenuH.Margin = New System.Windows.Forms.Padding(0)
        Me.btnMenuH.Name = "btnMenuH"
        Me.btnMenuH.Padding = New System.Windows.Forms.Padding(0, 10, 1, 0)
        Me.btnMenuH.PN_BorderBackColor = System.Drawing.Color.Transparent
        Me.btnMenuH.PN_BorderRadius = 0
        Me.btnMenuH.PN_BorderSize = 0
        Me.btnMenuH.PN_Checked = False
        Me.btnMenuH.PN_ColorChecked = System.Drawing.Color.Empty
        Me.btnMenuH.PN_ColorCheckedHover = System.Drawing.Color.Empty
        Me.btnMenuH.PN_IconColorHover = System.Drawing.Color.DarkOrange
        Me.btnMenuH.PN_IsCheck = False
        Me.btnMenuH.PN_Style = Nothing
        Me.btnMenuH.Rotation = 0R
        Me.btnMenuH.Size = New System.Drawing.Size(41, 58)
        Me.btnMenuH.TabIndex = 7
        Me.btnMenuH.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.btnMenuH.UseVisualStyleBackColor = False
        '
        'btnMin
        '
        Me.btnMin.BackColor = System.Drawing.Color.Transparent
        Me.btnMin.Dock = System.Windows.Forms.DockStyle.Right
        Me.btnMin.FlatAppearance.BorderSize = 0
        Me.btnMin.FlatAppearance.MouseDownBackColor = System.Drawing.Color.Transparent
        Me.btnMin.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Transparent
        Me.btnMin.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnMin.Flip = FontAwesome.Sharp.FlipOrientation.Normal
        Me.btnMin.Font = New System.Drawing.Font("Segoe UI", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnMin.ForeColor = System.Drawing.Color.FromArgb(CType(CType(38, Byte), Integer), CType(CType(198, Byte), Integer), CType(CType(218, Byte), Integer))
        Me.btnMin.IconChar = FontAwesome.Sharp.IconChar.Minus
        Me.btnMin.IconColor = System.Drawing.Color.White
        Me.btnMin.IconSize = 32
        Me.btnMin.Location = New System.Drawing.Point(378, 0)
        Me.btnMin.Margin = New System.Windows.Forms.Padding(0)
        Me.btnMin.Name = "btnMin"
        Me.btnMin.Padding = New System.Windows.Forms.Padding(0, 12, 0, 0)
        Me.btnMin.PN_BorderBackColor = System.Drawing.Color.FromArgb(CType(CType(40, Byte), Integer), CType(CType(172, Byte), Integer), CType(CType(100, Byte), Integer))
        Me.btnMin.PN_BorderRadius = 0
        Me.btnMin.PN_BorderSize = 0
        Me.btnMin.PN_Checked = False
        Me.btnMin.PN_ColorChecked = System.Drawing.Color.Empty
        Me.btnMin.PN_ColorCheckedHover = System.Drawing.Color.Empty
        Me.btnMin.PN_IconColorHover = System.Drawing.Color.FromArgb(CType(CType(243, Byte), Integer), CType(CType(190, Byte), Integer), CType(CType(117, Byte), Integer))
        Me.btnMin.PN_IsCheck = False
        Me.btnMin.PN_Style = Nothing
        Me.btnMin.Rotation = 0R
        Me.btnMin.Size = New System.Drawing.Size(42, 58)
        Me.btnMin.TabIndex = 6
        Me.btnMin.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.btnMin.UseVisualStyleBackColor = False
        '
        'btnFechar
        '
        Me.btnFechar.BackColor = System.Drawing.Color.Transparent
        Me.btnFechar.Dock = System.Windows.Forms.DockStyle.Right
        Me.btnFechar.FlatAppearance.BorderSize = 0
        Me.btnFechar.FlatAppearance.MouseDownBackColor = System.Drawing.Color.Transparent
        Me.btnFechar.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Transparent
        Me.btnFechar.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnFechar.Flip = FontAwesome.Sharp.FlipOrientation.Normal
        Me.btnFechar.Font = New System.Drawing.Font("Segoe UI", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnFechar.ForeColor = System.Drawing.Color.FromArgb(CType(CType(38, Byte), Integer), CType(CType(198, Byte), Integer), CType(CType(218, Byte), Integer))
        Me.btnFechar.IconChar = FontAwesome.Sharp.IconChar.TimesCircle
        Me.btnFechar.IconColor = System.Drawing.Color.White
        Me.btnFechar.IconSize = 42
        Me.btnFechar.Location = New System.Drawing.Point(420, 0)
        Me.btnFechar.Margin = New System.Windows.Forms.Padding(0)
        Me.btnFechar.Name = "btnFechar"
        Me.btnFechar.Padding = New System.Windows.Forms.Padding(0, 4, 5, 0)
        Me.btnFechar.PN_BorderBackColor = System.Drawing.Color.FromArgb(CType(CType(40, Byte), Integer), CType(CType(172, Byte), Integer), CType(CType(100, Byte), Integer))
        Me.btnFechar.PN_BorderRadius = 0
        Me.btnFechar.PN_BorderSize = 0
        Me.btnFechar.PN_Checked = False
        Me.btnFechar.PN_ColorChecked = System.Drawing.Color.Empty
        Me.btnFechar.PN_ColorCheckedHover = System.Drawing.Color.Empty
        Me.btnFechar.PN_IconColorHover = System.Drawing.Color.FromArgb(CType(CType(243, Byte), Integer), CType(CType(158, Byte), Integer), CType(CType(153, Byte), Integer))
        Me.btnFechar.PN_IsCheck = False
        Me.btnFechar.PN_Style = Nothing
        Me.btnFechar.Rotation = 0R
        Me.btnFechar.Size = New System.Drawing.Size(54, 58)
        Me.btnFechar.TabIndex = 2
        Me.btnFechar.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.btnFechar.UseVisualStyleBackColor = False
        '
        'fPrincipal
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(474, 464)
        Me.Controls.Add(Me.pnlBody)
        Me.Controls.Add(Me.pnlTitulo)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "fPrincipal"
        Me.Text = "DeskModelo"
        Me.pnlTitulo.ResumeLayout(False)
        Me.pnlBody.ResumeLayout(False)
        Me.pnlBody.PerformLayout()
        Me.ContextMenuStrip1.ResumeLayout(False)
        Me.PN_Tab1.ResumeLayout(False)
        Me.TabPage1.ResumeLayout(False)
        Me.TabPage2.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents pnlTitulo As Panel
    Friend WithEvents btnMenuH As PN_BtnFA
    Friend WithEvents btnMin As PN_BtnFA
    Friend WithEvents lblTitulo As Label
    Friend WithEvents picIcon As FontAwesome.Sharp.IconButton
    Friend WithEvents btnFechar As PN_BtnFA
    Friend WithEvents pnlBody As Panel
    Friend WithEvents btnBridge As PN_BtnFA
    Friend WithEvents PN_BtnFA1 As PN_BtnFA
    Friend WithEvents lblVersaoBuild As Label
    Friend WithEvents Label3 As Label
    Friend WithEvents txtLog As RichTextBox
    Friend WithEvents lblHora As Label
    Friend WithEvents Label4 As Label
    Friend WithEvents lblStatus As Label
    Friend WithEvents Timer1 As Timer
    Friend WithEvents lblTerminal As Label
    Friend WithEvents Label6 As Label
    Friend WithEvents lblEmpresa As Label
    Friend WithEvents Label2 As Label
    Friend WithEvents LblInicio As Label
    Friend WithEvents Label5 As Label
    Friend WithEvents lblDiaProcessando As Label
    Friend WithEvents lblProximoBCK As Label
    Friend WithEvents Label7 As Label
    Friend WithEvents lblEmpresaNF As Label
    Friend WithEvents LblValviZaINI As Label
    Friend WithEvents PN_Tab1 As ValviZa.PN_Tab
    Friend WithEvents TabPage1 As TabPage
    Friend WithEvents TabPage2 As TabPage
    Friend WithEvents lstIgnore As ListBox
    Friend WithEvents NotifyIcon1 As NotifyIcon
    Friend WithEvents ContextMenuStrip1 As ContextMenuStrip
    Friend WithEvents LogsToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents SairToolStripMenuItem As ToolStripMenuItem
End Class

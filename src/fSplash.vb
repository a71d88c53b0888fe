' Runs application startup as a timer-driven sequence on the splash form, one step per tick, with
' varLoop as the step counter. Step 0 enforces a single running instance through a named mutex,
' step 1 checks for updates, step 2 runs autoexec, and step 3 opens the local database and, if
' configured, the web one. Step 4 shows fPrincipal and hides the splash.
Imports System.Threading
Public Enum vRowRet
    Novo = 0
    Existe = 1
    Erro = 9
End Enum

Public Class fSplash
    ''' <summary>
    ''' Step counter from 0 to 4. At 4 the timer is never re-enabled, so the sequence ends there.
    ''' </summary>
    Dim varLoop As Integer = 0
    ''' <summary>
    ''' Held for the whole run: a mutex that is collected releases its name, and a second copy
    ''' would then start.
    ''' </summary>
    Shared appMutex As Mutex

    Private Sub Timer1_Tick(sender As Object, e As EventArgs) Handles Timer1.Tick
        ' Stopped during each step because the DoEvents calls pump messages, and a pending tick
        ' could otherwise re-enter this handler mid-step.
        Timer1.Enabled = False

        If varLoop = 4 Then
            fPrincipal.Show()
            Me.Hide()
        Else
            If varLoop = 3 Then
                lblStatus.Text = "Conectando ao servidor local..."
                Application.DoEvents()
                ' Reuses an existing connection object and creates one only when none exists.
                If IsNothing(vgADOComLoc) = True Then vgADOComLoc = New cBancoDados(Nothing)
                vgADOComLoc.OpenBD("")

                ' The web connection is attempted only when the local connection opened and the
                ' ServidorWeb setting is true.
                If vgADOComLoc.vADOComLoc.State = ConnectionState.Open Then
                    'Se tem conexão com banco
                    varServidorWebBool = Config_VeltaTia2("ServidorWeb", "0", False, False)
                    If varServidorWebBool = True Then
                        lblStatus.Text = "Conectando ao servidor web..."
                        Application.DoEvents()
                        If IsNothing(vgADOComWeb) = True Then vgADOComWeb = New cBancoDados(Nothing)
                        vgADOComWeb.OpenBD("GestorNet")
                    End If
                End If
            End If
            If varLoop = 2 Then
                lblStatus.Text = "Verificando autoexec..."
                Application.DoEvents()
                Autoexec(lblStatus)

            End If
            If varLoop = 1 Then
                lblStatus.Text = "Verificando atualizações..."
                Application.DoEvents()
                Verifica_Atualizacoes(Nothing)

            End If
            If varLoop = 0 Then
                lblStatus.Text = "Iniciando..."
                Application.DoEvents()

                ' The version name also names the mutex, so any copies sharing it block each
                ' other.
                If lblVersaoNome.Text = "Assembly" Then lblVersaoNome.Text = System.Windows.Forms.Application.ProductName
                vgVersaoBuild = lblVersaoBuild.Text
                vgVersaoNome = lblVersaoNome.Text
                Dim appNewInstance As Boolean
                ' appNewInstance comes back False when another process already holds a mutex of
                ' this name.
                appMutex = New Mutex(True, vgVersaoNome, appNewInstance)
                If appNewInstance = False Then
                    Me.Timer1.Enabled = False
                    MsgBox("O sistema já está aberto.", vbInformation + vbOKOnly, "Aviso")
                    Application.Exit()
                End If
                ' Shrinks the splash to 2 by 2 pixels for the remaining steps.
                Me.Width = 2
                Me.Height = 2
            End If

            varLoop += 1
            Timer1.Enabled = True
        End If

    End Sub

End Class

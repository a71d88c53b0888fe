' Wraps an inner TextBox (txtPN) in a user control whose own BackColor shows as a one-pixel border
' that changes on hover and focus. Keys are filtered according to the chosen TextFormato. The
' control also keeps the last committed text so that it can raise TextChangeComplete. A commit
' happens when Enter is pressed or when the inner box loses focus, and only if the text differs
' from the stored value. The Text, alignment, length and color properties are passed through to
' txtPN, and the key, Enter and lost-focus events are re-raised with this control as sender.
Imports System.ComponentModel

Public Class PN_Text
    ''' <summary>
    ''' The three numeric formats force right alignment and restrict typed keys. PString leaves
    ''' input unfiltered.
    ''' </summary>
    Public Enum TextFormato
        PString
        PMoeda
        PInteiro
        PDouble
    End Enum

    ''' <summary>
    ''' Set while the hover highlight is showing, so repeated MouseMove events save the pre-hover
    ''' color only once.
    ''' </summary>
    Private vSetouOriginal As Boolean
    Private vBorderColorOriginal As Color
    Private vBorderColorOff As Color
    Dim vBorderColorOn As Color
    ''' <summary>
    ''' Holds the Password state, since txtPN only keeps the mask character.
    ''' </summary>
    Dim vPassWord As Boolean = False
    Dim vTextFormato As TextFormato = PN_Text.TextFormato.PString
    ''' <summary>
    ''' The last committed text. TextChangeComplete is raised only when the current text differs
    ''' from it.
    ''' </summary>
    Dim vTextAnterior As String


    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        vBorderColorOff = Me.BackColor
    End Sub

    <Browsable(True)>
    <EditorBrowsable(EditorBrowsableState.Always)>
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)>
    <Bindable(True)>
    Public Overrides Property Text As String
        Get
            Return txtPN.Text
        End Get
        Set(value As String)
            ' For currency, assigned values go through cFormat.Moeda before reaching txtPN, just
            ' as typed values do on lost focus.
            If vTextFormato = TextFormato.PMoeda Then
                value = cFormat.Moeda(value, "", -1)
            End If
            txtPN.Text = value
            ' Clearing the text also clears the committed value, so the next non-empty commit
            ' always raises TextChangeComplete.
            If txtPN.Text = "" Then
                vTextAnterior = ""
            End If
        End Set
    End Property

    Public Property PNFormato As TextFormato
        Get
            Return vTextFormato
        End Get
        Set(value As TextFormato)
            vTextFormato = value
            ' Alignment is never reset when switching back to PString, so a right alignment set
            ' here remains.
            If vTextFormato = TextFormato.PMoeda Then txtPN.TextAlign = HorizontalAlignment.Right
            If vTextFormato = TextFormato.PInteiro Then txtPN.TextAlign = HorizontalAlignment.Right
            If vTextFormato = TextFormato.PDouble Then txtPN.TextAlign = HorizontalAlignment.Right
        End Set
    End Property
    Public ReadOnly Property TextAnterior As String
        Get
            Return vTextAnterior
        End Get
    End Property

    Public Property TextAlign As HorizontalAlignment
        Get
            ' For numeric formats the getter forces Right before returning. A Left set through the
            ' setter therefore lasts only until this property is next read.
            If vTextFormato = TextFormato.PMoeda Then txtPN.TextAlign = HorizontalAlignment.Right
            If vTextFormato = TextFormato.PInteiro Then txtPN.TextAlign = HorizontalAlignment.Right
            If vTextFormato = TextFormato.PDouble Then txtPN.TextAlign = HorizontalAlignment.Right

            Return txtPN.TextAlign
        End Get
        Set(value As HorizontalAlignment)
            If vTextFormato = TextFormato.PMoeda Then txtPN.TextAlign = HorizontalAlignment.Right
            If vTextFormato = TextFormato.PInteiro Then txtPN.TextAlign = HorizontalAlignment.Right
            If vTextFormato = TextFormato.PDouble Then txtPN.TextAlign = HorizontalAlignment.Right
            txtPN.TextAlign = value
        End Set
    End Property

    Public Property Password As Boolean
        Get
            Return vPassWord
        End Get
        Set(value As Boolean)
            vPassWord = value
            If value Then
                ' Any non-zero PasswordChar masks input. ChrW(0) turns masking off again.
                txtPN.PasswordChar = "l"c
            Else
                txtPN.PasswordChar = ChrW(0)
            End If
        End Set
    End Property
    Public Property MaxLength As Integer
        Get
            Return txtPN.MaxLength
        End Get
        Set(value As Integer)
            txtPN.MaxLength = value
        End Set
    End Property
    Public Property MultiLineScroll As Boolean
        Get
            ' Any ScrollBars value other than None counts as true. KeyPress uses this to let Enter
            ' reach a scrolling box instead of committing.
            If txtPN.ScrollBars = ScrollBars.None Then
                Return False
            Else
                Return True
            End If

        End Get
        Set(value As Boolean)
            If value Then
                txtPN.ScrollBars = ScrollBars.Vertical
            Else
                txtPN.ScrollBars = ScrollBars.None
            End If
        End Set
    End Property

    Public Property PN_BorderColorOn As Color
        Get
            ' Color = Nothing compares against Color.Empty, so an unset on-color lazily defaults
            ' to Silver on first read.
            If vBorderColorOn = Nothing Then vBorderColorOn = Color.Silver
            Return vBorderColorOn
        End Get
        Set(value As Color)
            vBorderColorOn = value
        End Set
    End Property
    Public Property PN_BackColorText As Color
        Get
            Return txtPN.BackColor
        End Get
        Set(value As Color)
            txtPN.BackColor = value
        End Set
    End Property
    '/////////////////////////////////////////////////////////////////////////////////
    Private Sub PN_Text_Resize(sender As Object, e As EventArgs) Handles Me.Resize
        ResizeAjuste()
    End Sub

    Private Sub ResizeAjuste()
        ' Insetting txtPN by one pixel on every side leaves a one-pixel strip of this control's
        ' BackColor around it, which serves as the border.
        txtPN.Top = 1
        txtPN.Left = 1
        txtPN.Height = Me.Height - 2
        txtPN.Width = Me.Width - 2
    End Sub

    Private Sub PN_Text_FontChanged(sender As Object, e As EventArgs) Handles Me.FontChanged
        txtPN.Font = Me.Font
        ResizeAjuste()
    End Sub

    Private Sub PN_Text_ForeColorChanged(sender As Object, e As EventArgs) Handles Me.ForeColorChanged
        txtPN.ForeColor = Me.ForeColor
    End Sub
    Public Sub SetFocus()
        Dim mFind() As Object = Nothing
        Try
            ' Looks up the control by its own Name anywhere under the parent and focuses it only
            ' when exactly one match exists. A lookup failure, such as having no parent, is
            ' swallowed, and the inner box is selected anyway.
            mFind = Me.Parent.Controls.Find(Me.Name, True)
        Catch ex As Exception
        End Try
        If mFind IsNot Nothing Then
            If mFind.Count = 1 Then
                mFind.First.Focus()
            End If
        End If
        txtPN.Select()
    End Sub

    Public Sub SetFocusAll()
        Dim mFind() As Control
        mFind = Me.Parent.Controls.Find(Me.Name, True)
        If mFind IsNot Nothing Then
            If mFind.Count = 1 Then
                mFind.First.Focus()
            End If
        End If
        ' Same lookup as SetFocus, without the exception guard, followed by selecting all of the
        ' inner text.
        txtPN.SelectAll()
    End Sub

    Public Event TextChangeComplete As EventHandler
    Public Event LostFocus2 As EventHandler

    Private Sub txtPN_LostFocus(sender As Object, e As EventArgs) Handles txtPN.LostFocus
        ' A currency value is normalized before the comparison, so reformatting alone can still
        ' count as a change.
        If vTextFormato = TextFormato.PMoeda Then txtPN.Text = cFormat.Moeda(txtPN.Text, "", -1)
        ' When both values are whole numbers written in digits only, the previous value is
        ' reformatted with one zero digit per character of the current text, so a value that only
        ' differs in leading zeros does not count as a change (previous "7", current "007" gives
        ' "007"). Values with separators or decimals are compared as they are written.
        If IsNumeric(txtPN.Text) And IsNumeric(vTextAnterior) And (txtPN.Text & vTextAnterior).All(AddressOf Char.IsDigit) Then
            Dim stTemp As String = String.Join("", Enumerable.Repeat("0", txtPN.Text.Length))
            vTextAnterior = Format(CDbl(vTextAnterior), stTemp)
        End If

        ' The event is raised before the stored value is updated, so handlers reading TextAnterior
        ' still see the previous value.
        If vTextAnterior <> txtPN.Text Then
            RaiseEvent TextChangeComplete(Me, e)
            vTextAnterior = txtPN.Text
        End If
        Me.BackColor = vBorderColorOff
        ' LostFocus2 is raised on every focus loss, whether or not the text changed.
        RaiseEvent LostFocus2(Me, e)
    End Sub

    Public Event KeyPressEnter As EventHandler
    Public Event KeyPress2 As EventHandler

    Private Sub txtPN_KeyPress(sender As Object, e As KeyPressEventArgs) Handles txtPN.KeyPress
        ' Filtering runs before KeyPress2, so handlers see the filtered e.Handled and may still
        ' override it.
        If vTextFormato = TextFormato.PMoeda Then FiltraValores(e, sender)
        If vTextFormato = TextFormato.PInteiro Then SomenteNumeros(e)
        If vTextFormato = TextFormato.PDouble Then FiltraValores(e, sender)

        RaiseEvent KeyPress2(Me, e)

        If Not MultiLineScroll And e.KeyChar = ChrW(Keys.Enter) Then
            ' Marking Enter as handled stops it reaching the TextBox. It then commits the text
            ' much as losing focus would, raising KeyPressEnter first.
            e.Handled = True
            txtPN.SelectionStart = txtPN.TextLength
            RaiseEvent KeyPressEnter(Me, e)
            If vTextAnterior <> txtPN.Text Then
                ' Unlike the lost-focus path, the stored value is updated before the event here,
                ' so handlers reading TextAnterior see the new text. It is stored again
                ' afterwards, so any text a handler sets becomes the new baseline.
                vTextAnterior = txtPN.Text
                RaiseEvent TextChangeComplete(Me, e)
                txtPN.SelectionStart = txtPN.TextLength
                vTextAnterior = txtPN.Text
            End If
        End If
    End Sub

    Private Sub FiltraValores(ByRef e As Object, sender As Object)
        ' Parameters are late-bound Objects. Digits, control keys such as Backspace, comma and
        ' period pass, and everything else, including minus, is dropped.
        If Char.IsDigit(e.KeyChar) Or Char.IsControl(e.KeyChar) Or e.KeyChar = "," Or e.KeyChar = "." Then
            Dim ct As Short = 0
            If e.KeyChar = "." Then
                ' A period is turned into a comma, so both keys give the same decimal separator.
                e.KeyChar = ","
            End If

            If e.KeyChar = "," Then
                ' Counts commas in the whole current text. For example, in "12,5" a typed "."
                ' becomes "," and is rejected because one comma already exists.
                For Each x As Char In sender.Text
                    If x = "," Then ct += 1
                Next
                If ct > 0 Then
                    e.Handled = True
                Else
                    'ok, pode inserir virgula
                End If
            End If
        Else
            e.Handled = True
        End If
    End Sub
    Private Sub SomenteNumeros(ByVal e As Object)
        ' Integer format accepts only digits and control keys such as Backspace, so separators and
        ' signs are dropped.
        If Char.IsDigit(e.KeyChar) Or Char.IsControl(e.KeyChar) Then
            e.Handled = False  ' < Aceita o digito pressionado
        Else
            e.Handled = True  ' < Ignora o Digito pressionado
        End If
    End Sub

    Public Event KeyUp2 As EventHandler
    Private Sub txtPN_KeyUp(sender As Object, e As KeyEventArgs) Handles txtPN.KeyUp
        RaiseEvent KeyUp2(Me, e)
    End Sub
    '//////////////////////////////////////////
    Private Sub PN_Text_GotFocus(sender As Object, e As EventArgs) Handles Me.GotFocus
    End Sub

    Private Sub PN_Text_Click(sender As Object, e As EventArgs) Handles Me.Click
        ' Clicking the strip around the inner box selects all of its text.
        txtPN.SelectAll()
    End Sub

    Private Sub PN_Text_LostFocus(sender As Object, e As EventArgs) Handles Me.LostFocus
    End Sub

    Private Sub txtPN_MouseMove(sender As Object, e As MouseEventArgs) Handles txtPN.MouseMove
        If vBorderColorOn = Nothing Then vBorderColorOn = PN_BorderColorOn
        If vSetouOriginal = False Then
            ' When the box already has focus this saves the focus color, so leaving with the mouse
            ' keeps the focus highlight.
            vBorderColorOriginal = Me.BackColor
            Me.BackColor = vBorderColorOn
            vSetouOriginal = True
        End If
    End Sub
    Private Sub txtPN_MouseLeave(sender As Object, e As EventArgs) Handles txtPN.MouseLeave
        If vSetouOriginal Then
            Me.BackColor = vBorderColorOriginal
            vSetouOriginal = False
        End If
    End Sub

    Private Sub txtPN_GotFocus(sender As Object, e As EventArgs) Handles txtPN.GotFocus
        If vBorderColorOn = Nothing Then vBorderColorOn = PN_BorderColorOn
        ' Focusing shows the on-color border and puts the caret at the end of the existing text.
        Me.BackColor = vBorderColorOn
        txtPN.SelectionStart = txtPN.TextLength
    End Sub

    Private Sub txtPN_Click(sender As Object, e As EventArgs) Handles txtPN.Click
        Me.BackColor = vBorderColorOn
        ' Clearing the flag stops MouseLeave restoring the pre-click color, so the highlight stays
        ' after a click.
        vSetouOriginal = False
    End Sub

    Private Sub PN_Text_EnabledChanged(sender As Object, e As EventArgs) Handles Me.EnabledChanged
        If Me.Enabled = False Then
            ' These fixed colors replace any value set through PN_BackColorText whenever Enabled
            ' changes.
            txtPN.BackColor = Color.WhiteSmoke
        Else
            txtPN.BackColor = Color.White
        End If
    End Sub
End Class

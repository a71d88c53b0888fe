' Helper routines for Windows Forms screens: they load and read ComboBox items that pair a display
' text with a value, clear or search nested control trees, show or embed child forms, export grid
' and form contents, and fill and style DataGridViews. The ComboBox helpers share the private
' ComboboxItem type, so a value can only be found or read on items added through AddItem or Fill.
' Clear, ClearTab, Procura_Control and Form2JSon all walk the Controls collection recursively and
' descend into TabControl, GroupBox and Panel containers. TabPage derives from Panel, so tab pages
' are reached as well. cGridview.Fill expects the grid's columns to exist already, with
' DataPropertyName naming the DataTable columns to copy.
Imports System.Drawing.Drawing2D
Imports System.Runtime.Serialization

Module mForms
    Private currentForm As Form = Nothing

    ''' <summary>
    ''' Item object stored in ComboBox.Items. ToString returns Texto, so the ComboBox displays the
    ''' text while Valor carries the hidden value that SetIndex and GetValue look for.
    ''' </summary>
    Private Class ComboboxItem
        Public Property Texto As String
        Public Property Valor As Object
        Public Overrides Function ToString() As String
            Return Texto
        End Function

        Public Shared Function SetValue(ByRef vCbobox As ComboBox, ByVal varValor As String) As Integer
            For intIndex As Integer = 0 To vCbobox.Items.Count - 1
                If (TryCast(vCbobox.Items(intIndex), ComboboxItem)).Valor.ToString.ToLower = varValor.ToLower Then
                    vCbobox.SelectedIndex = intIndex
                    Return intIndex
                End If
            Next
            vCbobox.SelectedIndex = -1
            Return -1
        End Function

    End Class

    Public Class cCombobox

        ''' <summary>
        ''' Appends one item per row using only the text column, with an empty value. It exits
        ''' without doing anything when the table or combo is Nothing or the column name is empty.
        ''' Existing items are not cleared, so calling it twice lists every row twice.
        ''' </summary>
        Public Shared Sub Fill(ByRef vCbobox As ComboBox, ByVal varTabela As DataTable, ByVal varTexto As String)
            If IsNothing(varTabela) Or IsNothing(vCbobox) Or varTexto = "" Then Exit Sub
            For intindex = 0 To varTabela.Rows.Count - 1
                Dim strTexto As String = varTabela.Rows(intindex).Item(varTexto)
                Call AddItem(vCbobox, strTexto, "")
            Next
        End Sub

        ''' <summary>
        ''' Same as the text-only overload, but each item also carries the varValor column as its
        ''' value. A later SetIndex or GetValue can then work with codes while the user sees names.
        ''' </summary>
        Public Shared Sub Fill(ByRef vCbobox As ComboBox, ByVal varTabela As DataTable, ByVal varValor As String, ByVal varTexto As String)
            If IsNothing(varTabela) Or IsNothing(vCbobox) Or varValor = "" Or varTexto = "" Then Exit Sub
            For intindex = 0 To varTabela.Rows.Count - 1
                Dim strTexto As String = varTabela.Rows(intindex).Item(varTexto)
                Dim strValor As String = varTabela.Rows(intindex).Item(varValor)
                Call AddItem(vCbobox, strTexto, strValor)
            Next
        End Sub

        Public Shared Sub AddItem(ByRef vCbobox As ComboBox, ByVal varTexto As String, ByVal varValor As String)
            Dim vListItem As New ComboboxItem()
            vListItem.Texto = varTexto
            vListItem.Valor = varValor
            vCbobox.Items.Add(vListItem)
        End Sub

        ''' <summary>
        ''' Selection is reset to -1 first and then to varIndexDefault. An out-of-range default
        ''' throws, the exception is swallowed, and the selection stays at -1. The loop then picks
        ''' the first item whose trimmed display text or trimmed value equals the trimmed argument,
        ''' and the text is checked before the value. Example: with one item Texto "Ativo", Valor
        ''' "1", calling SetIndex(cbo, " 1 ") trims the argument to "1"; the text does not match,
        ''' the value does, and index 0 is selected.
        ''' </summary>
        Public Shared Sub SetIndex(ByRef vCbobox As ComboBox, ByVal varValor As String, Optional ByVal varIndexDefault As Integer = -1)
            varValor = Trim(varValor)
            vCbobox.SelectedIndex = -1
            Try
                vCbobox.SelectedIndex = varIndexDefault
            Catch ex As Exception
            End Try
            For contador = 0 To vCbobox.Items.Count - 1
                If Trim(vCbobox.Items(contador).ToString) = varValor Then
                    vCbobox.SelectedIndex = contador
                    Exit Sub
                End If
                ' Items that are not ComboboxItem give Nothing from TryCast, so reading .Valor
                ' throws and is ignored. Such items can match only by their displayed text.
                Try
                    If Trim((TryCast(vCbobox.Items(contador), ComboboxItem)).Valor) = varValor Then
                        vCbobox.SelectedIndex = contador
                        Exit Sub
                    End If
                Catch ex As Exception
                End Try
            Next
        End Sub

        Public Shared Function GetIndex(ByRef vCbobox As ComboBox) As Integer
            Return vCbobox.SelectedIndex
        End Function

        ''' <summary>
        ''' Returns "" when nothing is selected, because SelectedItem is Nothing and the ToString
        ''' call throws inside the Try.
        ''' </summary>
        Public Shared Function GetTexto(ByRef vCbobox As ComboBox) As String
            Dim varReturn As String = ""
            Try
                varReturn = vCbobox.SelectedItem.ToString
            Catch ex As Exception
            End Try
            Return varReturn
        End Function

        ''' <summary>
        ''' Late-bound read of the item's value. It works for ComboboxItem entries; for any other
        ''' item type the member lookup fails, the error is caught, and "" is returned.
        ''' </summary>
        Public Shared Function GetValue(ByRef vCbobox As ComboBox) As String
            Dim varReturn As String = ""
            If Not IsNothing(vCbobox.SelectedItem) Then
                Try
                    varReturn = vCbobox.SelectedItem.valor
                Catch ex As Exception
                End Try
            End If
            Return varReturn
        End Function

    End Class

    Public Class cForms

        ''' <summary>
        ''' Recursively blanks user input on a form or container. A control named "pnlTitulo" is
        ''' skipped together with everything inside it. Labels keep their text when their name
        ''' starts with "L" and are blanked otherwise.
        ''' </summary>
        Public Shared Sub Clear(ByRef varObject As Object)
            Dim cbo As ComboBox
            Dim dgv As DataGridView

            For i = 0 To varObject.Controls.Count - 1
                If varObject.Controls(i).name = "pnlTitulo" Then
                Else
                    If TypeOf varObject.Controls(i) Is TextBox Then
                        varObject.Controls(i).Text = ""
                    End If
                    If TypeOf varObject.Controls(i) Is PN_Text Then
                        varObject.Controls(i).Text = ""
                    End If
                    If TypeOf varObject.Controls(i) Is MaskedTextBox Then
                        varObject.Controls(i).Text = ""
                    End If
                    If TypeOf varObject.Controls(i) Is Label Then
                        If LSet(varObject.Controls(i).Name, 1) <> "L" Then varObject.Controls(i).Text = ""
                    End If
                    If TypeOf varObject.Controls(i) Is ComboBox Then
                        cbo = varObject.Controls(i)
                        cbo.SelectedIndex = -1
                    End If
                    ' A bound grid is detached from its DataSource, while an unbound grid has its
                    ' rows removed; columns stay in both cases. Header alignment is then copied
                    ' from the cell alignment, and MiddleLeft is used when the cells have none
                    ' set, the same rule as cGridview.AlinhaTitulos.
                    If TypeOf varObject.Controls(i) Is DataGridView Then
                        dgv = varObject.Controls(i)
                        If IsNothing(dgv.DataSource) Then
                            dgv.Rows.Clear()
                        Else
                            dgv.DataSource = Nothing
                            dgv.Refresh()
                        End If
                        For indexColumn As Integer = 0 To dgv.Columns.Count - 1
                            If dgv.Columns(indexColumn).DefaultCellStyle.Alignment = DataGridViewContentAlignment.NotSet Then
                                dgv.Columns(indexColumn).HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleLeft
                            Else
                                dgv.Columns(indexColumn).HeaderCell.Style.Alignment = dgv.Columns(indexColumn).DefaultCellStyle.Alignment
                            End If
                        Next
                    End If
                    ' Setting the tabs at the bottom with a 1x1 ItemSize shrinks the tab headers
                    ' to almost nothing, so pages are switched by code rather than by clicking.
                    If TypeOf varObject.Controls(i) Is PN_Tab Then
                        varObject.Controls(i).Alignment = TabAlignment.Bottom
                        varObject.Controls(i).ItemSize = New Size(1, 1)
                    End If
                    ' Containers are cleared recursively. TabPage derives from Panel, so the pages
                    ' of a TabControl are cleared through the Panel check on the next level down.
                    If TypeOf varObject.Controls(i) Is TabControl Then Clear(varObject.Controls(i))
                    If TypeOf varObject.Controls(i) Is GroupBox Then Clear(varObject.Controls(i))
                    If TypeOf varObject.Controls(i) Is Panel Then Clear(varObject.Controls(i))
                End If
            Next
        End Sub

        ''' <summary>
        ''' Applies only the tab-header shrinking from Clear to the whole tree, without touching any
        ''' values and without skipping pnlTitulo.
        ''' </summary>
        Public Shared Sub ClearTab(ByRef varObject As Object)
            For i = 0 To varObject.Controls.Count - 1
                If TypeOf varObject.Controls(i) Is PN_Tab Then
                    varObject.Controls(i).Alignment = TabAlignment.Bottom
                    varObject.Controls(i).ItemSize = New Size(1, 1)
                End If
                If TypeOf varObject.Controls(i) Is TabControl Then ClearTab(varObject.Controls(i))
                If TypeOf varObject.Controls(i) Is GroupBox Then ClearTab(varObject.Controls(i))
                If TypeOf varObject.Controls(i) Is Panel Then ClearTab(varObject.Controls(i))
            Next
        End Sub

        ''' <summary>
        ''' Opens the form as a separate, modeless window after applying the skin with an empty
        ''' style name. Select is wrapped because focusing can fail and the failure is ignored.
        ''' </summary>
        Public Shared Sub openChildForm(ByRef childForm As Form)
            cSkinForm.Skin_Form(childForm, "")
            childForm.Show()
            Try
                childForm.Select()
            Catch ex As Exception
            End Try
        End Sub

        ''' <summary>
        ''' Embeds the form inside pnlPai instead of opening a window. TopLevel must be False before
        ''' the form is added to another control's Controls, because WinForms rejects adding a
        ''' top-level control. Clearing the panel first removes any previously embedded form, so
        ''' only one child is shown at a time.
        ''' </summary>
        Public Shared Sub openChildForm(ByRef childForm As Form, ByRef pnlPai As Panel)
            cSkinForm.Skin_Form(childForm, "principal")
            currentForm = childForm
            childForm.TopLevel = False
            childForm.Dock = DockStyle.Fill
            pnlPai.Controls.Clear()
            pnlPai.Controls.Add(childForm)
            childForm.BringToFront()
            childForm.Show()
        End Sub
        ''' <summary>
        ''' Paints a 1-pixel frame directly on the control through CreateGraphics after clearing it
        ''' to its back colour. The rectangle is Width-1 by Height-1 because DrawRectangle covers
        ''' one extra pixel on the right and bottom edges. This drawing is not retained, so the next
        ''' repaint of the control erases it.
        ''' </summary>
        Public Shared Sub DrawBorder(ByRef vSender As Object, ByVal vCor As Color)
            Dim vDesenho As Graphics
            Dim vPen As Pen = New Pen(vCor, 1)
            Dim vRectangle As Rectangle = New Rectangle(0, 0, vSender.Width - 1, vSender.Height - 1)
            Try
                vDesenho = vSender.CreateGraphics()
                vDesenho.Clear(vSender.BackColor)
                vDesenho.DrawRectangle(vPen, vRectangle)
                vDesenho.Dispose()
            Catch EX As Exception
            End Try
            vPen.Dispose()
        End Sub

        ''' <summary>
        ''' Adds a new Panel at 0,0 with the sender's full size and the given back colour. It sits
        ''' on top of the sender's existing child controls in the z-order.
        ''' </summary>
        Public Shared Sub DrawBorderAddPnl(ByRef vSender As Object, ByVal vCor As Color)
            Dim vPanel = New Panel With {
                .BackColor = vCor,
                .Top = 0,
                .Left = 0,
                .Height = vSender.Height,
                .Width = vSender.Width
            }
            vSender.Controls.Add(vPanel)
        End Sub

        ''' <summary>
        ''' Shows the form through a pPreModal dialog that receives it in varForm. The call blocks
        ''' until that dialog closes, and then the wrapper is disposed.
        ''' </summary>
        Public Shared Sub OpenModal(ByRef varForm As Form)
            Dim vPre As New pPreModal
            vPre.varForm = varForm
            vPre.ShowDialog()
            vPre.Dispose()
        End Sub

        ''' <summary>
        ''' Depth-first search for a control by name, compared case-insensitively. Only the listed
        ''' control types can match by name. Other types, such as buttons, are never returned, and
        ''' their children are not searched unless they are TabControl, GroupBox or Panel. A Panel's
        ''' own name is checked before its children. The first match ends the search, and Nothing
        ''' means no match anywhere in the tree.
        ''' </summary>
        Public Shared Function Procura_Control(ByRef varObject As Object, ByVal varControlName As String) As Control
            For i = 0 To varObject.Controls.Count - 1
                If TypeOf varObject.Controls(i) Is Label Or
                    TypeOf varObject.Controls(i) Is TextBox Or
                    TypeOf varObject.Controls(i) Is PN_Text Or
                    TypeOf varObject.Controls(i) Is ComboBox Or
                    TypeOf varObject.Controls(i) Is MaskedTextBox Or
                    TypeOf varObject.Controls(i) Is DateTimePicker Or
                    TypeOf varObject.Controls(i) Is DataGridView Or
                    TypeOf varObject.Controls(i) Is Panel Then
                    If LCase(varObject.Controls(i).Name) = varControlName.ToLower Then Return varObject.Controls(i)
                End If
                If TypeOf varObject.Controls(i) Is DataGridView Then
                    If LCase(varObject.Controls(i).Name) = varControlName.ToLower Then Return varObject.Controls(i)
                End If
                If TypeOf varObject.Controls(i) Is TabControl Then
                    Dim vReturn As Control = Procura_Control(varObject.Controls(i), varControlName)
                    If Not IsNothing(vReturn) Then Return vReturn
                End If
                If TypeOf varObject.Controls(i) Is GroupBox Then
                    Dim vReturn As Control = Procura_Control(varObject.Controls(i), varControlName)
                    If Not IsNothing(vReturn) Then Return vReturn
                End If
                If TypeOf varObject.Controls(i) Is Panel Then
                    Dim vReturn As Control = Procura_Control(varObject.Controls(i), varControlName)
                    If Not IsNothing(vReturn) Then Return vReturn
                End If
            Next
            Return Nothing
        End Function


        ''' <summary>
        ''' Copies the grid's displayed contents into a new DataTable of string columns named after
        ''' the headers, as transformed by cFormat.ASCII_Puro. Two headers that come out equal make
        ''' Columns.Add throw.
        ''' </summary>
        Public Shared Function GridviewToDataTable(ByVal gv As DataGridView, Optional varColunaChk As Integer = -1) As DataTable
            Dim dt As New DataTable
            dt.TableName = gv.Name
            For Each col In gv.Columns
                dt.Columns.Add(cFormat.ASCII_Puro(col.HeaderText))
            Next
            ' cRows is the index of the current row, kept in step with the For Each. Every path
            ' through the loop must increment it; otherwise later iterations read the cells of the
            ' wrong row.
            Dim cRows As Integer = 0
            For Each row In gv.Rows
                Dim dr As DataRow = dt.NewRow
                ' Hidden rows are skipped, and so are rows where every cell's formatted value is
                ' empty, because the concatenation of all cells is then "".
                If gv.Rows(cRows).Visible = False Then
                    cRows += 1
                    Continue For
                End If
                Dim chkCampos As String = ""
                For cCol As Integer = 0 To gv.Columns.Count - 1
                    chkCampos &= gv.Rows(cRows).Cells(cCol).FormattedValue
                Next
                If chkCampos = "" Then
                    cRows += 1
                    Continue For
                End If
                Dim cCol2 As Integer = 0
                For Each col In gv.Columns
                    dr(cCol2) = gv.Rows(cRows).Cells(cCol2).FormattedValue
                    cCol2 += 1
                Next
                ' When varColunaChk is given, only rows whose cell in that column formats as True
                ' are kept, which lets a checkbox column select the rows to export.
                If varColunaChk = -1 Then
                    dt.Rows.Add(dr)
                Else
                    If row.Cells(varColunaChk).FormattedValue = True Then dt.Rows.Add(dr)
                End If
                cRows += 1
            Next
            Return dt
        End Function


        ''' <summary>
        ''' Builds a cJSon from a form's contents. For a Form it first adds header entries with
        ''' company data from vgEmpresaDados and the current date and time. Each supported control
        ''' then adds its name and displayed value. Containers are converted recursively and merged
        ''' into the result.
        ''' </summary>
        Public Shared Function Form2JSon(ByVal vObject As Object) As cJSon
            Dim vReturn As New cJSon
            If TypeOf vObject Is Form Then
                vReturn.EditJSon("#Empresa.Nome", vgEmpresaDados.Nome)
                vReturn.EditJSon("#Empresa.NomeFantasia", vgEmpresaDados.NomeFantasia)
                vReturn.EditJSon("#Empresa.Endereco", vgEmpresaDados.End_Rua & ", " & vgEmpresaDados.End_Numero)
                vReturn.EditJSon("#Empresa.EnderecoComplemento", vgEmpresaDados.End_Rua & ", " & vgEmpresaDados.End_Numero & " " & vgEmpresaDados.End_Complemento)
                vReturn.EditJSon("#Empresa.Municipio", vgEmpresaDados.Municipio & " - " & vgEmpresaDados.UF)
                vReturn.EditJSon("#Data", Format(Date.Now, "dd/MM/yyyy"))
                ' "xx" is not a date format specifier, so it passes through Format unchanged and
                ' is then replaced with "de". The result is the day, "de", the month name from the
                ' current culture, "de", and the year.
                vReturn.EditJSon("#DataExtenso", Format(Date.Now, "dd xx MMMM xx yyyy").Replace("xx", "de"))
                vReturn.EditJSon("#DataHora", Format(Date.Now, "dd/MM/yyyy HH:mm"))
                vReturn.EditJSon("#Hora", Format(Date.Now, "HH:mm:ss"))
            End If
            For i = 0 To vObject.Controls.Count - 1
                Dim vControl As Control = vObject.Controls(i)
                If TypeOf vObject.Controls(i) Is TabControl Then
                    vReturn.AddJSon(Form2JSon(vControl))
                Else
                    ' The match is on the exact type, so a class derived from Label, TextBox or
                    ' ComboBox is not exported unless it is listed itself, as PN_Text is.
                    ' TabControl is the exception, because it is tested with TypeOf above and so
                    ' subclasses are included.
                    Dim vTipo As Type = vControl.GetType
                    If vTipo = GetType(Label) Then
                        vReturn.AddJSon(vControl.Name, vControl.Text)
                    ElseIf vTipo = GetType(TextBox) Then
                        vReturn.AddJSon(vControl.Name, vControl.Text)
                    ElseIf vTipo = GetType(PN_Text) Then
                        vReturn.AddJSon(vControl.Name, vControl.Text)
                    ElseIf vTipo = GetType(ComboBox) Then
                        Dim vCbo As ComboBox = vControl
                        vReturn.AddJSon(vCbo.Name, cCombobox.GetTexto(vCbo))
                    ElseIf vTipo = GetType(DateTimePicker) Then
                        Dim dtpData As DateTimePicker = vControl
                        ' With a CustomFormat the date is exported as text in that format;
                        ' otherwise the Value itself is passed to AddJSon.
                        If dtpData.CustomFormat <> "" Then
                            vReturn.AddJSon(dtpData.Name, Format(dtpData.Value, dtpData.CustomFormat))
                        Else
                            vReturn.AddJSon(dtpData.Name, dtpData.Value)
                        End If
                    ElseIf vTipo = GetType(GroupBox) Then
                        vReturn.AddJSon(Form2JSon(vControl))
                    ElseIf vTipo = GetType(Panel) Then
                        vReturn.AddJSon(Form2JSon(vControl))
                    ElseIf vTipo = GetType(TabControl) Then
                        vReturn.AddJSon(Form2JSon(vControl))
                    ElseIf vTipo = GetType(TabPage) Then
                        vReturn.AddJSon(Form2JSon(vControl))
                    End If
                End If
            Next
            Return vReturn
        End Function


    Public Shared Function IsFormOpen(formOrigem As Type) As Boolean
        Dim formTypes = GetAllFormTypes() ' Obtém os tipos de formulários do assembly principal

        For Each formType In formTypes
            If formType.FullName = formOrigem.FullName Then
                Dim formInstance = TryCreateFormInstance(formType)
                If formInstance IsNot Nothing Then
                    Return True
                End If
            End If
        Next

        Return False
    End Function

    Private Shared Function IsFormLoadedAndHidden(formType As Type) As Boolean
            Dim formInstance As Form = CType(FormatterServices.GetUninitializedObject(formType), Form)

            If formInstance IsNot Nothing Then
                Dim vChk = formInstance.IsHandleCreated AndAlso formInstance.Created
                Dim vChk1 = formInstance.Visible
                Return vChk AndAlso Not vChk1
            End If
            Return False
        End Function

        ''' <summary>
        ''' Only classes whose direct base type is Form are collected. A form that inherits from
        ''' another form class of the application is not included.
        ''' </summary>
        Private Shared Function GetAllFormTypes() As List(Of Type)
            Dim formTypes As New List(Of Type)()

            ' Obtém todos os tipos de formulários no assembly principal
            Dim assembly As Reflection.Assembly = Reflection.Assembly.GetExecutingAssembly()
            Dim allTypes As Type() = assembly.GetTypes()

            For Each t As Type In allTypes
                If t.BaseType Is GetType(Form) Then
                    formTypes.Add(t)
                End If
            Next

            Return formTypes
        End Function

        Private Shared Function TryCreateFormInstance(formType As Type) As Form
            Try
                Dim formInstance As Form = Nothing
                Return formInstance
            Catch ex As Exception
                ' Ocorreu um erro ao criar a instância do formulário
                Return Nothing
            End Try
        End Function


    End Class

    Public Class cGridview

        ''' <summary>
        ''' An omitted padding arrives as an all-zero Padding, so cell padding becomes zero. Header
        ''' alignment follows the cell alignment, and MiddleLeft is used when the cells leave it
        ''' NotSet.
        ''' </summary>
        Public Shared Sub AlinhaTitulos(ByRef myDGridV As DataGridView, Optional varPadding As Padding = Nothing)
            For intindex = 0 To myDGridV.Columns.Count - 1
                If IsNothing(varPadding) Then varPadding = New Padding(0, 0, 0, 0)
                myDGridV.Columns(intindex).DefaultCellStyle.Padding = varPadding
                If myDGridV.Columns(intindex).DefaultCellStyle.Alignment = DataGridViewContentAlignment.NotSet Then
                    myDGridV.Columns(intindex).HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleLeft
                Else
                    myDGridV.Columns(intindex).HeaderCell.Style.Alignment = myDGridV.Columns(intindex).DefaultCellStyle.Alignment
                End If
            Next
        End Sub


    Public Shared Sub AddCol(ByRef vGridview As DataGridView, ByRef vColunaAdd As DataGridViewColumn)
        vGridview.Columns.Add(vColunaAdd)
    End Sub

    ''' <summary>
    ''' Moves column vColunaNomeMov so that it shows just after vColunaNomePos. Example: if the
    ''' position column has DisplayIndex 2, the moved column is removed, reinserted and given
    ''' DisplayIndex 3. The position is read before the removal.
    ''' </summary>
    Public Shared Sub ColumnSetOrder(ByRef vGridview As DataGridView, ByVal vColunaNomePos As String, ByVal vColunaNomeMov As String)
        Dim varPos = vGridview.Columns(vColunaNomePos)
        Dim varDisplayPOS As Integer = varPos.DisplayIndex

        Dim varMovendo As DataGridViewColumn = vGridview.Columns(vColunaNomeMov)

        vGridview.Columns.Remove(varMovendo)
        vGridview.Columns.Insert(varDisplayPOS + 1, varMovendo)
        varMovendo.DisplayIndex = varDisplayPOS + 1
        vGridview.Refresh()
    End Sub
    ''' <summary>
    ''' Rebuilds all grid rows from the DataTable. Titles are aligned first, even when the table is
    ''' Nothing. Each grid column whose DataPropertyName is set receives that table column's value
    ''' as a string. Columns without one stay empty, and a name missing from the table is ignored
    ''' through the empty Catch.
    ''' </summary>
    Public Shared Sub Fill(ByRef vGridview As DataGridView, ByVal vDatatable As DataTable, Optional ByRef vLblStatus As Label = Nothing)
        Call AlinhaTitulos(vGridview)
        If IsNothing(vDatatable) Then Exit Sub
        Dim varLblRestauraVisibilidade As Boolean = False
        ' The status label's previous visibility is saved so it can be restored at the end.
        ' DoEvents lets the label paint before the long loop starts.
        If Not IsNothing(vLblStatus) Then
            varLblRestauraVisibilidade = vLblStatus.Visible
            vLblStatus.Visible = True
            Application.DoEvents()
        End If
        vGridview.Rows.Clear()
        Dim vPercentTexto As Double = 0
        Dim vPercentBase As Double = 0
        For ii = 0 To vDatatable.Rows.Count - 1
            vGridview.Rows.Add()
            For i = 0 To vGridview.Columns.Count - 1
                Dim vColuna As String = vGridview.Columns(i).Name
                Dim vDataTableColuna As String = vGridview.Columns(i).DataPropertyName
                Dim vDataTableFormat As String = vGridview.Columns(i).DefaultCellStyle.Format
                If vDataTableColuna <> "" Then
                    Try
                        vGridview.Rows(ii).Cells(vColuna).Value = vDatatable.Rows(ii).Item(vDataTableColuna).ToString
                    Catch ex As Exception
                    End Try
                End If
            Next
            ' The percentage is rounded to one decimal through Format and written to the label
            ' only when it changes, which limits repaints. It is computed from ii before the row
            ' counts, so with 4 rows it shows 25, 50 and 75, and 0 is never shown because it
            ' equals the starting value.
            If Not IsNothing(vLblStatus) Then
                vPercentBase = Format(ii / vDatatable.Rows.Count * 100, "0.0")
                If vPercentBase <> vPercentTexto Then
                    vPercentTexto = vPercentBase
                    vLblStatus.Text = "Processando... " & vPercentBase & "%"
                    Application.DoEvents()
                End If
            End If
        Next
        ' Second pass: the string values copied above are converted so that date and number cells
        ' hold typed values. Columns with format "d" or "g" go through cFormat and then CDate when
        ' the result parses as a date. Numeric formats are coerced by multiplying by 1.
        For i = 0 To vGridview.Columns.Count - 1
            Dim vFormat As String = vGridview.Columns(i).DefaultCellStyle.Format
            Dim vColuna As String = vGridview.Columns(i).Name
            If vFormat = "d" Then
                For ii = 0 To vDatatable.Rows.Count - 1
                    vGridview.Rows(ii).Cells(vColuna).Value = cFormat.Data(vGridview.Rows(ii).Cells(vColuna).FormattedValue)
                    If IsDate(vGridview.Rows(ii).Cells(vColuna).FormattedValue) Then vGridview.Rows(ii).Cells(vColuna).Value = CDate(vGridview.Rows(ii).Cells(vColuna).FormattedValue)
                    If Not IsNothing(vLblStatus) Then
                        vPercentBase = Format(ii / vDatatable.Rows.Count * 100, "0.0")
                        If vPercentBase <> vPercentTexto Then
                            vPercentTexto = vPercentBase
                            vLblStatus.Text = "Formatando... " & vPercentBase & "%"
                            Application.DoEvents()
                        End If
                    End If
                Next
            End If
            If vFormat = "g" Then
                For ii = 0 To vDatatable.Rows.Count - 1
                    vGridview.Rows(ii).Cells(vColuna).Value = cFormat.DataHora(vGridview.Rows(ii).Cells(vColuna).FormattedValue)
                    If IsDate(vGridview.Rows(ii).Cells(vColuna).FormattedValue) Then vGridview.Rows(ii).Cells(vColuna).Value = CDate(vGridview.Rows(ii).Cells(vColuna).FormattedValue)
                    If Not IsNothing(vLblStatus) Then
                        vPercentBase = Format(ii / vDatatable.Rows.Count * 100, "0.0")
                        If vPercentBase <> vPercentTexto Then
                            vPercentTexto = vPercentBase
                            vLblStatus.Text = "Formatando... " & vPercentBase & "%"
                            Application.DoEvents()
                        End If
                    End If
                Next
            End If
            If vFormat = "####.####" Or vFormat = "N0" Or vFormat = "N2" Then
                For ii = 0 To vDatatable.Rows.Count - 1
                    If IsNumeric(vGridview.Rows(ii).Cells(vColuna).FormattedValue) Then
                        ' With the "####.####" format a zero value is switched to N0 for that
                        ' cell, so it shows as a plain zero.
                        If vFormat = "####.####" And vGridview.Rows(ii).Cells(vColuna).FormattedValue * 1 = 0 Then vGridview.Rows(ii).Cells(vColuna).Style.Format = "N0"
                        vGridview.Rows(ii).Cells(vColuna).Value = vGridview.Rows(ii).Cells(vColuna).FormattedValue * 1
                        If Not IsNothing(vLblStatus) Then
                            vPercentBase = Format(ii / vDatatable.Rows.Count * 100, "0.0")
                            If vPercentBase <> vPercentTexto Then
                                vPercentTexto = vPercentBase
                                vLblStatus.Text = "Formatando... " & vPercentBase & "%"
                                Application.DoEvents()
                            End If
                        End If
                    End If
                Next
            End If
        Next
        ' The label's earlier visibility is restored and its text is set to "Concluído.", even
        ' when it becomes hidden again.
        If Not IsNothing(vLblStatus) Then
            vLblStatus.Visible = varLblRestauraVisibilidade
            vLblStatus.Text = "Concluído."
        End If
    End Sub

    ''' <summary>
    ''' Cells in read-only columns get a grey fore colour; cells in other columns get varCorDefault.
    ''' </summary>
    Public Shared Sub PaintReadOnly(ByRef vGridview As DataGridView, Optional varCorDefault As Color = Nothing)
        Dim varCorTitulo As Color
        Dim varCorLinhaPar As Color
        Dim varColorCelR As Color = Nothing
        Dim varForeColor As Color

        For i = 0 To vGridview.Rows.Count - 1
            If (i / 2 = Int(i / 2)) Then
                varCorLinhaPar = Color.FromArgb(249, 249, 249)
            Else
            End If
            For ii = 0 To vGridview.Columns.Count - 1
                varForeColor = Color.Black
                Dim varBackSilver = Color.Silver
                ' The grey is the average of Black (0,0,0) and Silver (192,192,192), which gives
                ' 96,96,96.
                Dim varR As Integer = varForeColor.R / 2 + varBackSilver.R / 2
                Dim varG As Integer = varForeColor.G / 2 + varBackSilver.G / 2
                Dim varB As Integer = varForeColor.B / 2 + varBackSilver.B / 2
                varForeColor = Color.FromArgb(varR, varG, varB)
                If vGridview.Columns(ii).ReadOnly Then
                    vGridview.Rows(i).Cells(ii).Style.ForeColor = varForeColor
                Else
                    If Not IsNothing(varCorDefault) Then vGridview.Rows(i).Cells(ii).Style.ForeColor = varCorDefault
                End If
            Next
        Next
    End Sub

        Private Shared Function ColorFromHSV(hue As Double, saturation As Double, value As Double) As Color
            Dim hi As Integer = Convert.ToInt32(Math.Floor(hue / 60)) Mod 6
            Dim f As Double = hue / 60 - Math.Floor(hue / 60)

            value = value * 255
            Dim v As Integer = Convert.ToInt32(value)
            Dim p As Integer = Convert.ToInt32(value * (1 - saturation))
            Dim q As Integer = Convert.ToInt32(value * (1 - f * saturation))
            Dim t As Integer = Convert.ToInt32(value * (1 - (1 - f) * saturation))

            If hi = 0 Then
                Return Color.FromArgb(255, v, t, p)
            ElseIf hi = 1 Then
                Return Color.FromArgb(255, q, v, p)
            ElseIf hi = 2 Then
                Return Color.FromArgb(255, p, v, t)
            ElseIf hi = 3 Then
                Return Color.FromArgb(255, p, q, v)
            ElseIf hi = 4 Then
                Return Color.FromArgb(255, t, p, v)
            Else
                Return Color.FromArgb(255, v, p, q)
            End If
        End Function

        ''' <summary>
        ''' Returns the index, as Object, of the first column whose name matches case-insensitively.
        ''' If none matches and varAcrescentaFim is True, a text column with that name and header is
        ''' added and its index is returned. Otherwise the result is -1.
        ''' </summary>
        Public Shared Function Find_Col(ByRef varGrid As DataGridView, ByVal varNomeCol As String, ByVal varTituloCol As String, Optional ByVal varAcrescentaFim As Boolean = False) As Object
            Dim varColNome As Object = -1
            For i = 0 To varGrid.Columns.Count - 1
                If varGrid.Columns(i).Name.ToLower = varNomeCol.ToLower Then
                    varColNome = i
                    Return varColNome
                End If
            Next
            If varAcrescentaFim Then
                varGrid.Columns.Add(varNomeCol, varTituloCol)
                varColNome = varGrid.Columns.Count - 1
            End If
            Return varColNome
        End Function

        ''' <summary>
        ''' Returns the index of the first row whose cell in varColuna has a ToString equal to
        ''' varValor. The comparison is exact and case-sensitive.
        ''' </summary>
        Public Shared Function Find_Row(ByRef varGrid As DataGridView, ByVal varColuna As String, ByVal varValor As String, Optional ByVal varAcrescentaFim As Boolean = False) As Integer
            Dim varReturn As Integer = -1
            For Each r As DataGridViewRow In varGrid.Rows
                If r.Cells(varColuna).Value.ToString().Equals(varValor) Then
                    varReturn = r.Index
                    Return varReturn
                End If
            Next
            ' When the value is not found and varAcrescentaFim is True, a row is appended and the
            ' value is written into that column. The current cell is moved to the new row where
            ' possible, and a failure to do so is ignored.
            If varAcrescentaFim Then
                varGrid.Rows.Add()
                Try
                    varGrid.CurrentCell = varGrid.Rows(varGrid.Rows.Count - 1).Cells(varColuna)
                Catch ex As Exception
                End Try
                varGrid.Rows(varGrid.Rows.Count - 1).Cells(varColuna).Value = varValor
                varReturn = varGrid.Rows.Count - 1
            End If
            Return varReturn
        End Function

    End Class

End Module

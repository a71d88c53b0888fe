' A TabControl whose tab headers can be shrunk to 1×1 pixels, and whose page area is set by
' rewriting the rectangle in each TCM_ADJUSTRECT message.
Imports System.Runtime.InteropServices

Public Class PN_Tab
    Inherits System.Windows.Forms.TabControl

#Region "PrintoTela"
    <StructLayout(LayoutKind.Sequential)>
    Private Structure RECT
        Public Left As Integer
        Public Top As Integer
        Public Right As Integer
        Public Bottom As Integer
    End Structure
    Private Const TCM_ADJUSTRECT As Integer = &H1328
    Private vMostraAbas As Boolean = True
    Public Property PN_MostraAbas As Boolean
        Get
            Return Me.vMostraAbas
        End Get
        Set(value As Boolean)
            Me.vMostraAbas = value
            If Not value Then
                Me.ItemSize = New Size(1, 1)
            Else
                Me.ItemSize = New Size(20, 20)
            End If

        End Set
    End Property

    ''' <summary>
    ''' The rectangle becomes the control's bounds in parent coordinates, pushed out by each margin
    ''' plus 1 to 5 pixels. For example, Left 10 with Margin.Left 3 gives 6. It is written back into
    ''' the message before the base handler runs.
    ''' </summary>
    Protected Overrides Sub WndProc(ByRef m As System.Windows.Forms.Message)
        If m.Msg = TCM_ADJUSTRECT Then
            Dim vRect As RECT = m.GetLParam(GetType(RECT))

            vRect.Left = Me.Left - Me.Margin.Left - 1
            vRect.Right = Me.Right + Me.Margin.Right + 1
            vRect.Top = Me.Top - Me.Margin.Top - 5
            vRect.Bottom = Me.Bottom + Me.Margin.Bottom + 2

            Marshal.StructureToPtr(vRect, m.LParam, True)
        End If
        MyBase.WndProc(m)
    End Sub

#End Region

End Class

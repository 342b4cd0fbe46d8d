' Stand-in for the FarPoint Spread grid (outside code that can't be had here): the small types
' that frmMotifScore and CommonRoutines name. Settings the grid has no counterpart for are kept.
Namespace FarPoint.Win.Spread

    Public Enum ScrollBarPolicy
        AsNeeded
    End Enum

    Public Enum TextTipPolicy
        Fixed
    End Enum

    Public Class SheetSkin
        Public ReadOnly Name As String
        Public Sub New(ByVal Name As String)
            Me.Name = Name
        End Sub
    End Class

    Public Class DefaultSkins
        Public Shared ReadOnly Classic2 As New SheetSkin("Classic2")
    End Class

    ''' <summary>Colours and font of a part of a sheet; Changed lets the sheet apply them.</summary>
    Public Class StyleInfo
        Friend Event Changed()
        Private m_BackColor As Color = Color.Empty
        Private m_ForeColor As Color = Color.Empty
        Private m_Font As Font
        Public Parent As String

        Public Property BackColor() As Color
            Get
                Return m_BackColor
            End Get
            Set(ByVal Value As Color)
                m_BackColor = Value
                RaiseEvent Changed()
            End Set
        End Property

        Public Property ForeColor() As Color
            Get
                Return m_ForeColor
            End Get
            Set(ByVal Value As Color)
                m_ForeColor = Value
                RaiseEvent Changed()
            End Set
        End Property

        Public Property Font() As Font
            Get
                Return m_Font
            End Get
            Set(ByVal Value As Font)
                m_Font = Value
                RaiseEvent Changed()
            End Set
        End Property

        ''' <summary>A grid cell style with these settings, the given colours and the grid's font.</summary>
        Friend Function Style(ByVal Grid As DataGridView, ByVal Back As Color, ByVal Fore As Color) As DataGridViewCellStyle
            Dim s As New DataGridViewCellStyle
            s.BackColor = IIf(m_BackColor.IsEmpty, Back, m_BackColor)
            s.ForeColor = IIf(m_ForeColor.IsEmpty, Fore, m_ForeColor)
            s.SelectionBackColor = SystemColors.Highlight
            s.SelectionForeColor = SystemColors.HighlightText
            s.Font = IIf(m_Font Is Nothing, Grid.Font, m_Font)
            s.Alignment = DataGridViewContentAlignment.MiddleLeft
            Return s
        End Function
    End Class

    Public Class SheetTabInfo
        Public BackColor As Color
        Public ForeColor As Color
    End Class

    Public Class TabStripInfo
        Public ReadOnly ActiveSheetTab As New SheetTabInfo
        Public ReadOnly DefaultSheetTab As New SheetTabInfo
    End Class

    Public Class Workbook
        Public AllowUserFormulas As Boolean
    End Class

    Public Class ChangeEventArgs
        Inherits EventArgs
        Public ReadOnly Row As Integer
        Public ReadOnly Column As Integer
        Public Sub New(ByVal Row As Integer, ByVal Column As Integer)
            Me.Row = Row
            Me.Column = Column
        End Sub
    End Class

    Public Class ClipboardPastingEventArgs
        Inherits EventArgs
    End Class

    ''' <summary>Declared for frmMotifScore's handler; the grid has no drag fill.</summary>
    Public Class DragFillBlockEventArgs
        Inherits EventArgs
    End Class

End Namespace

Namespace FarPoint.Win.Spread.Model

    Public Enum ReferenceStyle
        R1C1
    End Enum

    Public Enum IncludeHeaders
        ColumnHeadersCustomOnly
    End Enum

End Namespace

Namespace FarPoint.Win.Spread.CellType

    ''' <summary>A column with this cell type shows a check box bound to a Boolean column.</summary>
    Public Class CheckBoxCellType
    End Class

End Namespace

' Stand-in for the FarPoint Spread grid (outside code that can't be had here): a sheet, shown as
' a DataGridView bound to the sheet's DataSource, and its columns.
Imports System.ComponentModel
Imports System.Linq
Imports FarPoint.Win.Spread.CellType

Namespace FarPoint.Win.Spread

    Public Class Column
        Private ReadOnly m_Sheet As SheetView
        Private ReadOnly m_Index As Integer
        Private m_DataField As String = ""
        Private m_Label As String
        Private m_Width As Integer = 60
        Private m_Visible As Boolean = True
        Private m_Locked As Boolean
        Private m_AllowAutoSort As Boolean
        Private m_CellType As Object
        Public Resizable As Boolean = True

        Friend Sub New(ByVal Sheet As SheetView, ByVal Index As Integer)
            m_Sheet = Sheet
            m_Index = Index
        End Sub

        Public Property DataField() As String
            Get
                Return m_DataField
            End Get
            Set(ByVal Value As String)
                m_DataField = Value
                Changed()
            End Set
        End Property

        Public Property Label() As String
            Get
                Return m_Label
            End Get
            Set(ByVal Value As String)
                m_Label = Value
                Changed()
            End Set
        End Property

        Public Property Width() As Integer
            Get
                Return m_Width
            End Get
            Set(ByVal Value As Integer)
                m_Width = Value
                Changed()
            End Set
        End Property

        Public Property Visible() As Boolean
            Get
                Return m_Visible
            End Get
            Set(ByVal Value As Boolean)
                m_Visible = Value
                Changed()
            End Set
        End Property

        Public Property Locked() As Boolean
            Get
                Return m_Locked
            End Get
            Set(ByVal Value As Boolean)
                m_Locked = Value
                Changed()
            End Set
        End Property

        Public Property AllowAutoSort() As Boolean
            Get
                Return m_AllowAutoSort
            End Get
            Set(ByVal Value As Boolean)
                m_AllowAutoSort = Value
                Changed()
            End Set
        End Property

        Public Property CellType() As Object
            Get
                Return m_CellType
            End Get
            Set(ByVal Value As Object)
                m_CellType = Value
                Changed()
            End Set
        End Property

        Private Sub Changed()
            If m_Sheet IsNot Nothing Then m_Sheet.ApplyColumn(m_Index)
        End Sub

        ''' <summary>The bound field: DataField, or else the table's column at this index.</summary>
        Friend Function Field(ByVal Table As DataTable) As String
            If m_DataField <> "" Then Return m_DataField
            If Table IsNot Nothing AndAlso m_Index < Table.Columns.Count Then Return Table.Columns(m_Index).ColumnName
            Return ""
        End Function

        Friend Function IsCheckBox(ByVal Table As DataTable) As Boolean
            If TypeOf m_CellType Is CheckBoxCellType Then Return True
            Dim f As String = Field(Table)
            Return m_CellType Is Nothing AndAlso Table IsNot Nothing AndAlso f <> "" AndAlso _
                Table.Columns.Contains(f) AndAlso Table.Columns(f).DataType Is GetType(Boolean)
        End Function
    End Class

    Public Class ColumnCollection
        Private ReadOnly m_Sheet As SheetView
        Private ReadOnly m_Columns As New List(Of Column)
        Public ReadOnly [Default] As New Column(Nothing, -1)

        Friend Sub New(ByVal Sheet As SheetView)
            m_Sheet = Sheet
        End Sub

        Default Public ReadOnly Property Item(ByVal Index As Integer) As Column
            Get
                While m_Columns.Count <= Index
                    m_Columns.Add(New Column(m_Sheet, m_Columns.Count))
                End While
                Return m_Columns(Index)
            End Get
        End Property
    End Class

    Public Class HeaderInfo
        Public ReadOnly DefaultStyle As New StyleInfo
        Public ReadOnly Columns As ColumnCollection

        Friend Sub New()
            Columns = New ColumnCollection(Nothing)
        End Sub
    End Class

    ''' <summary>
    ''' A sheet's grid. Mono's grid hands Ctrl+V to a cell's editor before KeyDown is raised (it
    ''' opens one for the V, and a click on the current cell opens one too), so Ctrl+V with text on
    ''' the clipboard is taken here, where a key press starts its route, unless the editor holds
    ''' typed text, which then takes the paste.
    ''' </summary>
    Friend Class SheetGrid
        Inherits DataGridView

        Friend Event PasteKey As EventHandler
        Private m_Pasted As Boolean
        Private m_AddColumn As Integer = -1

        Protected Overrides Function ProcessCmdKey(ByRef msg As Message, ByVal keyData As Keys) As Boolean
            If keyData = (Keys.Control Or Keys.V) AndAlso Not IsCurrentCellDirty AndAlso Clipboard.ContainsText() Then
                m_Pasted = True
                RaiseEvent PasteKey(Me, EventArgs.Empty)
                Return True
            End If
            Return MyBase.ProcessCmdKey(msg, keyData)
        End Function

        ''' <summary>Mono's grid opens a cell's editor on a key's release too: that of the V that pasted ends here.</summary>
        Protected Overrides Function ProcessKeyEventArgs(ByRef m As Message) As Boolean
            If m_Pasted AndAlso m.Msg = &H101 AndAlso m.WParam.ToInt32() = Keys.V Then
                m_Pasted = False
                Return True
            End If
            Return MyBase.ProcessKeyEventArgs(m)
        End Function

        ''' <summary>
        ''' Mono's grid takes its placeholder for the new row out before it adds a row to the bound
        ''' list, and moving the current cell off it cancels that add and makes it add again: the
        ''' second add ends the first, a row nobody filled. With no current cell there is nothing to
        ''' move; the row's current cell is then set in the column the user went to.
        ''' </summary>
        Protected Overrides Sub OnUserAddedRow(ByVal e As DataGridViewRowEventArgs)
            m_AddColumn = CurrentCellAddress.X
            CurrentCell = Nothing
            Try
                MyBase.OnUserAddedRow(e)
                If CurrentCell Is Nothing Then CurrentCell = Rows(NewRowIndex).Cells(m_AddColumn)
            Finally
                m_AddColumn = -1
            End Try
        End Sub

        ''' <summary>While a row is added the grid sets its current cell in the first column; it goes to the user's.</summary>
        Protected Overrides Function SetCurrentCellAddressCore(ByVal columnIndex As Integer, ByVal rowIndex As Integer, ByVal setAnchorCellAddress As Boolean, ByVal validateCurrentCell As Boolean, ByVal throughMouseClick As Boolean) As Boolean
            If m_AddColumn >= 0 AndAlso rowIndex >= 0 Then columnIndex = m_AddColumn
            Return MyBase.SetCurrentCellAddressCore(columnIndex, rowIndex, setAnchorCellAddress, validateCurrentCell, throughMouseClick)
        End Function
    End Class

    Public Class SheetView
        Implements ISupportInitialize

        Friend ReadOnly Grid As New SheetGrid
        Friend Owner As FpSpread
        Private m_SheetName As String = ""
        Private m_DataSource As Object
        Private m_ColumnCount As Integer
        Private m_RowHeaderVisible As Boolean = True
        Private m_Columns As ColumnCollection
        Private m_ColumnHeader As HeaderInfo
        Private m_RowHeader As HeaderInfo
        Private m_DefaultStyle As StyleInfo
        Private m_SheetCornerStyle As StyleInfo
        Private WithEvents m_Rebind As New Timer With {.Interval = 1}

        Public ActiveSkin As SheetSkin
        Public ReferenceStyle As Model.ReferenceStyle
        Public ColumnHeaderRowCount As Integer = 1
        Public AutoCalculation As Boolean
        Public RowCount As Integer
        Public Protect As Boolean = True

        Public Sub New()
            With Grid
                .Dock = DockStyle.Fill
                .AutoGenerateColumns = False
                .EnableHeadersVisualStyles = False
                .ClipboardCopyMode = DataGridViewClipboardCopyMode.Disable
            End With
            Reset()
        End Sub

        ''' <summary>Clears the binding, the columns and their settings, and the styles.</summary>
        Public Sub Reset()
            m_DataSource = Nothing
            m_ColumnCount = 0
            m_Columns = New ColumnCollection(Me)
            m_ColumnHeader = New HeaderInfo()
            m_RowHeader = New HeaderInfo()
            m_DefaultStyle = New StyleInfo
            m_SheetCornerStyle = New StyleInfo
            AddHandler m_ColumnHeader.DefaultStyle.Changed, AddressOf ApplyStyles
            AddHandler m_RowHeader.DefaultStyle.Changed, AddressOf ApplyStyles
            AddHandler m_DefaultStyle.Changed, AddressOf ApplyStyles
            Grid.DataSource = Nothing
            Grid.Columns.Clear()
            ApplyStyles()
        End Sub

        Public Property SheetName() As String
            Get
                Return m_SheetName
            End Get
            Set(ByVal Value As String)
                m_SheetName = Value
                If Owner IsNot Nothing Then Owner.SheetNameChanged(Me)
            End Set
        End Property

        ''' <summary>A DataTable; its columns are shown in order until Columns(i) says otherwise.</summary>
        Public Property DataSource() As Object
            Get
                Return m_DataSource
            End Get
            Set(ByVal Value As Object)
                m_DataSource = Value
                Grid.DataSource = Nothing
                Grid.Columns.Clear()
                Grid.DataSource = Value
                m_ColumnCount = 0
                If Table IsNot Nothing Then ColumnCount = Table.Columns.Count
            End Set
        End Property

        Friend ReadOnly Property Table() As DataTable
            Get
                Return TryCast(m_DataSource, DataTable)
            End Get
        End Property

        Public Property ColumnCount() As Integer
            Get
                Return m_ColumnCount
            End Get
            Set(ByVal Value As Integer)
                m_ColumnCount = Value
                While Grid.Columns.Count > Value
                    Grid.Columns.RemoveAt(Grid.Columns.Count - 1)
                End While
                For i As Integer = 0 To Value - 1
                    ApplyColumn(i)
                Next
            End Set
        End Property

        Public Property RowHeaderVisible() As Boolean
            Get
                Return m_RowHeaderVisible
            End Get
            Set(ByVal Value As Boolean)
                m_RowHeaderVisible = Value
                Grid.RowHeadersVisible = Value
            End Set
        End Property

        Public ReadOnly Property Columns() As ColumnCollection
            Get
                Return m_Columns
            End Get
        End Property

        Public ReadOnly Property ColumnHeader() As HeaderInfo
            Get
                Return m_ColumnHeader
            End Get
        End Property

        Public ReadOnly Property RowHeader() As HeaderInfo
            Get
                Return m_RowHeader
            End Get
        End Property

        Public ReadOnly Property DefaultStyle() As StyleInfo
            Get
                Return m_DefaultStyle
            End Get
        End Property

        Public ReadOnly Property SheetCornerStyle() As StyleInfo
            Get
                Return m_SheetCornerStyle
            End Get
        End Property

        ''' <summary>Builds or updates grid column Index from Columns(Index).</summary>
        Friend Sub ApplyColumn(ByVal Index As Integer)
            If Index >= m_ColumnCount Then Return
            While Grid.Columns.Count < Index
                ApplyColumn(Grid.Columns.Count)
            End While
            Dim c As Column = m_Columns(Index)
            Dim gc As DataGridViewColumn = Nothing
            If Index < Grid.Columns.Count Then gc = Grid.Columns(Index)
            Dim wantCheck As Boolean = c.IsCheckBox(Table)
            If gc Is Nothing OrElse (TypeOf gc Is DataGridViewCheckBoxColumn) <> wantCheck Then
                Dim newColumn As DataGridViewColumn
                If wantCheck Then
                    newColumn = New DataGridViewCheckBoxColumn
                Else
                    newColumn = New DataGridViewTextBoxColumn
                End If
                If gc IsNot Nothing Then Grid.Columns.RemoveAt(Index)
                Grid.Columns.Insert(Index, newColumn)
                gc = newColumn
            End If
            Dim f As String = c.Field(Table)
            If gc.DataPropertyName <> f Then m_Rebind.Start()
            gc.DataPropertyName = f
            gc.Name = f
            gc.HeaderText = IIf(c.Label Is Nothing, f, c.Label)
            gc.Width = Math.Max(c.Width, 2)
            gc.Visible = c.Visible
            gc.ReadOnly = c.Locked
            gc.SortMode = IIf(c.AllowAutoSort, DataGridViewColumnSortMode.Automatic, DataGridViewColumnSortMode.NotSortable)
            ' A row can be typed in only where a column takes typing; a sheet of locked columns and
            ' check boxes shows just the rows it is given.
            Grid.AllowUserToAddRows = Grid.Columns.Cast(Of DataGridViewColumn)().Any(Function(x) x.Visible AndAlso Not x.ReadOnly AndAlso TypeOf x Is DataGridViewTextBoxColumn)
        End Sub

        ''' <summary>The grid's visible columns, in the order they are shown.</summary>
        Friend Function VisibleColumns() As List(Of DataGridViewColumn)
            Return Grid.Columns.Cast(Of DataGridViewColumn)().Where(Function(gc) gc.Visible).OrderBy(Function(gc) gc.DisplayIndex).ToList()
        End Function

        ''' <summary>
        ''' Binds the grid again once the columns' fields have changed (on the next turn of the
        ''' message loop), so that its cells show and edit those fields.
        ''' </summary>
        Private Sub m_Rebind_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles m_Rebind.Tick
            m_Rebind.Stop()
            Grid.DataSource = Nothing
            Grid.DataSource = m_DataSource
        End Sub

        Private Sub ApplyStyles()
            Grid.ColumnHeadersDefaultCellStyle = m_ColumnHeader.DefaultStyle.Style(Grid, SystemColors.Control, SystemColors.ControlText)
            Grid.RowHeadersDefaultCellStyle = m_RowHeader.DefaultStyle.Style(Grid, SystemColors.Control, SystemColors.ControlText)
            Grid.DefaultCellStyle = m_DefaultStyle.Style(Grid, SystemColors.Window, SystemColors.ControlText)
        End Sub

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class

    Public Class SheetViewCollection
        Private ReadOnly m_Owner As FpSpread
        Private ReadOnly m_Sheets As New List(Of SheetView)

        Friend Sub New(ByVal Owner As FpSpread)
            m_Owner = Owner
        End Sub

        ''' <summary>Setting Count adds new sheets or drops the last ones.</summary>
        Public Property Count() As Integer
            Get
                Return m_Sheets.Count
            End Get
            Set(ByVal Value As Integer)
                While m_Sheets.Count < Value
                    Add(New SheetView)
                End While
                While m_Sheets.Count > Value
                    m_Sheets.RemoveAt(m_Sheets.Count - 1)
                    m_Owner.SheetRemoved(m_Sheets.Count)
                End While
            End Set
        End Property

        Default Public ReadOnly Property Item(ByVal Index As Integer) As SheetView
            Get
                Return m_Sheets(Index)
            End Get
        End Property

        Public Sub AddRange(ByVal Sheets() As SheetView)
            For Each s As SheetView In Sheets
                Add(s)
            Next
        End Sub

        Private Sub Add(ByVal Sheet As SheetView)
            If Sheet.SheetName = "" Then Sheet.SheetName = "Sheet" & (m_Sheets.Count + 1)
            m_Sheets.Add(Sheet)
            m_Owner.SheetAdded(Sheet)
        End Sub
    End Class

End Namespace

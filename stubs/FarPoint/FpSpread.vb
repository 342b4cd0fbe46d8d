' Stand-in for the FarPoint Spread grid (outside code that can't be had here): a control with one
' tab per sheet, each tab a grid of the sheet's DataSource. Edits and pastes write through to the
' bound DataTable; SaveExcel writes an Excel 97-2003 file with NPOI.
Imports System.ComponentModel
Imports System.IO
Imports System.Linq
Imports NPOI.HSSF.UserModel
Imports NPOI.SS.UserModel

Namespace FarPoint.Win.Spread

    Public Class FpSpread
        Inherits UserControl
        Implements ISupportInitialize

        Private ReadOnly m_Tabs As New TabControl
        Private ReadOnly m_Sheets As SheetViewCollection
        Private ReadOnly m_Workbook As New Workbook

        Public Event Change(ByVal sender As Object, ByVal e As ChangeEventArgs)
        Public Event ClipboardPasting(ByVal sender As Object, ByVal e As ClipboardPastingEventArgs)
        ''' <summary>
        ''' DragFillBlock is never raised in this stub, which has no drag fill; FarPoint Spread
        ''' raises it when the user drags to fill a block of cells.
        ''' </summary>
        Public Event DragFillBlock(ByVal sender As Object, ByVal e As DragFillBlockEventArgs)

        Public ReadOnly TabStrip As New TabStripInfo
        ''' <summary>
        ''' These fields are only stored and nothing in this stub reads them, so the scroll bar
        ''' policies, text tips, drag fill, user zoom and edit-mode replace change nothing here,
        ''' unlike FarPoint Spread, where each one sets how the control behaves.
        ''' </summary>
        Public HorizontalScrollBarPolicy As ScrollBarPolicy
        Public VerticalScrollBarPolicy As ScrollBarPolicy
        Public TextTipPolicy As TextTipPolicy
        Public AllowDragFill As Boolean
        Public AllowUserZoom As Boolean
        Public EditModeReplace As Boolean

        Public Sub New()
            m_Sheets = New SheetViewCollection(Me)
            m_Tabs.Dock = DockStyle.Fill
            m_Tabs.Alignment = TabAlignment.Bottom
            Controls.Add(m_Tabs)
        End Sub

        Public ReadOnly Property Sheets() As SheetViewCollection
            Get
                Return m_Sheets
            End Get
        End Property

        Public Property AllowUserFormulas() As Boolean
            Get
                Return m_Workbook.AllowUserFormulas
            End Get
            Set(ByVal Value As Boolean)
                m_Workbook.AllowUserFormulas = Value
            End Set
        End Property

        Public Function GetRootWorkbook() As Workbook
            Return m_Workbook
        End Function

        Public Property ActiveSheetIndex() As Integer
            Get
                Return m_Tabs.SelectedIndex
            End Get
            Set(ByVal Value As Integer)
                m_Tabs.SelectedIndex = Value
            End Set
        End Property

        Public ReadOnly Property ActiveSheet() As SheetView
            Get
                If m_Tabs.SelectedIndex < 0 Then Return Nothing
                Return m_Sheets(m_Tabs.SelectedIndex)
            End Get
        End Property

        Public Shadows Property BorderStyle() As BorderStyle
            Get
                Return MyBase.BorderStyle
            End Get
            Set(ByVal Value As BorderStyle)
                MyBase.BorderStyle = Value
            End Set
        End Property

        Protected Overrides Sub OnContextMenuChanged(ByVal e As EventArgs)
            MyBase.OnContextMenuChanged(e)
            For i As Integer = 0 To m_Sheets.Count - 1
                m_Sheets(i).Grid.ContextMenu = ContextMenu
            Next
        End Sub

        Friend Sub SheetAdded(ByVal Sheet As SheetView)
            Sheet.Owner = Me
            Dim page As New TabPage(Sheet.SheetName)
            page.Controls.Add(Sheet.Grid)
            Sheet.Grid.ContextMenu = ContextMenu
            AddHandler Sheet.Grid.CellValueChanged, AddressOf Grid_CellValueChanged
            AddHandler Sheet.Grid.CurrentCellDirtyStateChanged, AddressOf Grid_CurrentCellDirtyStateChanged
            AddHandler Sheet.Grid.CellContentClick, AddressOf Grid_CurrentCellDirtyStateChanged
            AddHandler Sheet.Grid.PasteKey, AddressOf Grid_PasteKey
            AddHandler Sheet.Grid.DataError, AddressOf Grid_DataError
            m_Tabs.TabPages.Add(page)
        End Sub

        Friend Sub SheetRemoved(ByVal Index As Integer)
            m_Tabs.TabPages.RemoveAt(Index)
        End Sub

        Friend Sub SheetNameChanged(ByVal Sheet As SheetView)
            For i As Integer = 0 To m_Sheets.Count - 1
                If m_Sheets(i) Is Sheet Then m_Tabs.TabPages(i).Text = Sheet.SheetName
            Next
        End Sub

        ''' <summary>An edited cell's row is ended at once, so the bound DataRow holds the value.</summary>
        Private Sub Grid_CellValueChanged(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs)
            Dim grid As DataGridView = CType(sender, DataGridView)
            If e.RowIndex >= 0 AndAlso e.RowIndex < grid.Rows.Count Then
                Dim Row As DataRowView = TryCast(grid.Rows(e.RowIndex).DataBoundItem, DataRowView)
                If Row IsNot Nothing Then Row.EndEdit()
            End If
            RaiseEvent Change(Me, New ChangeEventArgs(e.RowIndex, e.ColumnIndex))
        End Sub

        ''' <summary>A ticked box is committed at once, so the bound row changes with the click.</summary>
        Private Sub Grid_CurrentCellDirtyStateChanged(ByVal sender As Object, ByVal e As EventArgs)
            Dim grid As DataGridView = CType(sender, DataGridView)
            If TypeOf grid.CurrentCell Is DataGridViewCheckBoxCell AndAlso Not grid.CurrentCell.ReadOnly Then
                grid.CommitEdit(DataGridViewDataErrorContexts.Commit)
            End If
        End Sub

        Private Sub Grid_DataError(ByVal sender As Object, ByVal e As DataGridViewDataErrorEventArgs)
            MessageBox.Show(e.Exception.Message, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            e.ThrowException = False
        End Sub

        Private Sub Grid_PasteKey(ByVal sender As Object, ByVal e As EventArgs)
            Paste(CType(sender, DataGridView), Clipboard.GetText())
        End Sub

        ''' <summary>
        ''' Fills cells from the current cell right and down with tab-separated lines, writing to the
        ''' bound table (new rows past its end); locked columns are passed over.
        ''' </summary>
        Private Sub Paste(ByVal Grid As DataGridView, ByVal Text As String)
            Dim sheet As SheetView = ActiveSheet
            If sheet Is Nothing OrElse sheet.Table Is Nothing Then Return
            ' The paste goes ahead whatever the handler does, because nothing is read back from
            ' the event's arguments; FarPoint Spread lets a ClipboardPasting handler mark the
            ' event handled to stop its own paste.
            RaiseEvent ClipboardPasting(Me, New ClipboardPastingEventArgs)
            Grid.EndEdit()
            If Grid.CurrentRow IsNot Nothing Then
                Dim Pending As DataRowView = TryCast(Grid.CurrentRow.DataBoundItem, DataRowView)
                If Pending IsNot Nothing AndAlso Pending.IsNew Then Pending.CancelEdit()
            End If
            Dim view As List(Of DataRowView) = sheet.Table.DefaultView.Cast(Of DataRowView)().Where(Function(v) Not v.IsNew).ToList()
            Dim row As Integer = 0
            If Grid.CurrentCell IsNot Nothing Then row = Grid.CurrentCell.RowIndex
            Dim columns As List(Of DataGridViewColumn) = sheet.VisibleColumns()
            If Grid.CurrentCell IsNot Nothing Then columns = columns.SkipWhile(Function(gc) gc.Index <> Grid.CurrentCell.ColumnIndex).ToList()
            Dim lines() As String = Text.Replace(vbCrLf, vbLf).TrimEnd(CChar(vbLf)).Split(CChar(vbLf))
            For Each line As String In lines
                Dim dr As DataRow
                If row < view.Count Then
                    dr = view(row).Row
                Else
                    dr = sheet.Table.NewRow()
                End If
                Dim fields() As String = line.Split(CChar(vbTab))
                For i As Integer = 0 To Math.Min(fields.Length, columns.Count) - 1
                    If Not columns(i).ReadOnly AndAlso columns(i).DataPropertyName <> "" Then
                        If fields(i).Trim() = "" Then
                            dr(columns(i).DataPropertyName) = DBNull.Value
                        Else
                            dr(columns(i).DataPropertyName) = fields(i).Trim()
                        End If
                    End If
                Next
                If dr.RowState = DataRowState.Detached Then sheet.Table.Rows.Add(dr)
                row += 1
            Next
        End Sub

        ''' <summary>
        ''' Writes one worksheet per sheet: a header row of the visible columns' labels, then the
        ''' rows, numbers as numbers and check boxes as TRUE/FALSE. False when it can't be written.
        ''' </summary>
        Public Function SaveExcel(ByVal FileName As String, ByVal Headers As Model.IncludeHeaders) As Boolean
            Try
                Dim book As New HSSFWorkbook
                For s As Integer = 0 To m_Sheets.Count - 1
                    Dim sheet As SheetView = m_Sheets(s)
                    Dim ws As ISheet = book.CreateSheet(sheet.SheetName)
                    Dim columns As List(Of DataGridViewColumn) = sheet.VisibleColumns()
                    ' The Headers argument is ignored in this stub: one row of column labels is
                    ' always written and row headers never are, whereas FarPoint Spread's
                    ' SaveExcel writes headers as the IncludeHeaders value chooses.
                    Dim header As IRow = ws.CreateRow(0)
                    For i As Integer = 0 To columns.Count - 1
                        header.CreateCell(i).SetCellValue(columns(i).HeaderText)
                    Next
                    If sheet.Table Is Nothing Then Continue For
                    Dim r As Integer = 1
                    For Each rv As DataRowView In sheet.Table.DefaultView
                        Dim xr As IRow = ws.CreateRow(r)
                        For i As Integer = 0 To columns.Count - 1
                            Dim v As Object = rv(columns(i).DataPropertyName)
                            If v Is DBNull.Value OrElse v Is Nothing Then Continue For
                            If TypeOf v Is Boolean Then
                                xr.CreateCell(i).SetCellValue(CBool(v))
                            ElseIf TypeOf v Is String Then
                                xr.CreateCell(i).SetCellValue(CStr(v))
                            Else
                                xr.CreateCell(i).SetCellValue(CDbl(v))
                            End If
                        Next
                        r += 1
                    Next
                Next
                Using fs As New FileStream(FileName, FileMode.Create, FileAccess.Write)
                    book.Write(fs)
                End Using
                Return True
            Catch ex As Exception
                Return False
            End Try
        End Function

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class

End Namespace

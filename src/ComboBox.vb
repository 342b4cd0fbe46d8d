''' <summary>
''' Wraps an inner WinForms combo box, cboItems, inside a user control and passes its data-binding,
''' selection and drawing settings through as properties. Items are expected to be Utils.ComboItem
''' objects. Load binds display and value to their DataItem and DataValue, FindByValue and
''' FindByText cast every item to that type, and owner drawing paints each item's Icon beside its
''' text. Selection changes in the inner box are re-raised as this control's SelectedIndexChanged
''' unless SuppressSelectedIndexChanged is set. Callers can set it around FindByValue or FindByText,
''' since both reset and then set SelectedIndex. Typing jumps to the first matching item, and the
''' control's height follows the inner box.
''' </summary>
<System.ComponentModel.DefaultPropertyAttribute("Items"), System.ComponentModel.DefaultEventAttribute("SelectedIndexChanged")> _
Public Class ComboBox

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    Enum IconComboItemCollectionChangeType
        ItemAdded
        ItemRemoved
        ItemInserted
        CollectionCleared
    End Enum

#Region "Control Properties/Events"

    ''' <summary>
    ''' Pins the control's height to the inner combo box, so resizing in a designer or layout can
    ''' only change the width.
    ''' </summary>
    Private Sub ComboBox_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        Me.Height = cboItems.Height
    End Sub

    ''' <summary>
    ''' Runs when the control first loads, so a DisplayMember or ValueMember assigned earlier
    ''' through the properties below is replaced by these two ComboItem property names.
    ''' </summary>
    Private Sub ComboBox_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        cboItems.DisplayMember = "DataItem"
        cboItems.ValueMember = "DataValue"
    End Sub

    Public Event SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs)
    ''' <summary>
    ''' Forwards the inner event with this control as sender. While SuppressSelectedIndexChanged is
    ''' True the selection still changes, but no event reaches subscribers.
    ''' </summary>
    Private Sub cboItems_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboItems.SelectedIndexChanged
        If Not SuppressSelectedIndexChanged Then
            RaiseEvent SelectedIndexChanged(Me, e)
        End If
    End Sub

    ''' <summary>
    ''' The selection is cleared first, so a miss leaves nothing selected unless SelectFirstItem
    ''' picks index 0 on a non-empty list. Returns the matched item's index, or -1 on a miss.
    ''' Every item must be a Utils.ComboItem or the loop cast throws.
    ''' </summary>
    Public Function FindByValue(ByVal Value As String, Optional ByVal SelectFirstItem As Boolean = False) As Integer
        ' Counts the items passed so far, starting at 0, so it equals the matched item's position
        ' when the loop exits.
        Dim intIndex As Integer

        cboItems.SelectedIndex = -1
        cboItems.SelectedIndex = -1
        For Each objItem As Utils.ComboItem In cboItems.Items
            If objItem.DataValue = Value Then
                cboItems.SelectedIndex = intIndex
                Exit For
            End If
            intIndex += 1
        Next
        ' The result is taken before the fallback below, so with SelectFirstItem a miss returns -1
        ' even though item 0 ends up selected.
        FindByValue = cboItems.SelectedIndex

        If cboItems.SelectedIndex = -1 Then
            If SelectFirstItem Then
                If cboItems.Items.Count > 0 Then
                    cboItems.SelectedIndex = 0
                End If
            End If
        End If
    End Function

    ''' <summary>
    ''' Same as FindByValue but matches the display text DataItem, and a miss always leaves the
    ''' selection cleared and returns -1.
    ''' </summary>
    Public Function FindByText(ByVal Text As String) As Integer
        Dim intIndex As Integer

        cboItems.SelectedIndex = -1
        cboItems.SelectedIndex = -1
        For Each objItem As Utils.ComboItem In cboItems.Items
            If objItem.DataItem = Text Then
                cboItems.SelectedIndex = intIndex
                Exit For
            End If
            intIndex += 1
        Next
        Return cboItems.SelectedIndex
    End Function

    ''' <summary>
    ''' Owner-draw painter, attached only through the DrawMode setter. Each item gets a square icon
    ''' area as wide as ItemHeight, inset 1 pixel, followed by its text starting 3 pixels past the
    ''' icon width. Example: ItemHeight 16 and bounds at Left 0, Width 200 give the icon (1,1,16,16)
    ''' and a text box from x 19 with width 181.
    ''' </summary>
    Private Sub DrawItemHandler(ByVal sender As Object, ByVal e As System.Windows.Forms.DrawItemEventArgs)
        Try
            e.DrawBackground()
            e.DrawFocusRectangle()
            Dim bounds As Rectangle = e.Bounds
            ' Index is -1 when the edit area is drawn with nothing selected; only the background
            ' and focus rectangle are painted then.
            If e.Index > -1 AndAlso e.Index < cboItems.Items.Count Then
                ' An entry that is not a ComboItem makes this cast throw, which lands in the Catch
                ' below.
                Dim item As Utils.ComboItem = CType(cboItems.Items(e.Index), Utils.ComboItem)
                If Not IsNothing(item) Then

                    Dim sf As StringFormat = New StringFormat
                    Dim itemName As String = item.DataItem.ToString
                    Dim rect As RectangleF
                    Dim itemIcon As Icon = item.Icon

                    'create a bounding rectangle for our icon
                    '(we don't want it to get too  close to the border of
                    'the item, so we add 1 pixel all around)
                    Dim iconRect As Rectangle = New Rectangle _
                     (bounds.Left + 1, bounds.Top + 1, _
                      cboItems.ItemHeight, cboItems.ItemHeight)
                    If Not IsNothing(itemIcon) Then
                        'draw the icon
                        e.Graphics.DrawIcon(itemIcon, iconRect)
                    End If
                    'create a bounding rectangle for the text
                    'it starts after our icon (plus 3 pixels)
                    'and goes to the end of the initial bounding rectangle
                    Dim iconSize As Size = iconRect.Size
                    ' The text box is shifted by the icon width whether or not an icon was drawn,
                    ' so text lines up across items with and without icons.
                    rect = New RectangleF(bounds.Left + iconSize.Width + 3,
                        bounds.Top,
                        bounds.Width - iconSize.Width - 3,
                        bounds.Height)

                    ' Centres the text vertically within the item; horizontal alignment stays at
                    ' the StringFormat default of near.
                    sf.LineAlignment = StringAlignment.Center
                    'draw the text
                    Using Brush As New SolidBrush(e.ForeColor)
                        e.Graphics.DrawString(itemName, e.Font, Brush, rect, sf)
                    End Using
                    sf.Dispose()
                End If
            End If
        Catch excError As Exception
            ' Passing no label or text box makes ShowError log the error and then use its message
            ' box or error form path instead of writing into a label.
            Dim txtDummy As TextBox = Nothing
            Dim lblDummy As Label = Nothing
            Utils.ShowError(excError, lblDummy, txtDummy)
        End Try
    End Sub

    ''' <summary>
    ''' Type-ahead: takes the text before the caret plus the typed character and selects the first
    ''' item that matches it exactly or, failing that, starts with it. The untyped remainder is
    ''' highlighted. Example with items Apple and Apricot: text Ap with the caret at 2 and r typed
    ''' gives Apr; there is no exact match, so the prefix match Apricot at index 1 is selected, the
    ''' caret moves to 3 and icot is highlighted.
    ''' </summary>
    Private Sub cboItems_KeyPress(ByVal sender As Object, ByVal e As KeyPressEventArgs) Handles cboItems.KeyPress
        ' Backspace and other control keys keep their default handling.
        If Char.IsControl(e.KeyChar) Then Exit Sub
        With cboItems
            Dim input As String = .Text.Substring(0, .SelectionStart) & e.KeyChar
            Dim Index As Integer = .FindStringExact(input)
            If Index = -1 Then Index = .FindString(input)
            ' With no match the key falls through and is inserted normally.
            If Index = -1 Then Exit Sub
            .SelectedIndex = Index
            .SelectionStart = input.Length
            .SelectionLength = .Text.Length - .SelectionStart
            ' Marks the key handled because the selected item's text already contains the typed
            ' character. Without this it would be inserted again over the highlighted remainder.
            e.Handled = True
        End With
    End Sub

#End Region

#Region "Properties"
    ''' <summary>
    ''' Once a DataSource is assigned, the inner Items collection can no longer be changed with Add
    ''' or Remove, so a bound list and a hand-filled list cannot be mixed.
    ''' </summary>
    <System.ComponentModel.BrowsableAttribute(True) _
       , System.ComponentModel.BindableAttribute(True)> _
    Property DataSource() As Object
        Get
            Return cboItems.DataSource
        End Get
        Set(ByVal value As Object)
            cboItems.DataSource = value
        End Set
    End Property

    <System.ComponentModel.BrowsableAttribute(True)> _
    Property ValueMember() As String
        Get
            Return cboItems.ValueMember
        End Get
        Set(ByVal value As String)
            cboItems.ValueMember = value
        End Set
    End Property

    <System.ComponentModel.BrowsableAttribute(True)> _
    Property DisplayMember() As String
        Get
            Return cboItems.DisplayMember
        End Get
        Set(ByVal value As String)
            cboItems.DisplayMember = value
        End Set
    End Property

    <System.ComponentModel.BrowsableAttribute(False)> _
    Property SelectedValue() As String
        Set(ByVal value As String)
            cboItems.SelectedValue = value
        End Set
        Get
            Return cboItems.SelectedValue
        End Get
    End Property

    <System.ComponentModel.BrowsableAttribute(False)> _
    Property SelectedItem() As Utils.ComboItem
        Set(ByVal value As Utils.ComboItem)
            cboItems.SelectedItem = value
        End Set
        Get
            Return cboItems.SelectedItem
        End Get
    End Property

    <System.ComponentModel.BrowsableAttribute(False)> _
    Property SelectedIndex() As Integer
        Set(ByVal value As Integer)
            cboItems.SelectedIndex = value
        End Set
        Get
            Return cboItems.SelectedIndex
        End Get
    End Property

    <System.ComponentModel.BrowsableAttribute(False)> _
    Property SelectedText() As String
        Set(ByVal value As String)
            cboItems.SelectedText = value
        End Set
        Get
            Return cboItems.SelectedText
        End Get
    End Property

    ''' <summary>
    ''' Returns the inner collection itself, so items added here go straight into the inner box.
    ''' They must be ComboItem objects for FindByValue, FindByText and owner drawing to work.
    ''' </summary>
    <System.ComponentModel.BrowsableAttribute(False)> _
    ReadOnly Property Items() As System.Windows.Forms.ComboBox.ObjectCollection
        Get
            Return cboItems.Items
        End Get
    End Property

    ''' <summary>
    ''' Defaults to False, so events are forwarded until a caller turns them off.
    ''' </summary>
    Private m_SuppressSelectedIndexChanged As Boolean
    <System.ComponentModel.BrowsableAttribute(False)> _
    Public Property SuppressSelectedIndexChanged() As Boolean
        Get
            Return m_SuppressSelectedIndexChanged
        End Get
        Set(ByVal Value As Boolean)
            m_SuppressSelectedIndexChanged = Value
        End Set
    End Property

    ''' <summary>
    ''' Owner-draw modes attach DrawItemHandler and Normal detaches it, so icon drawing runs only in
    ''' the owner-draw modes.
    ''' </summary>
    <System.ComponentModel.BrowsableAttribute(True)> _
    Public Property DrawMode() As System.Windows.Forms.DrawMode
        Set(ByVal Value As System.Windows.Forms.DrawMode)
            cboItems.DrawMode = Value
            Select Case Value
                Case Windows.Forms.DrawMode.OwnerDrawFixed, Windows.Forms.DrawMode.OwnerDrawVariable
                    AddHandler cboItems.DrawItem, AddressOf DrawItemHandler
                Case Else
                    RemoveHandler cboItems.DrawItem, AddressOf DrawItemHandler
            End Select
        End Set
        Get
            Return cboItems.DrawMode
        End Get
    End Property

    <System.ComponentModel.BrowsableAttribute(True)> _
    Public Property DropDownStyle() As System.Windows.Forms.ComboBoxStyle
        Set(ByVal Value As System.Windows.Forms.ComboBoxStyle)
            cboItems.DropDownStyle = Value
        End Set
        Get
            Return cboItems.DropDownStyle
        End Get
    End Property

#End Region

End Class

' ComboItem pairs display text with a value and an optional icon. Its ToString returns the display
' text, which list controls show for an object item. ComboItems keeps ComboItem entries in an
' ArrayList in the order they were added, and Add always leaves Icon as Nothing. For Each over
' ComboItems goes through Enumerator, which walks that same list by index.
Imports System.Windows.Forms
Imports System.Drawing


Namespace Utils
    Public Class ComboItem
        Public DataItem As String
        Public DataValue As String
        Public Icon As Icon
        Public Sub New()

        End Sub
        Sub New(ByVal DataItem As String, ByVal DataValue As String, Optional ByVal Icon As Icon = Nothing)
            Me.DataItem = DataItem
            Me.DataValue = DataValue
            Me.Icon = Icon
        End Sub

        ''' <summary>
        ''' This returns Nothing for an item made with the parameterless constructor, since DataItem
        ''' is never set there.
        ''' </summary>
        Public Overrides Function ToString() As String
            Return DataItem
        End Function
    End Class
End Namespace

Namespace Utils
    Public Class ComboItems
        Implements System.Collections.IEnumerable
        ''' <summary>
        ''' Items is public, so callers can put any object in it directly; enumeration then yields
        ''' those objects as they are.
        ''' </summary>
        Public Items As New ArrayList

        Public Sub New()
            MyBase.New()
        End Sub

        ''#################################################################################################################
        ''								P	U	B	L	I	C	
        ''			P	U	B	L	I	C					F	U	N	C	T	I	O	N	S																
        ''#################################################################################################################
        Public Sub Add(ByVal DataItem As String, ByVal DataValue As String)
            Items.Add(New ComboItem(DataItem, DataValue))
        End Sub

        ''' <summary>
        ''' With no declared type, Count returns Object holding the Integer count.
        ''' </summary>
        Public ReadOnly Property Count()
            Get
                Return Items.Count
            End Get
        End Property
        ''' <summary>
        ''' For Each over ComboItems yields the ComboItem objects in the order they were added.
        ''' </summary>
        Function GetEnumerator() As System.Collections.IEnumerator _
        Implements System.Collections.IEnumerable.GetEnumerator
            ' The enumerator receives the live list, not a copy, and it does not watch for
            ' changes, so items added during a For Each are reached and Count is rechecked on each
            ' step.
            Return New Enumerator(Items)
        End Function
    End Class
    Class Enumerator
        Implements System.Collections.IEnumerator
        Private m_Items As New ArrayList
        Private m_Position As Integer = -1

        Public Sub New(ByVal inItems As ArrayList)
            ' The ArrayList from the field initializer is replaced here by the caller's list.
            m_Items = inItems
        End Sub
        ''' <summary>
        ''' Implements System.Collections.IEnumerator.Current
        ''' </summary>
        '''=======================================================
        ''' Service      : Current - IEnumerator
        ''' Service Item : Property
        '''========================================================
        Public ReadOnly Property Current() As Object Implements System.Collections.IEnumerator.Current
            Get
                ' Before the first MoveNext, or after Reset, the position is -1, so reading
                ' Current throws ArgumentOutOfRangeException from the ArrayList indexer.
                Return m_Items(m_Position)
            End Get
        End Property
        '''=======================================================
        ''' Service      : MoveNext - IEnumerator
        ''' Service Item : Public Method
        '''========================================================
        Public Function MoveNext() As Boolean Implements System.Collections.IEnumerator.MoveNext
            ' With two items, successive calls move to 0 (True), 1 (True) and 2 (False); later
            ' calls keep increasing the position and keep returning False.
            m_Position += 1
            Return (m_Position < m_Items.Count)
        End Function
        Public Sub Reset() Implements System.Collections.IEnumerator.Reset
            m_Position = -1
        End Sub
    End Class
End Namespace

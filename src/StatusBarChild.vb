''' <summary>How a control hosted in a status bar panel fills the panel's height.</summary>
Public Enum AlignVertical
    Stretch
End Enum

''' <summary>
''' Hosts a control over one panel of a status bar and keeps it there when the bar is resized.
''' </summary>
Public Class StatusBarChild
    Private ReadOnly m_Child As Control
    Private ReadOnly m_StatusBar As StatusBar
    Private ReadOnly m_Panel As Integer
    Private ReadOnly m_Align As AlignVertical

    Public Sub New(ByVal Child As Control, ByVal StatusBar As StatusBar, ByVal Panel As Integer, ByVal Align As AlignVertical)
        m_Child = Child
        m_StatusBar = StatusBar
        m_Panel = Panel
        m_Align = Align
        m_Child.Parent = m_StatusBar
        AddHandler m_StatusBar.Resize, AddressOf Reposition
        AddHandler m_StatusBar.Layout, AddressOf Reposition
        Reposition(Nothing, Nothing)
    End Sub

    Private Sub Reposition(ByVal sender As Object, ByVal e As EventArgs)
        Dim Left As Integer = 0
        For i As Integer = 0 To m_Panel - 1
            Left += m_StatusBar.Panels(i).Width
        Next
        m_Child.SetBounds(Left + 2, 2, m_StatusBar.Panels(m_Panel).Width - 4, m_StatusBar.Height - 4)
    End Sub
End Class

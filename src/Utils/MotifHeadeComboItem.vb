Imports System.Windows.Forms
Imports System.Drawing

Namespace Utils
    ''' <summary>
    ''' Combo box entry that pairs a description with a numeric header ID.
    ''' </summary>
    Public Class MotifHeadeComboItem
        Inherits ComboItem

        Public Sub New(ByVal Description As String, ByVal HeaderID As Integer, Optional ByVal Icon As Icon = Nothing)
            ' Shows for example "Alpha [12]", while DataValue holds only "12".
            MyBase.DataItem = Description & " [" & CType(HeaderID, String) & "]"
            ' The ID is kept as a string, so reading it back as a number needs a conversion.
            MyBase.DataValue = CType(HeaderID, String)
            ' When no icon is passed, Nothing is stored unchanged.
            MyBase.Icon = Icon
        End Sub
        
    End Class
End Namespace

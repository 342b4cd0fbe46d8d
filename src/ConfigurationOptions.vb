Imports System.IO

''' <summary>
''' Name=value options kept in a text file beside the program. Initialize loads the file, GetOption
''' and SetOption read and change the loaded values, and Store writes them back.
''' </summary>
Public Class ConfigurationOptions
    Private Shared m_FileName As String
    Private Shared m_Options As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)

    Public Shared Sub Initialize(ByVal FileName As String)
        m_FileName = System.IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, FileName)
        m_Options.Clear()
        If Not File.Exists(m_FileName) Then Return
        For Each Line As String In File.ReadAllLines(m_FileName)
            Dim i As Integer = Line.IndexOf("="c)
            If i > 0 Then m_Options(Line.Substring(0, i)) = Line.Substring(i + 1)
        Next
    End Sub

    ''' <summary>The option's value, or "" when it isn't set.</summary>
    Public Shared Function GetOption(ByVal Name As String) As String
        Dim Value As String = ""
        m_Options.TryGetValue(Name, Value)
        Return Value
    End Function

    Public Shared Sub SetOption(ByVal Name As String, ByVal Value As String)
        m_Options(Name) = IIf(Value Is Nothing, "", Value)
    End Sub

    Public Shared Sub Store()
        Dim Lines As New List(Of String)
        For Each Pair As KeyValuePair(Of String, String) In m_Options
            Lines.Add(Pair.Key & "=" & Pair.Value)
        Next
        File.WriteAllLines(m_FileName, Lines.ToArray())
    End Sub
End Class

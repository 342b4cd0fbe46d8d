' Stand-in for SQL Server: turns the T-SQL that MotifScore sends into PostgreSQL statements.
' Only what the program sends is translated: WITH (NOLOCK) hints, ISNULL, SET IDENTITY_INSERT,
' statements run together in one batch, bracketed names, N'' literals and CREATE DATABASE ... ON
' ... LOG ON ....
Imports System.Text.RegularExpressions

Public Module TSql

    Private ReadOnly NoLock As New Regex("\bwith\s*\(\s*nolock\s*\)", RegexOptions.IgnoreCase)
    Private ReadOnly IsNull As New Regex("\bisnull\s*\(", RegexOptions.IgnoreCase)
    Private ReadOnly IdentityInsert As New Regex("^\s*set\s+identity_insert\s+\S+\s+(on|off)\s*$", RegexOptions.IgnoreCase)
    Private ReadOnly CreateDatabase As New Regex("^\s*create\s+database\s+(\w+)\b.*$", RegexOptions.IgnoreCase Or RegexOptions.Singleline)
    Private ReadOnly StatementStart As New Regex("^(insert|update|delete)\b", RegexOptions.IgnoreCase)

    ''' <summary>The PostgreSQL statements of one T-SQL batch, in order.</summary>
    Public Function Translate(ByVal Batch As String) As List(Of String)
        Dim Statements As New List(Of String)
        For Each Part As String In Split(Batch)
            Dim s As String = NoLock.Replace(Part, "")
            s = IsNull.Replace(s, "COALESCE(")
            ' In SQL Server this switch lets later INSERTs give explicit identity values; here it
            ' is dropped, so nothing is switched on or off.
            If IdentityInsert.IsMatch(s) Then Continue For
            Dim m As Match = CreateDatabase.Match(s)
            ' What follows the name, such as the ON and LOG ON file clauses, is discarded and the
            ' name is lowercased and quoted, so no file placement or sizes are applied.
            If m.Success Then s = "CREATE DATABASE """ & m.Groups(1).Value.ToLowerInvariant() & """"
            If s.Trim() <> "" Then Statements.Add(s.Trim())
        Next
        Return Statements
    End Function

    ''' <summary>
    ''' Splits a batch at semicolons and where INSERT, UPDATE or DELETE starts a new statement,
    ''' outside strings and parentheses; brackets around names and the N of N'' literals go.
    ''' </summary>
    Private Function Split(ByVal Batch As String) As List(Of String)
        Dim Parts As New List(Of String)
        Dim Current As New StringBuilder
        Dim Depth As Integer = 0
        Dim i As Integer = 0
        While i < Batch.Length
            Dim c As Char = Batch(i)
            If c = "'"c Then
                Dim j As Integer = i + 1
                While j < Batch.Length
                    If Batch(j) = "'"c Then
                        If j + 1 < Batch.Length AndAlso Batch(j + 1) = "'"c Then
                            j += 2
                            Continue While
                        End If
                        Exit While
                    End If
                    j += 1
                End While
                Current.Append(Batch, i, Math.Min(j, Batch.Length - 1) - i + 1)
                i = j + 1
                Continue While
            End If
            If c = "$"c Then
                Dim Tag As Match = Regex.Match(Batch.Substring(i), "^\$\w*\$")
                If Tag.Success Then
                    Dim j As Integer = Batch.IndexOf(Tag.Value, i + Tag.Length)
                    j = IIf(j < 0, Batch.Length, j + Tag.Length)
                    Current.Append(Batch, i, j - i)
                    i = j
                    Continue While
                End If
            End If
            If c = "-"c AndAlso i + 1 < Batch.Length AndAlso Batch(i + 1) = "-"c Then
                Dim j As Integer = Batch.IndexOf(vbLf, i)
                If j < 0 Then j = Batch.Length
                Current.Append(Batch, i, j - i)
                i = j
                Continue While
            End If
            If (c = "N"c OrElse c = "n"c) AndAlso i + 1 < Batch.Length AndAlso Batch(i + 1) = "'"c AndAlso _
                (i = 0 OrElse Not Char.IsLetterOrDigit(Batch(i - 1))) Then
                i += 1
                Continue While
            End If
            If c = "["c Then
                Dim j As Integer = Batch.IndexOf("]"c, i)
                If j > i Then
                    Current.Append(Batch, i + 1, j - i - 1)
                    i = j + 1
                    Continue While
                End If
            End If
            If c = "("c Then Depth += 1
            If c = ")"c Then Depth -= 1
            If c = ";"c AndAlso Depth = 0 Then
                Parts.Add(Current.ToString())
                Current.Clear()
                i += 1
                Continue While
            End If
            If Depth = 0 AndAlso Char.IsLetter(c) AndAlso (i = 0 OrElse Not (Char.IsLetterOrDigit(Batch(i - 1)) OrElse Batch(i - 1) = "_"c)) _
                AndAlso Current.ToString().Trim() <> "" AndAlso StatementStart.IsMatch(Batch.Substring(i)) _
                AndAlso Not Regex.IsMatch(Current.ToString(), "\b(on|for|of|or)\s*$", RegexOptions.IgnoreCase) Then
                Parts.Add(Current.ToString())
                Current.Clear()
            End If
            Current.Append(c)
            i += 1
        End While
        Parts.Add(Current.ToString())
        Return Parts
    End Function

    ''' <summary>Splits an osql script into its batches, which end at GO lines.</summary>
    Public Function Batches(ByVal Script As String) As List(Of String)
        Dim Result As New List(Of String)
        Dim Current As New StringBuilder
        For Each Line As String In Script.Replace(vbCr, "").Split(CChar(vbLf))
            ' Only a line holding GO alone ends a batch; a GO with a repeat count, which sqlcmd
            ' accepts, stays in the batch as text.
            If Line.Trim().ToUpperInvariant() = "GO" Then
                If Current.ToString().Trim() <> "" Then Result.Add(Current.ToString())
                Current.Clear()
            Else
                Current.AppendLine(Line)
            End If
        Next
        If Current.ToString().Trim() <> "" Then Result.Add(Current.ToString())
        Return Result
    End Function

End Module

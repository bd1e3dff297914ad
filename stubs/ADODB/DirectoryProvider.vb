' Stand-in for the directory's "adsDSOobject" provider. Entries come from the plain data file
' named by the environment variable ADODB_DIRECTORY_FILE: "attribute: value" lines, an attribute
' repeated for each of its values, entries parted by blank lines, "#" lines ignored.
Imports System.IO
Imports System.Text.RegularExpressions

''' <summary>
''' Parses the WHERE text into tokens, keeps each file entry that EvalOr accepts and gives it a row.
''' Unlike the real provider, which searches under the FROM path and returns a many-valued attribute
''' as an array, this stub ignores the path and gives each selected attribute only its first value.
''' </summary>
Friend Module DirectoryProvider
    ''' <summary>
    ''' SELECT a, b FROM 'root' [WHERE conditions] [ORDER BY attribute]. A condition is
    ''' attribute='value' (attribute='*' for present), joined by AND and OR with parentheses; names
    ''' and values are compared ignoring case, and a many-valued attribute matches on any value.
    ''' </summary>
    Friend Function Query(ByVal sql As String) As List(Of Fields)
        Dim m As Match = Regex.Match(sql, "^\s*SELECT\s+(.+?)\s+FROM\s+'[^']*'(?:\s+WHERE\s+(.+?))?(?:\s+ORDER\s+BY\s+(\S+))?\s*$", RegexOptions.IgnoreCase Or RegexOptions.Singleline)
        If Not m.Success Then Throw New ArgumentException("Unsupported directory query: " & sql)
        Dim tokens As New List(Of String)
        For Each t As Match In Regex.Matches(m.Groups(2).Value, "[()=]|'(?:[^']|'')*'|[^\s()=']+")
            tokens.Add(t.Value)
        Next
        Dim hits As New List(Of Dictionary(Of String, List(Of String)))
        For Each entry As Dictionary(Of String, List(Of String)) In ReadEntries()
            If tokens.Count = 0 OrElse EvalOr(tokens, 0, entry) Then hits.Add(entry)
        Next
        If m.Groups(3).Success Then
            hits = hits.OrderBy(Function(e) Convert.ToString(FirstValue(e, m.Groups(3).Value)), StringComparer.OrdinalIgnoreCase).ToList()
        End If
        Dim rows As New List(Of Fields)
        For Each entry As Dictionary(Of String, List(Of String)) In hits
            Dim row As New Fields
            For Each column As String In m.Groups(1).Value.Split(","c)
                row(column.Trim()).Value = FirstValue(entry, column.Trim())
            Next
            rows.Add(row)
        Next
        Return rows
    End Function

    Private Function FirstValue(ByVal entry As Dictionary(Of String, List(Of String)), ByVal name As String) As Object
        If entry.ContainsKey(name) Then Return entry(name)(0)
        Return DBNull.Value
    End Function

    Private Function ReadEntries() As List(Of Dictionary(Of String, List(Of String)))
        Dim file As String = Environment.GetEnvironmentVariable("ADODB_DIRECTORY_FILE")
        If String.IsNullOrEmpty(file) Then Throw New InvalidOperationException("ADODB_DIRECTORY_FILE names no directory data file.")
        Dim entries As New List(Of Dictionary(Of String, List(Of String)))
        Dim entry As Dictionary(Of String, List(Of String)) = Nothing
        For Each line As String In IO.File.ReadAllLines(file)
            Dim p As Integer = line.IndexOf(":"c)
            If line.Trim() = "" Then
                entry = Nothing
            ElseIf Not line.StartsWith("#") AndAlso p > 0 Then
                If entry Is Nothing Then
                    entry = New Dictionary(Of String, List(Of String))(StringComparer.OrdinalIgnoreCase)
                    entries.Add(entry)
                End If
                Dim name As String = line.Substring(0, p).Trim()
                If Not entry.ContainsKey(name) Then entry(name) = New List(Of String)
                entry(name).Add(line.Substring(p + 1).Trim())
            End If
        Next
        Return entries
    End Function

    Private Function EvalOr(ByVal t As List(Of String), ByRef i As Integer, ByVal entry As Dictionary(Of String, List(Of String))) As Boolean
        Dim result As Boolean = EvalAnd(t, i, entry)
        Do While i < t.Count AndAlso String.Equals(t(i), "OR", StringComparison.OrdinalIgnoreCase)
            i += 1
            result = EvalAnd(t, i, entry) Or result
        Loop
        Return result
    End Function

    Private Function EvalAnd(ByVal t As List(Of String), ByRef i As Integer, ByVal entry As Dictionary(Of String, List(Of String))) As Boolean
        Dim result As Boolean = EvalTerm(t, i, entry)
        Do While i < t.Count AndAlso String.Equals(t(i), "AND", StringComparison.OrdinalIgnoreCase)
            i += 1
            result = EvalTerm(t, i, entry) And result
        Loop
        Return result
    End Function

    Private Function EvalTerm(ByVal t As List(Of String), ByRef i As Integer, ByVal entry As Dictionary(Of String, List(Of String))) As Boolean
        If t(i) = "(" Then
            i += 1
            Dim inner As Boolean = EvalOr(t, i, entry)
            i += 1 ' the closing parenthesis
            Return inner
        End If
        If i + 2 >= t.Count OrElse t(i + 1) <> "=" OrElse Not t(i + 2).StartsWith("'") Then
            Throw New ArgumentException("Unsupported directory condition at """ & t(i) & """")
        End If
        Dim name As String = t(i)
        Dim value As String = t(i + 2).Substring(1, t(i + 2).Length - 2).Replace("''", "'")
        i += 3
        If Not entry.ContainsKey(name) Then Return False
        ' Only a lone '*' is a wildcard here; the real provider also matches a value like 'ab*' by
        ' prefix.
        Return value = "*" OrElse entry(name).Exists(Function(v) String.Equals(v, value, StringComparison.OrdinalIgnoreCase))
    End Function
End Module

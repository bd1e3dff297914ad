' Stand-in for the mail store's "ExOLEDB.DataSource" provider and ADO's Record. The store is a
' folder tree under the folder named by the environment variable ADODB_STORE_ROOT: a URL maps to
' that root plus the URL's path, folders are directories and items are files holding one
' "property=value" line per property.
Imports System.IO
Imports System.Text.RegularExpressions

Public Class Record
    Private mUrl As String
    Private mPath As String
    Private mConnection As Connection

    Public ReadOnly Property Fields() As New Fields(Me)
    Public ReadOnly Property State() As ObjectStateEnum = ObjectStateEnum.adStateClosed

    ''' <summary>The URL of the folder holding the item, without a trailing "/".</summary>
    Public ReadOnly Property ParentURL() As String
        Get
            Return mUrl.Substring(0, mUrl.LastIndexOf("/"c))
        End Get
    End Property

    ''' <summary>
    ''' A missing URL fails unless a create option is given; adCreateOverwrite replaces an item. A
    ''' mailbox folder's urn:schemas:httpmail:inbox is the URL of its Inbox child folder.
    ''' </summary>
    Public Sub Open(ByVal Source As Object, ByVal ActiveConnection As Object, Optional ByVal Mode As ConnectModeEnum = ConnectModeEnum.adModeUnknown, _
                    Optional ByVal CreateOptions As RecordCreateOptionsEnum = RecordCreateOptionsEnum.adFailIfNotExists, _
                    Optional ByVal Options As RecordOpenOptionsEnum = RecordOpenOptionsEnum.adOpenRecordUnspecified, _
                    Optional ByVal UserName As String = "", Optional ByVal Password As String = "")
        Dim create As Boolean = CreateOptions <> RecordCreateOptionsEnum.adFailIfNotExists
        mUrl = CStr(Source).TrimEnd("/"c)
        mPath = StoreProvider.MapUrl(mUrl)
        mConnection = CType(ActiveConnection, Connection)
        _Fields = New Fields(Me)
        If Directory.Exists(mPath) Then
            If Directory.Exists(Path.Combine(mPath, "Inbox")) Then Fields("urn:schemas:httpmail:inbox").Value = mUrl & "/Inbox"
        ElseIf File.Exists(mPath) AndAlso Not (create AndAlso (CreateOptions And RecordCreateOptionsEnum.adCreateOverwrite) <> 0) Then
            StoreProvider.ReadItem(mPath, Fields)
        ElseIf create Then
            mConnection.Writing(mPath)
            File.WriteAllText(mPath, "")
        Else
            Throw New FileNotFoundException("The object " & mUrl & " was not found.")
        End If
        _State = ObjectStateEnum.adStateOpen
    End Sub

    ''' <summary>Deletes the URL given, or this record's own item when none is given.</summary>
    Public Sub DeleteRecord(Optional ByVal Source As String = "", Optional ByVal Async As Boolean = False)
        Dim target As String = If(Source = "", mPath, StoreProvider.MapUrl(Source))
        If Directory.Exists(target) Then
            Directory.Delete(target, True)
        ElseIf File.Exists(target) Then
            File.Delete(target)
        Else
            Throw New FileNotFoundException("The object " & If(Source = "", mUrl, Source) & " was not found.")
        End If
    End Sub

    Public Sub Close()
        _State = ObjectStateEnum.adStateClosed
    End Sub

    Friend Sub Save()
        mConnection.Writing(mPath)
        File.WriteAllLines(mPath, From f In Fields.List Where Not IsDBNull(f.Value) Select f.Name & "=" & Convert.ToString(f.Value))
    End Sub
End Class

Friend Module StoreProvider
    Friend Function MapUrl(ByVal url As String) As String
        Dim root As String = Environment.GetEnvironmentVariable("ADODB_STORE_ROOT")
        If String.IsNullOrEmpty(root) Then Throw New InvalidOperationException("ADODB_STORE_ROOT names no mail store folder.")
        Dim urlPath As String = Regex.Replace(url, "^[a-z]+://[^/]*", "", RegexOptions.IgnoreCase).Trim("/"c)
        Return Path.Combine(root, urlPath.Replace("/"c, Path.DirectorySeparatorChar))
    End Function

    Friend Sub ReadItem(ByVal itemPath As String, ByVal fields As Fields)
        For Each line As String In File.ReadAllLines(itemPath)
            Dim p As Integer = line.IndexOf("="c)
            If p > 0 Then fields(line.Substring(0, p)).Value = line.Substring(p + 1)
        Next
    End Sub

    ''' <summary>
    ''' select "DAV:displayname" from scope ('shallow traversal of "URL"') WHERE "prop" = value AND ...:
    ''' the direct children of the folder whose properties equal the values, ignoring case.
    ''' </summary>
    Friend Function Query(ByVal sql As String) As List(Of Fields)
        Dim m As Match = Regex.Match(sql, "shallow traversal of ""([^""]+)""'\s*\)\s*(?:WHERE\s+(.*))?$", RegexOptions.IgnoreCase Or RegexOptions.Singleline)
        If Not m.Success Then Throw New ArgumentException("Unsupported store query: " & sql)
        Dim conditions As MatchCollection = Regex.Matches(m.Groups(2).Value, """([^""]+)""\s*=\s*('(?:[^']|'')*'|[^\s']+)")
        Dim rows As New List(Of Fields)
        For Each child As String In Directory.GetFileSystemEntries(MapUrl(m.Groups(1).Value))
            Dim props As New Fields
            If File.Exists(child) Then ReadItem(child, props)
            props("DAV:displayname").Value = Path.GetFileName(child)
            props("DAV:isfolder").Value = Directory.Exists(child)
            Dim matched As Boolean = True
            For Each c As Match In conditions
                Dim value As String = c.Groups(2).Value
                If value.StartsWith("'") Then value = value.Substring(1, value.Length - 2).Replace("''", "'")
                matched = matched AndAlso String.Equals(Convert.ToString(props(c.Groups(1).Value).Value), value, StringComparison.OrdinalIgnoreCase)
            Next
            If matched Then
                Dim row As New Fields
                row("DAV:displayname").Value = Path.GetFileName(child)
                rows.Add(row)
            End If
        Next
        Return rows
    End Function
End Module

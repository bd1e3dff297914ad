' Stand-in for Microsoft ADO (ADODB), a Windows COM library that can't be had here: the objects
' and enums the setup program and the sink call, with two providers that work on data of this
' machine, "adsDSOobject" (DirectoryProvider.vb) and "ExOLEDB.DataSource" (StoreProvider.vb).

Public Enum ObjectStateEnum
    adStateClosed = 0
    adStateOpen = 1
End Enum

Public Enum ConnectModeEnum
    adModeUnknown = 0
    adModeReadWrite = 3
End Enum

Public Enum RecordCreateOptionsEnum
    adFailIfNotExists = -1
    adCreateNonCollection = 0
    adCreateOverwrite = &H4000000
End Enum

Public Enum RecordOpenOptionsEnum
    adOpenRecordUnspecified = -1
    adDelayFetchFields = &H8000
End Enum

Public Class Connection
    Public Property Provider() As String = ""
    Public Property ConnectionString() As String = ""
    Public ReadOnly Property State() As ObjectStateEnum = ObjectStateEnum.adStateClosed

    Public Sub Open(Optional ByVal ConnectionString As String = "")
        If ConnectionString <> "" Then Me.ConnectionString = ConnectionString
        _State = ObjectStateEnum.adStateOpen
    End Sub

    Public Sub Close()
        _State = ObjectStateEnum.adStateClosed
    End Sub

    ' In a transaction, each item file written through this connection with its content before it
    ' (Nothing where there was none); Nothing outside a transaction.
    Private mUndo As Dictionary(Of String, String)

    ''' <summary>The store writes each change at once; a transaction keeps what it replaces, for RollbackTrans.</summary>
    Public Function BeginTrans() As Integer
        mUndo = New Dictionary(Of String, String)
        Return 1
    End Function

    Public Sub CommitTrans()
        mUndo = Nothing
    End Sub

    ''' <summary>Puts back each item file written since BeginTrans.</summary>
    Public Sub RollbackTrans()
        For Each written As KeyValuePair(Of String, String) In mUndo
            If written.Value Is Nothing Then IO.File.Delete(written.Key) Else IO.File.WriteAllText(written.Key, written.Value)
        Next
        mUndo = Nothing
    End Sub

    ''' <summary>Called before an item file is written: in a transaction, keeps its content first.</summary>
    Friend Sub Writing(ByVal itemPath As String)
        If mUndo IsNot Nothing AndAlso Not mUndo.ContainsKey(itemPath) Then
            mUndo(itemPath) = If(IO.File.Exists(itemPath), IO.File.ReadAllText(itemPath), Nothing)
        End If
    End Sub

    Friend Function Query(ByVal sql As String) As List(Of Fields)
        If String.Equals(Provider, "adsDSOobject", StringComparison.OrdinalIgnoreCase) Then Return DirectoryProvider.Query(sql)
        If String.Equals(Provider, "ExOLEDB.DataSource", StringComparison.OrdinalIgnoreCase) Then Return StoreProvider.Query(sql)
        Throw New NotSupportedException("Provider """ & Provider & """ is not available.")
    End Function
End Class

Public Class [Property]
    Public Property Value() As Object
End Class

Public Class Properties
    Private ReadOnly mItems As New Dictionary(Of String, [Property])(StringComparer.OrdinalIgnoreCase)

    Default Public ReadOnly Property Item(ByVal Name As String) As [Property]
        Get
            If Not mItems.ContainsKey(Name) Then mItems(Name) = New [Property]
            Return mItems(Name)
        End Get
    End Property
End Class

Public Class Command
    Public Property ActiveConnection() As Connection
    Public Property CommandText() As String = ""
    Public ReadOnly Property Properties() As New Properties

    Public Function Execute() As Recordset
        Dim rs As New Recordset
        rs.Open(CommandText, ActiveConnection)
        Return rs
    End Function
End Class

Public Class Field
    Public ReadOnly Property Name() As String
    Public Property Value() As Object = DBNull.Value

    Friend Sub New(ByVal name As String)
        _Name = name
    End Sub
End Class

''' <summary>
''' Fields matched by name ignoring case. A name not yet there reads as DBNull and is added, so a
''' value can be set on it.
''' </summary>
Public Class Fields
    Friend ReadOnly List As New List(Of Field)
    Private ReadOnly mOwner As Record

    Friend Sub New(Optional ByVal owner As Record = Nothing)
        mOwner = owner
    End Sub

    Default Public ReadOnly Property Item(ByVal Name As String) As Field
        Get
            Dim f As Field = List.Find(Function(x) String.Equals(x.Name, Name, StringComparison.OrdinalIgnoreCase))
            If f Is Nothing Then
                f = New Field(Name)
                List.Add(f)
            End If
            Return f
        End Get
    End Property

    Public ReadOnly Property Count() As Integer
        Get
            Return List.Count
        End Get
    End Property

    ''' <summary>Writes the values of a store record back to its item.</summary>
    Public Sub Update()
        mOwner.Save()
    End Sub
End Class

Public Class Recordset
    Private mRows As New List(Of Fields)
    Private mPosition As Integer

    Public ReadOnly Property State() As ObjectStateEnum = ObjectStateEnum.adStateClosed

    Public Sub Open(ByVal Source As Object, ByVal ActiveConnection As Object)
        mRows = CType(ActiveConnection, Connection).Query(CStr(Source))
        mPosition = 0
        _State = ObjectStateEnum.adStateOpen
    End Sub

    Public ReadOnly Property EOF() As Boolean
        Get
            Return mPosition >= mRows.Count
        End Get
    End Property

    Public ReadOnly Property RecordCount() As Integer
        Get
            Return mRows.Count
        End Get
    End Property

    Public ReadOnly Property Fields() As Fields
        Get
            Return mRows(mPosition)
        End Get
    End Property

    Public Sub MoveNext()
        mPosition += 1
    End Sub

    Public Sub Close()
        _State = ObjectStateEnum.adStateClosed
    End Sub
End Class

' Installs and manages a store event sink for mailboxes homed on this server, and keeps the form's
' lists in step with what the Exchange store actually holds. Form1_Load resolves the machine and
' domain names, cluster membership, the global catalog search root and two base mailbox URLs. The
' first Activated event then sets the install buttons, reloads the rules list and fills ListView1
' with system mailboxes and ListView3 with user mailboxes, each row checked when a hidden
' ChangeMessageClass.reg item already exists. Check changes turn rows red as pending work, and
' subRegisterSW or subRegister later create or delete the item for each red row and turn it black
' when done. blnInteractive is cleared around every programmatic check change so the ItemCheck
' handlers react only to the user, and errors collect newest-first in txtErr, which Command3 hides
' again.
Imports System.IO
Imports ADODB
Imports System.DirectoryServices

Public Class InstAllForm
    ''' <summary>
    ''' Each sorter is bound to its list in the constructor and primed to column 0 after every fill
    ''' in GetUsersWithMailboxes.
    ''' </summary>
    Private lvwColumnSorter1 As New ListViewColumnSorter
    Private lvwColumnSorter3 As New ListViewColumnSorter
    Private intLastSelectedItemIndex1 As Integer = -1
    Private intLastSelectedItemIndex3 As Integer = -1
    ''' <summary>
    ''' ADSI OLE DB connection, opened once in Form1_Load and shared by the directory queries in
    ''' GetUsersWithMailboxes and GetClusterName.
    ''' </summary>
    Public cnn As New ADODB.Connection
    ''' <summary>
    ''' ExOLEDB connection whose provider is set at load; CheckItemExists opens it with a mailbox
    ''' URL and closes it again on every call, so it is never left open between calls.
    ''' </summary>
    Public cnn1 As New ADODB.Connection
    ''' <summary>
    ''' Set by a -b or /b command line; the first activation then loads the lists and closes the
    ''' form.
    ''' </summary>
    Public blnBatchMode As Boolean
    ''' <summary>
    ''' https base that ends in /mbx, built from the FQDN and the domain DNS name; a mailbox URL is
    ''' this plus "/" and an alias, local part or display name.
    ''' </summary>
    Public FolderURL As String
    ''' <summary>
    ''' http base ending in /exchange, tried after FolderURL fails in each lookup or registration
    ''' chain.
    ''' </summary>
    Public FolderURL1 As String
    Public FolderPath As String
    Public ComputerName As String
    Public ShortComputerName As String
    Public msg As String
    Public strSearchRoot As String
    ''' <summary>
    ''' Makes the Activated handler run its setup once, even though the form is activated again
    ''' after every dialog or message box.
    ''' </summary>
    Public blnNotFirstTime As Boolean
    ''' <summary>
    ''' True when the cluster service reports at least one node; it widens the home server match in
    ''' GetUsersWithMailboxes to ClusterName.
    ''' </summary>
    Public blnIsClusterNode As Boolean
    ''' <summary>
    ''' Compared with each mailbox's home server name; Form1_Load sets it to "" and only
    ''' GetClusterName fills it.
    ''' </summary>
    Public ClusterName As String
    Public DomainDNSName As String
    ''' <summary>
    ''' False while code itself fills or toggles the check boxes; the ItemCheck and ItemChecked
    ''' handlers act only when it is True.
    ''' </summary>
    Private blnInteractive As Boolean
    ' The ItemCheck handlers' choice, applied again by ListView_ItemChecked.
    Private mItemCheck As ItemCheckEventArgs

    ''' <summary>
    ''' Property names and values written onto the registration item by CreateRegistrationItem; the
    ''' content class marks the item as an event registration.
    ''' </summary>
    Private Const PROP_CONTENTCLASS As String = "urn:content-class:storeeventreg"
    Private Const PROP_EVENTMETHOD As String = "http://schemas.microsoft.com/exchange/events/EventMethod"
    Private Const PROP_SINKCLASS As String = "http://schemas.microsoft.com/exchange/events/SinkClass"
    Private Const PROP_PRIORITY As String = "http://schemas.microsoft.com/exchange/events/priority"
    Private Const PROP_MATCHSCOPE As String = "http://schemas.microsoft.com/exchange/events/MatchScope"
    Private Const PROP_CRITERIA As String = "http://schemas.microsoft.com/exchange/events/criteria"
    Private Const PROP_ENABLED As String = "http://schemas.microsoft.com/exchange/events/enabled"


    ''' <summary>
    ''' The sorters can only be attached after InitializeComponent has created ListView1 and
    ''' ListView3.
    ''' </summary>
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()
        'Create an instance of a ListView column sorter and assign  
        'it to the ListView controls.
        lvwColumnSorter1 = New ListViewColumnSorter()
        Me.ListView1.ListViewItemSorter = lvwColumnSorter1
        lvwColumnSorter3 = New ListViewColumnSorter()
        Me.ListView3.ListViewItemSorter = lvwColumnSorter3
        ' Add any initialization after the InitializeComponent() call.

    End Sub

    ''' <summary>
    ''' Resolves the names and connections that every later lookup depends on; the lists themselves
    ''' are filled on the first activation, not here.
    ''' </summary>
    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Dim objAD As New ActiveDs.ADSystemInfo
        Dim objWin As New ActiveDs.WinNTSystemInfo
        Dim lClusterNodesCount As Integer

        Dim objCluster As Object = New Object()
        Dim objNodes As Object = New Object()

        ' Any failing statement is skipped, so a missing cluster service or unreachable global
        ' catalog leaves the related fields at their defaults instead of stopping the load.
        On Error Resume Next

        ' Showing and repainting first lets the form appear before the slow directory calls below.
        Me.Show()
        Me.StatusStrip1.Update()

        blnBatchMode = False
        ' Command returns the raw argument text; it must be longer than one character, and
        ' StartsWith is case-sensitive, so "-B" does not turn batch mode on.
        If Interaction.Command().Length > 1 Then
            If Interaction.Command().StartsWith("-b") Or Interaction.Command().StartsWith("/b") Then
                blnBatchMode = True
            End If
        End If

        Me.Text = "ChangeMessageClass setup (DEMO)"
        If blnBatchMode Then
            Me.Text += " - batch mode"
        End If

        ' ComputerName becomes the FQDN, short name plus "." plus the domain DNS name; it is the
        ' host part of both base URLs.
        ShortComputerName = objWin.ComputerName
        DomainDNSName = objAD.DomainDNSName
        ComputerName = ShortComputerName & "." & DomainDNSName

        blnIsClusterNode = False
        ' When the cluster class cannot be created the error is skipped and objCluster keeps its
        ' placeholder Object, so the late-bound Nodes and Count calls also fail silently, the
        ' count stays 0 and blnIsClusterNode stays False.
        objCluster = CreateObject("MSCluster.Cluster")
        If objCluster IsNot Nothing Then
            lClusterNodesCount = 0
            objNodes = objCluster.Nodes
            If Not (objNodes Is Nothing) Then
                lClusterNodesCount = objNodes.Count
            End If
            blnIsClusterNode = (lClusterNodesCount > 0)
            objCluster = Nothing
        End If
        ClusterName = ""


        ' FolderURL and FolderURL1 are the two hosts for mailbox URLs that every check, create and
        ' remove chain tries in turn.
        Me.FolderURL = "https://" & ComputerName & "/exadmin/" & DomainDNSName & "/mbx"
        FolderURL1 = "http://" & ComputerName & "/exchange"

        FolderPath = ""
        objWin = Nothing
        objAD = Nothing

        Dim objRoot1 As DirectoryServices.DirectoryEntry = New _
          DirectoryServices.DirectoryEntry("GC://RootDSE")

        If objRoot1 IsNot Nothing Then
            Dim strDNSHostName As String = objRoot1.Properties("dnshostname").Value.ToString


            Me.strSearchRoot = "GC://" & strDNSHostName

            objRoot1 = Nothing
        End If

        ' ADsDSOObject is the ADSI OLE DB provider; the queries run as ADODB commands on this
        ' connection.
        With Me.cnn
            .Provider = "adsDSOobject"
            .Open("Active Directory Provider")
        End With

        ' Only the provider is set; each CheckItemExists call supplies the URL as the connection
        ' string.
        Me.cnn1.Provider = "ExOLEDB.DataSource"


        GroupBox1.Visible = True
        GroupBox6.Visible = True
        GroupBox2.Visible = True
        GroupBox3.Visible = True
        Command2.Visible = True
    End Sub

    ''' <summary>
    ''' Returns location, name, the version and each of its four parts, and the file's creation and
    ''' last write times, all as strings; dates use the current culture's ToString format.
    ''' </summary>
    Public Function GetAssemblyInfoDictionary(ByVal selectedAssembly As System.Reflection.Assembly) As Dictionary(Of String, String)

        Dim info As New Dictionary(Of String, String)

        Dim fileLocation As String = selectedAssembly.Location
        info.Add("AssemblyLocation", fileLocation)

        Dim name As System.Reflection.AssemblyName = selectedAssembly.GetName()

        info.Add("AssemblyFullName", name.FullName)
        info.Add("AssemblyName", name.Name)
        info.Add("Version", name.Version.ToString())
        info.Add("Version.Major", name.Version.Major.ToString())
        info.Add("Version.Minor", name.Version.Minor.ToString())
        info.Add("Version.Build", name.Version.Build.ToString())
        info.Add("Version.Revision", name.Version.Revision.ToString())

        Dim dateCreated As Date = System.IO.File.GetCreationTime(fileLocation)

        info.Add("CreationTime", dateCreated.ToString())
        Dim dateLastModified As Date = System.IO.File.GetLastWriteTime(fileLocation)
        info.Add("LastWriteTime", dateLastModified.ToString())

        Return info
    End Function


    ''' <summary>
    ''' The flag is set before the lists load, so a message box raised during loading cannot rerun
    ''' this setup on reactivation. RefreshButtons runs first because btnInstall.Text, which it
    ''' sets, decides how the check handlers and AppStatus behave.
    ''' </summary>
    Private Sub Form1_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        If Not Me.blnNotFirstTime Then
            StartAction()
            Me.blnNotFirstTime = True
            RefreshButtons()

            basSettings.RestoreSettings(ListView2)
            RefreshFolderList("")
            If blnBatchMode Then
                ' In batch mode the form closes right after the lists are built, with nothing else
                ' done.
                Command2_Click(Nothing, Nothing)
            End If
            EndAction()
        End If
    End Sub

    Private Sub Command2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Command2.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Clears and hides the error pane; txtErr and Command3 are always shown and hidden together.
    ''' </summary>
    Private Sub Command3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Command3.Click
        Command3.Visible = False
        Me.txtErr.Text = ""
        Me.txtErr.Visible = False
    End Sub

    ''' <summary>
    ''' mode "SW" rebuilds only ListView1, "PM" only ListView3 and "" both. Each mailbox homed on
    ''' this server becomes a row whose check box shows whether its registration item was found.
    ''' </summary>
    Public Sub GetUsersWithMailboxes(ByRef mode As String)
        Dim Cmd0 As New ADODB.Command
        Dim iCntr As Integer
        Dim ListViewItem2 As New ListViewItem

        ' A failing field read or lookup skips just that statement, so one odd directory record
        ' does not stop the listing.
        On Error Resume Next
        If mode = "SW" Or mode = "" Then
            ListView1.Items.Clear()
        End If
        If mode = "PM" Or mode = "" Then
            ListView3.Items.Clear()
        End If

        Dim nUserAccountControl As Integer
        Dim nPos As Integer


        Dim srchstr As String


        Dim lCount As Long
        Dim lStart As Long
        Dim lBatchSize As Long
        Dim blnMailbox As Boolean

        'initialize the count and start var to begin
        'with the first object on the requested page
        lBatchSize = 999
        lStart = 0
        lCount = lStart + lBatchSize

        blnMailbox = False


        ' MsExchMailboxGuid='*' keeps only objects that have a mailbox, and both user and system
        ' mailbox objects are returned, ordered by cn.
        srchstr = "SELECT adspath, cn, displayname, msExchHomeServerName,mailNickName,mail,userAccountControl " & _
                    "FROM '" & strSearchRoot & "' WHERE MsExchMailboxGuid='*' AND (objectclass='user' OR objectclass='msExchSystemMailbox') ORDER BY cn"

        With Cmd0
            .ActiveConnection = Me.cnn
            .CommandText = srchstr
            ' Subtree search with paging of 100 rows per page, a cap of 30000 results and a
            ' 120-second timeout.
            .Properties("searchscope").Value = ActiveDs.ADS_SCOPEENUM.ADS_SCOPE_SUBTREE
            .Properties("cache results").Value = True
            .Properties("Chase Referrals").Value = ActiveDs.ADS_CHASE_REFERRALS_ENUM.ADS_CHASE_REFERRALS_EXTERNAL Or ActiveDs.ADS_CHASE_REFERRALS_ENUM.ADS_CHASE_REFERRALS_SUBORDINATE
            .Properties("Page Size").Value = 100
            .Properties("Size Limit").Value = 30000
            .Properties("Timeout").Value = 120

        End With

        Dim rs0 As ADODB.Recordset = Nothing

        rs0 = Cmd0.Execute

        iCntr = 0

        ' The progress bar counts up one step per record returned, whether or not the record is
        ' shown.
        Me.ToolStripProgressBar1.Value = 0
        If Not rs0.EOF() Then

            Me.ToolStripProgressBar1.Minimum = 0
            Me.ToolStripProgressBar1.Maximum = rs0.RecordCount
            Do Until (rs0.EOF)
                'Process each user
                Me.ToolStripProgressBar1.Value = Me.ToolStripProgressBar1.Value + 1

                ' The home server value is a DN; the text after its last "CN=" is the server name,
                ' so a value ending in "CN=SRV1" yields "SRV1". The length check keeps the whole
                ' string when nothing follows "CN=".
                srchstr = UCase(rs0.Fields("msExchHomeServerName").Value.ToString & "")
                nPos = InStrRev(srchstr, "CN=")
                If nPos > 0 And nPos + 3 < Len(srchstr) Then
                    srchstr = Mid(srchstr, nPos + 3)
                End If

                ' And binds tighter than Or, so a row matches when its server is this computer, or
                ' when this is a cluster node and the server equals ClusterName.
                If StrComp(srchstr, Me.ShortComputerName, CompareMethod.Text) = 0 Or _
                        blnIsClusterNode And StrComp(srchstr, Me.ClusterName, CompareMethod.Text) = 0 Then

                    Dim user As String
                    Dim alias1 As String
                    Dim description As String
                    Dim uName As String
                    Dim uEmail As String
                    Dim upath As String

                    ' The trailing & "" turns a null field into an empty string.
                    user = rs0.Fields("DisplayName").Value.ToString & ""
                    uName = ""
                    description = ""
                    alias1 = rs0.Fields("mailNickName").Value.ToString & ""
                    upath = rs0.Fields("cn").Value.ToString & ""


                    uEmail = ""
                    uEmail = rs0.Fields("mail").Value.ToString & ""
                    uName = uEmail
                    description = uEmail


                    ' The mail address is split at its first "@": with "abc@def" uName becomes
                    ' "abc" and description "def". When "@" is missing or first, uName keeps the
                    ' whole address.
                    nPos = InStr(uName, "@")
                    If nPos > 1 Then
                        uName = Mid(uName, 1, nPos - 1)
                        description = Mid(description, nPos + 1)
                    End If

                    ' Aliases starting with "SystemMailbox{", compared case-insensitively, are
                    ' system mailboxes, checked in StoreEvents/GlobalEvents and listed in
                    ' ListView1; all others are checked in the inbox and listed in ListView3.
                    Dim sTest As String = "SystemMailbox{"

                    If StrComp(Mid(alias1, 1, Len(sTest)), sTest, CompareMethod.Text) = 0 Then
                        ' CheckItemExists returns 1 found, 0 absent or -1 on error, and -1 here
                        ' means not yet known. The chain tries the alias under FolderURL then
                        ' FolderURL1, then the mail local part under both, and stops at the first
                        ' answer that is not -1.
                        iCntr = -1

                        If alias1 <> "" Then

                            If iCntr = -1 Then
                                sTest = Me.FolderURL & "/" & alias1
                                If uName <> "" Then
                                    iCntr = CheckItemExists(sTest, "StoreEvents/GlobalEvents", "ChangeMessageClass.reg", " AND ""DAV:ishidden"" = true AND ""DAV:isfolder"" = false ", False, cnn1)
                                    If iCntr = -1 Then
                                        sTest = Me.FolderURL1 & "/" & alias1
                                        iCntr = CheckItemExists(sTest, "StoreEvents/GlobalEvents", "ChangeMessageClass.reg", " AND ""DAV:ishidden"" = true AND ""DAV:isfolder"" = false ", False, cnn1)
                                    End If
                                Else
                                    ' With no local part this is the last alias attempt, so the
                                    ' FolderURL1 call just below is the only one in this branch
                                    ' that reports its error.
                                    iCntr = CheckItemExists(sTest, "StoreEvents/GlobalEvents", "ChangeMessageClass.reg", " AND ""DAV:ishidden"" = true AND ""DAV:isfolder"" = false ", False, cnn1)

                                    If iCntr = -1 Then
                                        sTest = Me.FolderURL1 & "/" & alias1

                                        iCntr = CheckItemExists(sTest, "StoreEvents/GlobalEvents", "ChangeMessageClass.reg", " AND ""DAV:ishidden"" = true AND ""DAV:isfolder"" = false ", True, cnn1)
                                    End If
                                End If
                            End If
                        End If
                        If uName <> "" Then
                            If iCntr = -1 Then
                                sTest = Me.FolderURL & "/" & uName
                                iCntr = CheckItemExists(sTest, "StoreEvents/GlobalEvents", "ChangeMessageClass.reg", " AND ""DAV:ishidden"" = true AND ""DAV:isfolder"" = false ", False, cnn1)
                                If iCntr = -1 Then
                                    sTest = Me.FolderURL1 & "/" & uName
                                    ' Only the final attempt of the chain passes ShowErrors True,
                                    ' so a mailbox reached through a later URL logs no noise from
                                    ' the earlier failures.
                                    iCntr = CheckItemExists(sTest, "StoreEvents/GlobalEvents", "ChangeMessageClass.reg", " AND ""DAV:ishidden"" = true AND ""DAV:isfolder"" = false ", True, cnn1)
                                End If
                            End If
                        End If

                        If mode = "SW" Or mode = "" Then
                            ListViewItem2 = Me.ListView1.Items.Add(user)

                            ' Only a found item checks the row; both 0 and -1 leave it unchecked.
                            ListViewItem2.Checked = (iCntr = 1)

                            ListViewItem2.SubItems.Add(uEmail)
                        End If
                    Else
                        ' User mailboxes run the same chain as above, with "inbox" as the target
                        ' so CheckItemExists resolves the real inbox URL from the mailbox root.
                        iCntr = -1

                        If alias1 <> "" Then

                            If iCntr = -1 Then
                                sTest = Me.FolderURL & "/" & alias1
                                If uName <> "" Then
                                    iCntr = CheckItemExists(sTest, "inbox", "ChangeMessageClass.reg", " AND ""DAV:ishidden"" = true AND ""DAV:isfolder"" = false ", False, cnn1)
                                    If iCntr = -1 Then
                                        sTest = Me.FolderURL1 & "/" & alias1
                                        iCntr = CheckItemExists(sTest, "inbox", "ChangeMessageClass.reg", " AND ""DAV:ishidden"" = true AND ""DAV:isfolder"" = false ", False, cnn1)
                                    End If
                                Else
                                    iCntr = CheckItemExists(sTest, "inbox", "ChangeMessageClass.reg", " AND ""DAV:ishidden"" = true AND ""DAV:isfolder"" = false ", False, cnn1)

                                    If iCntr = -1 Then
                                        sTest = Me.FolderURL1 & "/" & alias1

                                        iCntr = CheckItemExists(sTest, "inbox", "ChangeMessageClass.reg", " AND ""DAV:ishidden"" = true AND ""DAV:isfolder"" = false ", True, cnn1)
                                    End If
                                End If
                            End If
                        End If
                        If uName <> "" Then
                            If iCntr = -1 Then
                                sTest = Me.FolderURL & "/" & uName
                                iCntr = CheckItemExists(sTest, "inbox", "ChangeMessageClass.reg", " AND ""DAV:ishidden"" = true AND ""DAV:isfolder"" = false ", False, cnn1)
                                If iCntr = -1 Then
                                    sTest = Me.FolderURL1 & "/" & uName
                                    iCntr = CheckItemExists(sTest, "inbox", "ChangeMessageClass.reg", " AND ""DAV:ishidden"" = true AND ""DAV:isfolder"" = false ", True, cnn1)
                                End If
                            End If
                        End If

                        If mode = "PM" Or mode = "" Then
                            ListViewItem2 = Me.ListView3.Items.Add(user)
                            ' A row is bold when both its cn and its alias contain "TEST", in any
                            ' case; ListView3_ItemCheck lets the user check only bold rows once
                            ' the component is installed.
                            If InStr(1, upath, "TEST", vbTextCompare) > 0 And InStr(1, alias1, "TEST", vbTextCompare) > 0 Then
                                ListViewItem2.Font = New Font(ListViewItem2.Font, FontStyle.Bold)
                            End If

                            ListViewItem2.Checked = (iCntr = 1)

                            ListViewItem2.SubItems.Add(uEmail)
                            ListViewItem2.SubItems.Add(alias1)
                            ' Bit 0x2 of userAccountControl is the account-disabled flag, so a
                            ' value of 514 (512 + 2) shows "disabled".
                            nUserAccountControl = CInt(rs0.Fields("userAccountControl").Value.ToString)
                            If (nUserAccountControl And &H2) > 0 Then
                                ListViewItem2.SubItems.Add("disabled")
                            Else
                                ListViewItem2.SubItems.Add("")
                            End If


                        End If
                    End If

                End If

                rs0.MoveNext()
                iCntr = iCntr + 1

            Loop
            Me.ToolStripProgressBar1.Value = 0
        End If


        rs0.Close()

        ' Each sorter is set to column 0 descending before HandleColumnClick is given column 0.
        If mode = "SW" Or mode = "" Then
            lvwColumnSorter1.SortColumn = 0
            lvwColumnSorter1.Order = SortOrder.Descending
            basGlobals.HandleColumnClick(0, lvwColumnSorter1, Me.ListView1)
        End If

        If mode = "PM" Or mode = "" Then
            lvwColumnSorter3.SortColumn = 0
            lvwColumnSorter3.Order = SortOrder.Descending
            basGlobals.HandleColumnClick(0, lvwColumnSorter3, Me.ListView3)
        End If

        rs0 = Nothing
        Cmd0 = Nothing
    End Sub

    ''' <summary>
    ''' Returns 1 when a matching item exists, 0 when the folder is reachable but has none, and -1
    ''' on any error. The connection passed in is opened with sParentUrl and always closed before
    ''' return, so one connection can serve many calls.
    ''' </summary>
    Public Function CheckItemExists(ByVal sParentUrl As String, ByVal SubFolderName As String, ByVal sName As String, ByVal Filter As String, ByVal ShowErrors As Boolean, ByVal cn As ADODB.Connection) As Integer

        Dim sSQL As String
        Dim rs As New ADODB.Recordset
        Dim rd As ADODB.Record
        Dim rdfld As ADODB.Record
        Dim sWorkingUrl As String

        rd = New ADODB.Record
        rdfld = New ADODB.Record

        ' Clearing any earlier error matters because the result is chosen by Err.Number at the
        ' end; a stale error would turn a real answer into -1.
        Err.Clear()
        On Error GoTo ErrHandler1

        ' Stays -1 if an error jumps to the handler before the query has run.
        CheckItemExists = -1

        sWorkingUrl = sParentUrl
        cn.ConnectionString = sWorkingUrl

        cn.Open(sWorkingUrl)

        ' The inbox folder name can differ per mailbox, so its URL is read from the root record's
        ' urn:schemas:httpmail:inbox property; any other subfolder name is appended as a path.
        If StrComp(SubFolderName, "inbox", CompareMethod.Text) = 0 Then
            rdfld.Open(sWorkingUrl, cn)
            If rdfld.Fields.Count > 0 Then
                sWorkingUrl = rdfld.Fields("urn:schemas:httpmail:inbox").Value.ToString
            End If
            rdfld.Close()
        Else
            sWorkingUrl = sWorkingUrl & "/" & SubFolderName
        End If

        ' Opening the folder record first makes an unreachable folder fail here and return -1,
        ' rather than reading as "no item".
        rd.Open(sWorkingUrl, cn)

        sSQL = "select "
        sSQL = sSQL & " ""DAV:displayname"""
        ' A shallow traversal searches only the folder's direct children for the given display
        ' name; Filter is appended as is, so it must begin with " AND".
        sSQL = sSQL & " from scope ('shallow traversal of """ & sWorkingUrl & """') "
        sSQL = sSQL & " WHERE ""DAV:displayname"" = '" & sName & "'"

        sSQL = sSQL & Filter

        rs.Open(sSQL, cn)

        If rs.EOF Then
            CheckItemExists = 0
        Else
            CheckItemExists = 1
        End If

        If rs.State <> ADODB.ObjectStateEnum.adStateClosed Then
            rs.Close()
        End If
        If rd.State <> ADODB.ObjectStateEnum.adStateClosed Then
            rd.Close()
        End If
' Reached both by fall-through after success and by a jump on error, so closing the connection
' happens on every path.
ErrHandler1:
        If cn.State <> ADODB.ObjectStateEnum.adStateClosed Then
            cn.Close()
        End If

        rs = Nothing
        rd = Nothing

        ' Err.Number is nonzero only on the error path, which forces -1 and, when asked, prepends
        ' a timestamped line with the failing URL to txtErr.
        If Err.Number <> 0 Then

            CheckItemExists = -1
            If ShowErrors = True Then
                With Me.txtErr
                    .Text = "[" & Now() & "] " & sWorkingUrl & " - ERROR: " & Err.Number & " " & Err.Description & vbCrLf & vbCrLf & .Text
                End With
            End If
        End If

    End Function

    ''' <summary>
    ''' Creates or overwrites the hidden registration item. It returns the folder URL the item was
    ''' written to, or "" on any error. adCreateOverwrite makes a repeat registration replace the
    ''' item. CommitTrans is reached only when every step succeeded; on an error a begun transaction
    ''' is rolled back. The connection is closed on both paths.
    ''' </summary>
    Public Function CreateRegistrationItem(ByVal FolderURL As String, ByVal SubFolderName As String, ByVal itemName As String, _
                                           ByVal EventMethod As String, ByVal SinkClass As String, _
                                           ByVal MatchScope As String, ByVal Criteria As String, ByVal Priority As String, Optional ByVal ShowErrors As Boolean = True) As String

        ' This local cnn hides the form's cnn field; each call uses a fresh ExOLEDB connection of
        ' its own.
        Dim cnn As New ADODB.Connection
        Dim rec As New ADODB.Record
        Dim lTransLevel As Integer
        CreateRegistrationItem = ""
        Err.Clear()

        On Error GoTo ErrHandler1
        If Not cnn Is Nothing AndAlso Not rec Is Nothing Then

            cnn.Provider = "exoledb.datasource"
            ' The return variable doubles as the working URL, so on success the caller gets the
            ' folder URL the item went into.
            CreateRegistrationItem = FolderURL
            cnn.ConnectionString = CreateRegistrationItem

            cnn.Open(CreateRegistrationItem)

            ' As in CheckItemExists, "inbox" is resolved through the mailbox root's inbox
            ' property; other names are appended to the URL.
            If StrComp(SubFolderName, "inbox", CompareMethod.Text) = 0 Then
                rec.Open(CreateRegistrationItem, cnn)
                If rec.Fields.Count > 0 Then
                    CreateRegistrationItem = rec.Fields("urn:schemas:httpmail:inbox").Value.ToString
                End If
                rec.Close()
            Else
                CreateRegistrationItem = CreateRegistrationItem & "/" & SubFolderName
            End If

            ' BeginTrans returns the nesting level, 1 for a new transaction; a nonzero level tells
            ' the handler that a transaction was opened and must be rolled back on error.
            lTransLevel = cnn.BeginTrans()

            'create a new item. Give the ADODB.Record object a URL
            rec.Open(CreateRegistrationItem & "/" & itemName, cnn, ADODB.ConnectModeEnum.adModeReadWrite, ADODB.RecordCreateOptionsEnum.adCreateNonCollection Or ADODB.RecordCreateOptionsEnum.adCreateOverwrite, ADODB.RecordOpenOptionsEnum.adDelayFetchFields, "", "")

            ' Set properties of the event registration item

            With rec.Fields
                .Item("DAV:contentclass").Value = PROP_CONTENTCLASS
                .Item(PROP_EVENTMETHOD).Value = EventMethod
                .Item(PROP_SINKCLASS).Value = SinkClass
                .Item(PROP_MATCHSCOPE).Value = MatchScope
                .Item(PROP_CRITERIA).Value = Criteria

                'High-priority script: 65535
                'Regular priority script: 50000
                'Low priority script: 10000
                .Item(PROP_PRIORITY).Value = Priority

                ' Hidden, so it matches the DAV:ishidden = true filter that CheckItemExists uses
                ' to find it, and stays out of the normal folder view.
                .Item("DAV:ishidden").Value = True
                ' Update writes all field values in one step before the record is closed and the
                ' transaction committed.
                .Update()

            End With
            rec.Close()

            cnn.CommitTrans()
        End If
ErrHandler1:
        ' An error raised before BeginTrans leaves lTransLevel at 0, so no rollback is tried on a
        ' connection without a transaction.
        If Err.Number <> 0 And lTransLevel > 0 Then cnn.RollbackTrans()
        If cnn.State <> ADODB.ObjectStateEnum.adStateClosed Then
            cnn.Close()
        End If
        rec = Nothing
        cnn = Nothing

        If Err.Number <> 0 Then
            CreateRegistrationItem = ""
            If ShowErrors = True Then
                With txtErr
                    .Text = "[" & Now() & "] " & FolderURL & " - ERROR: " & Err.Number & " " & Err.Description & vbCrLf & vbCrLf & .Text
                End With
            End If
        End If

    End Function

    ''' <summary>
    ''' Deletes the named item from a mailbox subfolder and returns True, or returns False after any
    ''' error. Opening an item that does not exist fails, so False can mean either "could not
    ''' delete" or "nothing to delete", and callers tell these apart with CheckItemExists.
    ''' </summary>
    Public Function RemoveItem(ByVal FolderURL As String, ByVal SubFolderName As String, ByVal itemName As String, Optional ByVal ShowErrors As Boolean = True) As Boolean
        Dim cnn As New ADODB.Connection
        Dim rec As New ADODB.Record
        Dim sWorkingUrl As String
        Err.Clear()
        RemoveItem = True

        On Error GoTo ErrHandler1
        If Not cnn Is Nothing AndAlso Not rec Is Nothing Then


            cnn.Provider = "exoledb.datasource"


            sWorkingUrl = FolderURL
            cnn.ConnectionString = sWorkingUrl

            ' An empty argument makes Open use the ConnectionString set above.
            cnn.Open("")

            ' Resolves the inbox URL the same way as CreateRegistrationItem, so both build the
            ' same item path.
            If StrComp(SubFolderName, "inbox", CompareMethod.Text) = 0 Then
                rec.Open(sWorkingUrl, cnn)
                If rec.Fields.Count > 0 Then
                    sWorkingUrl = rec.Fields("urn:schemas:httpmail:inbox").Value.ToString
                End If
                rec.Close()
            Else
                sWorkingUrl = sWorkingUrl & "/" & SubFolderName
            End If

            'open the ADODB.Record object to the item.

            rec.Open(sWorkingUrl & "/" & itemName, cnn, ADODB.ConnectModeEnum.adModeReadWrite)

            ' Call DeleteRecord on the ADODB.Record object
            ' for the item. Calling DeleteRecord will
            ' handle any necessary scope issues within the
            '  Exchange URL.
            rec.DeleteRecord(sWorkingUrl & "/" & itemName)
        End If
' Runs after both success and error; no transaction is used, so closing the connection is the only
' cleanup.
ErrHandler1:
        If cnn.State <> ADODB.ObjectStateEnum.adStateClosed Then
            cnn.Close()
        End If
        rec = Nothing
        cnn = Nothing

        If Err.Number <> 0 Then
            RemoveItem = False
            If ShowErrors = True Then
                With txtErr
                    .Text = "[" & Now() & "] " & FolderURL & " - ERROR: " & Err.Number & " " & Err.Description & vbCrLf & vbCrLf & .Text
                End With
            End If
        End If
    End Function

    ''' <summary>
    ''' Looks up the current Windows user's mailbox home server and stores its CN in ClusterName;
    ''' with no matching record ClusterName stays "".
    ''' </summary>
    Public Sub GetClusterName()
        Dim cmd As New ADODB.Command
        Dim rs As ADODB.Recordset
        Dim sSQL As String
        Dim nPos As Integer
        Dim username As String

        ClusterName = ""

        username = GetUserName()
        ' Single quotes in the user name are doubled so a name with an apostrophe stays inside the
        ' quoted literal of the query.
        sSQL = "SELECT msExchHomeServerName FROM '" & Me.strSearchRoot & "' WHERE objectcategory='person' AND sAMAccountName='" & Replace(username, "'", "''") & "'"

        With cmd
            .ActiveConnection = Me.cnn
            .CommandText = sSQL
            .Properties("searchscope").Value = ActiveDs.ADS_SCOPEENUM.ADS_SCOPE_SUBTREE
            .Properties("cache results").Value = False
            .Properties("Chase Referrals").Value = (ActiveDs.ADS_CHASE_REFERRALS_ENUM.ADS_CHASE_REFERRALS_EXTERNAL Or _
                                                   ActiveDs.ADS_CHASE_REFERRALS_ENUM.ADS_CHASE_REFERRALS_SUBORDINATE)

        End With

        rs = cmd.Execute

        ' Only the first record is used, with the same "text after the last CN=" parsing as the
        ' mailbox listing.
        If Not rs.EOF Then
            sSQL = UCase(rs.Fields("msExchHomeServerName").Value.ToString & "")
            nPos = InStrRev(sSQL, "CN=")
            If nPos > 0 And nPos + 3 < Len(sSQL) Then
                sSQL = Mid(sSQL, nPos + 3)
            End If
            ClusterName = sSQL
        End If

        rs.Close()

        rs = Nothing
        cmd = Nothing


    End Sub

    Public Sub FillIdentityField()
        On Error Resume Next
        Dim sUserName As String = ""
        Dim sNetBios As String

        sUserName = GetUserName()
        If Len(sUserName) > 0 Then
            sNetBios = ""
            sNetBios = GetDomainNetBIOSName()
            If Len(sNetBios) > 0 Then
                sUserName = sNetBios & "\" & sUserName
            End If
        End If
        Me.txtIdent.Text = sUserName
    End Sub

    Private Function GetUserName() As String
        Dim value As String
        value = System.Environment.UserName
        Return value
    End Function

    Private Function GetDomainNetBIOSName() As String
        Dim value As String
        value = System.Environment.UserDomainName
        Return value
    End Function

    Private Sub ToolStripStatusLabel2_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ToolStripStatusLabel2.Click
        ' Opens the URL held in the label's Tag with IEXPLORE.EXE; the Tag must have been set,
        ' since ToString on Nothing throws.
        System.Diagnostics.Process.Start("IEXPLORE.EXE", Me.ToolStripStatusLabel2.Tag.ToString)
    End Sub

    ''' <summary>
    ''' Clamps the priority text: the leading "0" makes empty text parse as 0, values above 65535
    ''' become "65535" and values below 1 become "0". For example "70000" becomes "65535". Text that
    ''' is not numeric makes CLng throw.
    ''' </summary>
    Private Sub HandlePriority()
        Dim lPrty As Long
        lPrty = CLng("0" & Trim(Me.txtPriority.Text))
        If lPrty > 65535 Then
            Me.txtPriority.Text = "65535"
        End If
        If lPrty < 1 Then
            Me.txtPriority.Text = "0"
        End If
    End Sub

    ''' <summary>
    ''' Clamping on both key and mouse release catches typed as well as pasted values.
    ''' </summary>
    Private Sub txtPriority_KeyUp(ByVal sender As Object, ByVal e As KeyEventArgs) Handles txtPriority.KeyUp
        HandlePriority()
    End Sub

    Private Sub txtPriority_MouseUp(ByVal sender As Object, ByVal e As MouseEventArgs) Handles txtPriority.MouseUp
        HandlePriority()
    End Sub

    ''' <summary>
    ''' The button caption carries the install state: "Install" registers the COM+ application with
    ''' the current priority, anything else removes it. RefreshButtons then re-reads the real state
    ''' and resets the caption.
    ''' </summary>
    Private Sub btnInstall_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnInstall.Click
        StartAction()
        Me.txtErr.Visible = False
        Me.txtErr.Text = ""
        Me.Command3.Visible = False

        If btnInstall.Text = "Install" Then
            AddComPlusApp("ChangeMessageClass", "", "", Trim(Me.txtPriority.Text))
        Else
            RemoveComPlusApp("ChangeMessageClass")
        End If
        Me.RefreshButtons()

        If Me.txtErr.Text <> "" Then
            Me.txtErr.Visible = True
            Me.Command3.Visible = True
        Else
            Me.txtErr.Visible = False
            Me.Command3.Visible = False

        End If
        EndAction()

    End Sub

    ''' <summary>
    ''' Copies Label2's colour onto Label4 as a "status unknown" marker that EndAction looks for.
    ''' </summary>
    Private Sub StartAction()
        Me.Cursor = Cursors.WaitCursor
        Me.ToolStripStatusLabel4.BackColor = Me.ToolStripStatusLabel2.BackColor
        Me.ToolStripStatusLabel3.Text = "Status: unknown.  Please wait..."

    End Sub

    Public Sub EndAction()


        ' AppStatus runs only if the marker is still there, that is, if nothing recoloured Label4
        ' during the action.
        If Me.ToolStripStatusLabel4.BackColor = Me.ToolStripStatusLabel2.BackColor Then
            Me.AppStatus()
        End If
        Me.Cursor = Cursors.Default

    End Sub

    ''' <summary>
    ''' Red when the COM+ application is not installed or ListView2 has no rules, green otherwise;
    ''' the choice reads the btnInstall caption set by RefreshButtons.
    ''' </summary>
    Sub AppStatus()
        If btnInstall.Text = "Install" Then
            Me.ToolStripStatusLabel3.Text = "Status: stopped. Reason: COM+ object is not installed."
            Me.ToolStripStatusLabel4.BackColor = Color.Red
        Else
            If ListView2.Items.Count() < 1 Then
                Me.ToolStripStatusLabel3.Text = "Status: stopped. Reason: no rules."
                Me.ToolStripStatusLabel4.BackColor = Color.Red
            Else
                Me.ToolStripStatusLabel3.Text = "Status: started"
                Me.ToolStripStatusLabel4.BackColor = Color.Green
            End If
        End If

    End Sub

    ''' <summary>
    ''' Sets one of three states. Not installed and ChangeMessageClass.dll missing from the
    ''' application folder: install and check-all are disabled and an error line is logged. Not
    ''' installed but the DLL present: the button offers Install. Installed: the button offers
    ''' Uninstall and priority is locked.
    ''' </summary>
    Public Sub RefreshButtons()

        If Not CheckComPlusAppExists("ChangeMessageClass") Then
            ' Dir returns "" when no file matches the path.
            If Dir(ThisApp.AppPath & "\ChangeMessageClass.dll") = "" Then
                Me.btnInstall.Enabled = False
                Me.cmdCheckAll.Enabled = False
                Me.cmdCheckAllSW.Enabled = False
                With Me.txtErr
                    .Text = "[" & Now() & "] File " & ThisApp.AppPath & "\ChangeMessageClass.dll not found. COM+ object installation is impossible." & vbCrLf & vbCrLf & Me.txtErr.Text
                End With
                Me.txtIdent.Visible = False
                Me.txtPwd.Visible = False
                Me.Label8.Text = "COM+ object ""ChangeMessageClass"" is not installed."
                Me.txtPriority.Enabled = False
            Else
                Me.cmdCheckAll.Text = "Uncheck All"
                Me.cmdCheckAll.Enabled = True
                Me.cmdCheckAllSW.Text = "Uncheck All"
                Me.cmdCheckAllSW.Enabled = True
                Me.btnInstall.Text = "Install"
                Me.txtIdent.Visible = False
                Me.txtPwd.Visible = False
                Me.Label3.Visible = False
                Me.Label2.Visible = False
                Me.Label8.Text = "COM+ object ""ChangeMessageClass"" is not installed."
                Me.txtPriority.Enabled = True
            End If

        Else
            Me.cmdCheckAll.Enabled = True
            Me.cmdCheckAllSW.Enabled = True
            Me.btnInstall.Text = "Uninstall"
            Me.Label8.Text = "COM+ object ""ChangeMessageClass"" is installed."
            Me.txtPriority.Enabled = False
        End If

    End Sub


    Private Sub ListView2_BeforeLabelEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.LabelEditEventArgs) Handles ListView2.BeforeLabelEdit
        ' Cancelling every label edit stops rule names from being edited in place in the list.
        e.CancelEdit = True
    End Sub

    Private Sub ListView2_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ListView2.Click
        btnEnable()
    End Sub

    Private Sub cmdAdd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAdd.Click
        On Error Resume Next

        StartAction()

        ' The caption set here tells the dialog it is adding a new rule rather than editing one.
        frmAddEdit.Text = "New Rule"
        ShowForm()
        EndAction()

    End Sub

    Private Sub cmdEdit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdEdit.Click
        On Error Resume Next
        If ListView2.SelectedItems(0) IsNot Nothing Then
            ' blnRealClick is cleared while the dialog is filled from the selected rule and set
            ' again once the dialog has closed.
            blnRealClick = False
            StartAction()
            frmAddEdit.Visible = True
            frmAddEdit.Text = "Edit Rule"
            FillOutTheForm()
            ShowForm()
            EndAction()

            blnRealClick = True
        End If
    End Sub

    Private Sub cmdDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdDelete.Click
        ' DefaultButton2 makes No the default answer to the delete prompt.
        Dim msgStyle As Microsoft.VisualBasic.MsgBoxStyle = MsgBoxStyle.Exclamation + MsgBoxStyle.YesNo + _
                MsgBoxStyle.DefaultButton2
        If Me.ListView2.SelectedItems.Count > 0 Then
            Dim retVal As Microsoft.VisualBasic.MsgBoxResult
            retVal = MsgBox("Are you sure you want to delete selected rule?", msgStyle, Me.Text)

            If retVal = MsgBoxResult.Yes Then
                StartAction()

                ' The row is removed, then the whole rules section is deleted from the ini file
                ' and rewritten from the remaining rows, so the deleted rule cannot survive in the
                ' file; the list is then reloaded from it.
                ListView2.Items.RemoveAt(Me.ListView2.SelectedItems(0).Index)
                basIniFile.ProfileDeleteSection("ChangeMessageClass RuleSet1", ThisApp.AppPath & "\ChangeMessageClass.ini")

                basSettings.SaveSettings(ListView2)

                basSettings.RestoreSettings(ListView2)

                EndAction()
            End If
        End If

    End Sub

    Private Sub cmdDeleteAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdDeleteAll.Click

        Dim retVal As Microsoft.VisualBasic.MsgBoxResult
        Dim msgStyle As Microsoft.VisualBasic.MsgBoxStyle = MsgBoxStyle.Exclamation + MsgBoxStyle.YesNo + _
            MsgBoxStyle.DefaultButton2

        retVal = MsgBox("Are you sure you want to delete all rules?", msgStyle, Me.Text)
        If retVal = MsgBoxResult.Yes Then
            StartAction()

            ' Deletes the rules section from the ini file and reloads ListView2 from what remains.
            basIniFile.ProfileDeleteSection("ChangeMessageClass RuleSet1", ThisApp.AppPath & "\ChangeMessageClass.ini")
            basSettings.RestoreSettings(ListView2)

            EndAction()
        End If

    End Sub

    ''' <summary>
    ''' Moves the selected row by swapping the text of every subitem with its neighbour, not by
    ''' moving ListViewItem objects, then saves, reloads and selects the neighbour. Moving row 2 up
    ''' swaps its texts with row 1 and selects row 1. A row must be selected, since SelectedItems(0)
    ''' throws otherwise.
    ''' </summary>
    Private Sub MoveListViewItem(ByRef lv As ListView, ByVal moveUp As Boolean)

        Dim strTmp1 As String
        Dim i As Integer
        Dim iItem As Integer
        With lv

            iItem = .SelectedItems(0).Index

            If moveUp Then 'MOVE UP
                'CAN IT MOVE UP?
                If iItem = 0 Then Exit Sub

                'LOOP THROUGH ALL THE SUBITEMS IN THE ITEM
                For i = 0 To .Items(iItem).SubItems.Count - 1
                    'GET THE ABOVE ITEM'S TEXT
                    strTmp1 = .Items(iItem - 1).SubItems(i).Text

                    'SUB THE ABOVE TEXT WITH THE ITEM'S TEXT
                    .Items(iItem - 1).SubItems(i).Text = .Items(iItem).SubItems(i).Text

                    'SET THE ITEM'S TEXT WITH THE ABOVE TEXT
                    .Items(iItem).SubItems(i).Text = strTmp1
                Next i

                ' Saving and restoring right after the swap keeps the ini file's rule order equal
                ' to the list's order.
                basSettings.SaveSettings(lv)
                basSettings.RestoreSettings(lv)

                'SELECT THE ITEM
                .Items(iItem - 1).Selected = True

                'BRING THE ITEM INTO VIEW
                .Items(iItem - 1).EnsureVisible()

                'REFRESH THE LISTVIEW
                .Refresh()
                .Focus()

            Else 'MOVE DOWN

                ' The last row cannot move down, as the first cannot move up.
                If iItem = CInt(.Items.Count - 1) Then Exit Sub

                For i = 0 To .Items(iItem).SubItems.Count - 1

                    strTmp1 = .Items(iItem + 1).SubItems(i).Text
                    .Items(iItem + 1).SubItems(i).Text = .Items(iItem).SubItems(i).Text
                    .Items(iItem).SubItems(i).Text = strTmp1

                Next i

                basSettings.SaveSettings(lv)
                basSettings.RestoreSettings(lv)

                .Items(iItem + 1).Selected = True
                .Items(iItem + 1).EnsureVisible()

                .Refresh()
                .Focus()

            End If
        End With
        ' Re-evaluates Edit and Delete for the new selection.
        btnEnable()

    End Sub

    ''' <summary>
    ''' ShowDialog throws on a form that is already visible, and cmdEdit_Click makes the dialog
    ''' visible before calling this, so it is hidden first.
    ''' </summary>
    Public Sub ShowForm()
        With frmAddEdit
            .Visible = False
            .ShowDialog()
        End With

    End Sub

    ''' <summary>
    ''' Edit and Delete need a selected rule; Delete All needs at least one rule.
    ''' </summary>
    Public Sub btnEnable()
        Dim i As Long
        i = 0

        On Error Resume Next

        With Me
            i = .ListView2.SelectedItems.Count()

            .cmdDeleteAll.Enabled = (.ListView2.Items.Count() > 0)

            If i > 0 Then
                .cmdDelete.Enabled = True
                .cmdEdit.Enabled = True
            Else
                .cmdDelete.Enabled = False
                .cmdEdit.Enabled = False
            End If
        End With

    End Sub

    ''' <summary>
    ''' Reloads the requested lists and shows the error pane if loading logged anything. The apply
    ''' buttons are disabled because the reload has dropped every pending red row.
    ''' </summary>
    Private Sub RefreshFolderList(ByRef mode As String)
        StartAction()
        GetLists(mode)

        If Me.txtErr.Text <> "" Then
            Me.txtErr.Visible = True
            Me.Command3.Visible = True
        Else
            Me.txtErr.Visible = False
            Me.Command3.Visible = False
        End If
        If mode = "SW" Or mode = "" Then
            Me.btnChangeSW.Enabled = False
        End If
        If mode = "PM" Or mode = "" Then
            Me.btnChange.Enabled = False
        End If
        ' msg is shown in a warning box whenever it is set.
        If msg <> "" Then
            MsgBox(msg, MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, Me.Text)
        End If

        EndAction()
    End Sub

    Public Sub GetLists(ByRef mode As String)
        ' The fill sets Checked on new rows, and with blnInteractive False the ItemCheck handlers
        ' leave those values as they are.
        blnInteractive = False

        GetUsersWithMailboxes(mode)

        blnInteractive = True

    End Sub

    ''' <summary>
    ''' Both lists sort through the shared column-click routine, each with its own sorter.
    ''' </summary>
    Private Sub ListView1_ColumnClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ColumnClickEventArgs) Handles ListView1.ColumnClick
        basGlobals.HandleColumnClick(e.Column, lvwColumnSorter1, Me.ListView1)
    End Sub

    Private Sub ListView3_ColumnClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ColumnClickEventArgs) Handles ListView3.ColumnClick
        basGlobals.HandleColumnClick(e.Column, lvwColumnSorter3, Me.ListView3)
    End Sub


    ''' <summary>
    ''' The error pane is cleared first so it shows only errors from this reload.
    ''' </summary>
    Private Sub cmdRefreshSW_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdRefreshSW.Click
        Me.txtErr.Text = ""
        Me.txtErr.Visible = False
        Command3.Visible = False
        RefreshFolderList("SW")
    End Sub

    Private Sub cmdRefreshFolders_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdRefreshFolders.Click
        Me.txtErr.Text = ""
        Me.txtErr.Visible = False
        Command3.Visible = False
        RefreshFolderList("PM")
    End Sub

    ''' <summary>
    ''' Applies the pending changes in ListView1. Only red rows are processed: a checked row gets a
    ''' registration item in StoreEvents/GlobalEvents and an unchecked row has it removed, and
    ''' success turns the row black.
    ''' </summary>
    Public Sub subRegisterSW()
        Me.txtErr.Text = ""

        Dim bYes As Boolean
        Dim sResult As String
        Dim sWorkingUrl As String

        Dim nRecCount As Integer
        Dim i As Integer

        nRecCount = Me.ListView1.Items.Count - 1

        Dim nPos As Integer
        Dim sUname As String
        Dim sUemail As String
        Dim sURL1 As String

        ' ANY match scope and the hidden-item criteria are what distinguish these system-mailbox
        ' registrations from the SHALLOW inbox registrations in subRegister.
        Dim MatchScope As String = "ANY"
        Dim SUB_FOLDER As String = "StoreEvents/GlobalEvents"
        Const ITEM_NAME As String = "ChangeMessageClass.reg"
        Const ON_SYNC_SAVE As String = "onsyncsave"
        Const PROG_ID As String = "ChangeMessageClass.ChangeMessageClass.ChangeMessageClassCls"

        With Me.ToolStripProgressBar1
            .Minimum = 0
            ' The maximum is the row count, since each row, red or not, advances the bar one step.
            .Maximum = nRecCount + 1
        End With

        For i = 0 To nRecCount
            Me.ToolStripProgressBar1.Value = i + 1
            If Me.ListView1.Items(i).ForeColor = Color.Red Then
                ' Column 0 holds the display name, used as the last-resort mailbox path; column 1
                ' holds the mail address.
                sURL1 = Trim(Me.ListView1.Items(i).Text)
                sWorkingUrl = Trim(Me.ListView1.Items(i).SubItems(1).Text)

                ' InStrRev splits at the last "@", so "abc@def" gives local part "abc" and domain
                ' "def"; with no "@" or "@" first, both keep the whole address.
                nPos = InStrRev(sWorkingUrl, "@")
                sUname = sWorkingUrl
                sUemail = sWorkingUrl
                If nPos > 1 Then
                    sUname = Mid(sUname, 1, nPos - 1)
                    sUemail = Mid(sUemail, nPos + 1)
                End If
                If Me.ListView1.Items(i).Checked Then
                    sResult = ""
                    ' First try: an http exadmin URL that uses the address's own domain instead of
                    ' DomainDNSName; its errors are never shown because later attempts follow.
                    If (sUname <> "" And sUemail <> "") Then
                        sWorkingUrl = "http://" & ComputerName & "/exadmin/" & sUemail & "/mbx/" & sUname
                        sResult = CreateRegistrationItem(sWorkingUrl, SUB_FOLDER, ITEM_NAME, ON_SYNC_SAVE, PROG_ID, MatchScope, " WHERE ""DAV:ishidden"" = FALSE", Me.txtPriority.Text, False)
                    End If

                    ' Next the local part under FolderURL, then the display name; only the final
                    ' attempt of whichever path applies reports errors.
                    If sUname <> "" AndAlso sResult = "" Then
                        sWorkingUrl = FolderURL & "/" & sUname
                        If sURL1 = "" Then
                            sResult = CreateRegistrationItem(sWorkingUrl, SUB_FOLDER, ITEM_NAME, ON_SYNC_SAVE, PROG_ID, MatchScope, " WHERE ""DAV:ishidden"" = FALSE", Me.txtPriority.Text, True)
                        Else
                            sResult = CreateRegistrationItem(sWorkingUrl, SUB_FOLDER, ITEM_NAME, ON_SYNC_SAVE, PROG_ID, MatchScope, " WHERE ""DAV:ishidden"" = FALSE", Me.txtPriority.Text, False)
                        End If
                    End If

                    If sURL1 <> "" AndAlso sResult = "" Then
                        sWorkingUrl = FolderURL & "/" & sURL1
                        sResult = CreateRegistrationItem(sWorkingUrl, SUB_FOLDER, ITEM_NAME, ON_SYNC_SAVE, PROG_ID, MatchScope, " WHERE ""DAV:ishidden"" = FALSE", Me.txtPriority.Text, True)
                    End If
                    ' A nonempty result is the folder URL written to, so the row is done; on
                    ' failure with a logged error the row is unchecked to match the store.
                    If Len(sResult) > 0 Then
                        Me.ListView1.Items(i).ForeColor = Color.Black
                    Else
                        If Len(Me.txtErr.Text) > 0 Then
                            Me.txtErr.Visible = True
                            Me.Command3.Visible = True
                            Me.ListView1.Items(i).Checked = False
                        End If
                    End If
                Else
                    ' Removal tries the local part under FolderURL and FolderURL1, then the
                    ' display name under both, and stops at the first deletion that succeeds.
                    sWorkingUrl = FolderURL & "/" & sUname

                    bYes = RemoveItem(sWorkingUrl, SUB_FOLDER, ITEM_NAME, False)
                    If Not bYes Then
                        sWorkingUrl = FolderURL1 & "/" & sUname
                        bYes = RemoveItem(sWorkingUrl, SUB_FOLDER, ITEM_NAME, False)
                    End If

                    If sURL1 <> "" Then
                        If Not bYes Then
                            sWorkingUrl = FolderURL & "/" & sURL1
                            bYes = RemoveItem(sWorkingUrl, SUB_FOLDER, ITEM_NAME, False)
                        End If

                        If Not bYes Then
                            sWorkingUrl = FolderURL1 & "/" & sURL1
                            bYes = RemoveItem(sWorkingUrl, SUB_FOLDER, ITEM_NAME, False)
                        End If
                    End If


                    If bYes Then
                        Me.ListView1.Items(i).ForeColor = Color.Black
                    Else
                        ' nRecCount is reused for the check result; VB evaluates a For loop's
                        ' upper bound once, so the loop still covers every row. A result of 0 at
                        ' the last tried URL means nothing was left to remove.
                        nRecCount = CheckItemExists(sWorkingUrl, SUB_FOLDER, ITEM_NAME, " AND ""DAV:ishidden"" = true AND ""DAV:isfolder"" = false ", False, cnn1)
                        If nRecCount = 0 Then
                            Me.ListView1.Items(i).ForeColor = Color.Black
                        Else
                            If Len(Me.txtErr.Text) > 0 Then
                                Me.txtErr.Visible = True
                                Me.Command3.Visible = True

                            End If
                        End If
                    End If
                End If
            End If
        Next
        Me.ToolStripProgressBar1.Value = 0
        btnChangeSW.Enabled = False

    End Sub


    ''' <summary>
    ''' Applies the pending changes in ListView3 as subRegisterSW does for ListView1, but the item
    ''' goes into each mailbox's inbox with SHALLOW scope, and column 2, the alias, is the fallback
    ''' path.
    ''' </summary>
    Public Sub subRegister()
        Me.txtErr.Text = ""

        Dim bYes As Boolean
        Dim sResult As String
        Dim sWorkingUrl As String

        Dim nRecCount As Integer
        Dim i As Integer

        nRecCount = Me.ListView3.Items.Count - 1

        Dim nPos As Integer
        Dim sUname As String
        Dim sUemail As String
        Dim sURL1 As String

        Dim MatchScope As String = "SHALLOW"
        Dim SUB_FOLDER As String = "inbox"
        Const ITEM_NAME As String = "ChangeMessageClass.reg"
        Const ON_SYNC_SAVE As String = "onsyncsave"
        Const PROG_ID As String = "ChangeMessageClass.ChangeMessageClass.ChangeMessageClassCls"


        With Me.ToolStripProgressBar1
            .Minimum = 0
            .Maximum = nRecCount + 1
        End With


        For i = 0 To nRecCount
            Me.ToolStripProgressBar1.Value = i + 1
            If Me.ListView3.Items(i).ForeColor = Color.Red Then
                ' Column 2 holds the alias and column 1 the mail address, as laid out by
                ' GetUsersWithMailboxes.
                sURL1 = Trim(Me.ListView3.Items(i).SubItems(2).Text)
                sWorkingUrl = Trim(Me.ListView3.Items(i).SubItems(1).Text)

                nPos = InStrRev(sWorkingUrl, "@")
                sUname = sWorkingUrl
                sUemail = sWorkingUrl
                If nPos > 1 Then
                    sUname = Mid(sUname, 1, nPos - 1)
                    sUemail = Mid(sUemail, nPos + 1)
                End If
                If Me.ListView3.Items(i).Checked Then
                    sResult = ""

                    If sUname <> "" AndAlso sResult = "" Then
                        sWorkingUrl = FolderURL & "/" & sUname
                        If sURL1 = "" Then
                            ' With no alias the FolderURL1 attempt is the last one, so only it
                            ' reports errors.
                            sResult = CreateRegistrationItem(sWorkingUrl, SUB_FOLDER, ITEM_NAME, ON_SYNC_SAVE, PROG_ID, MatchScope, " WHERE ""DAV:ishidden"" = FALSE", Me.txtPriority.Text, False)
                            If sResult = "" Then
                                sWorkingUrl = FolderURL1 & "/" & sUname
                                sResult = CreateRegistrationItem(sWorkingUrl, SUB_FOLDER, ITEM_NAME, ON_SYNC_SAVE, PROG_ID, MatchScope, " WHERE ""DAV:ishidden"" = FALSE", Me.txtPriority.Text, True)
                            End If

                        Else
                            ' With an alias both local-part attempts stay silent because the alias
                            ' attempts below still follow.
                            sResult = CreateRegistrationItem(sWorkingUrl, SUB_FOLDER, ITEM_NAME, ON_SYNC_SAVE, PROG_ID, MatchScope, " WHERE ""DAV:ishidden"" = FALSE", Me.txtPriority.Text, False)
                            If sResult = "" Then
                                sWorkingUrl = FolderURL1 & "/" & sUname
                                sResult = CreateRegistrationItem(sWorkingUrl, SUB_FOLDER, ITEM_NAME, ON_SYNC_SAVE, PROG_ID, MatchScope, " WHERE ""DAV:ishidden"" = FALSE", Me.txtPriority.Text, False)
                            End If

                        End If
                    End If

                    ' The alias is tried under FolderURL and then FolderURL1, and only the final
                    ' attempt reports its error.
                    If sURL1 <> "" AndAlso sResult = "" Then
                        sWorkingUrl = FolderURL & "/" & sURL1
                        sResult = CreateRegistrationItem(sWorkingUrl, SUB_FOLDER, ITEM_NAME, ON_SYNC_SAVE, PROG_ID, MatchScope, " WHERE ""DAV:ishidden"" = FALSE", Me.txtPriority.Text, False)
                        If sResult = "" Then
                            sWorkingUrl = FolderURL1 & "/" & sURL1
                            sResult = CreateRegistrationItem(sWorkingUrl, SUB_FOLDER, ITEM_NAME, ON_SYNC_SAVE, PROG_ID, MatchScope, " WHERE ""DAV:ishidden"" = FALSE", Me.txtPriority.Text, True)
                        End If
                    End If
                    If Len(sResult) > 0 Then
                        Me.ListView3.Items(i).ForeColor = Color.Black
                    Else
                        If Len(Me.txtErr.Text) > 0 Then
                            Me.txtErr.Visible = True
                            Me.Command3.Visible = True
                            Me.ListView3.Items(i).Checked = False
                        End If
                    End If
                Else
                    ' Removal follows the same order as in subRegisterSW: local part under both
                    ' bases, then alias under both.
                    sWorkingUrl = FolderURL & "/" & sUname
                    bYes = RemoveItem(sWorkingUrl, SUB_FOLDER, ITEM_NAME, False)
                    If Not bYes Then
                        sWorkingUrl = FolderURL1 & "/" & sUname
                        bYes = RemoveItem(sWorkingUrl, SUB_FOLDER, ITEM_NAME, False)
                    End If

                    If sURL1 <> "" Then
                        If Not bYes Then
                            sWorkingUrl = FolderURL & "/" & sURL1
                            bYes = RemoveItem(sWorkingUrl, SUB_FOLDER, ITEM_NAME, False)
                        End If

                        If Not bYes Then
                            sWorkingUrl = FolderURL1 & "/" & sURL1
                            bYes = RemoveItem(sWorkingUrl, SUB_FOLDER, ITEM_NAME, False)
                        End If
                    End If

                    If bYes Then
                        Me.ListView3.Items(i).ForeColor = Color.Black
                    Else
                        ' As in subRegisterSW, a 0 from CheckItemExists at the last tried URL
                        ' means the item is already gone, so the row counts as done.
                        nRecCount = CheckItemExists(sWorkingUrl, SUB_FOLDER, ITEM_NAME, " AND ""DAV:ishidden"" = true AND ""DAV:isfolder"" = false ", False, cnn1)
                        If nRecCount = 0 Then
                            Me.ListView3.Items(i).ForeColor = Color.Black
                        Else
                            If Len(Me.txtErr.Text) > 0 Then
                                Me.txtErr.Visible = True
                                Me.Command3.Visible = True
                            End If
                        End If
                    End If
                End If
            End If
        Next
        Me.ToolStripProgressBar1.Value = 0

        btnChange.Enabled = False
    End Sub


    ''' <summary>
    ''' Decides the result of a user click in ListView1. When not installed every row ends
    ''' unchecked, and a row that showed an item turns red for removal. When installed, checking
    ''' shows the demo message and is refused, while unchecking turns the row red.
    ''' </summary>
    Private Sub ListView1_ItemCheck(ByVal sender As Object, ByVal e As System.Windows.Forms.ItemCheckEventArgs) Handles ListView1.ItemCheck
        Dim ListViewItem1 As ListViewItem
        If blnInteractive Then
            ' Cleared so the Checked assignments made inside this handler do not re-enter it.
            blnInteractive = False
            ' mItemCheck refers to this same args object, so the NewValue set below is the value
            ' ListView_ItemChecked applies.
            mItemCheck = e
            ListViewItem1 = Me.ListView1.Items(e.Index)

            If ListViewItem1 IsNot Nothing Then
                If btnInstall.Text = "Install" Then
                    If ListViewItem1.Checked Then
                        ListViewItem1.Checked = False
                        ListViewItem1.ForeColor = Color.Red
                        btnChangeSW.Enabled = True
                    End If
                    e.NewValue = CheckState.Unchecked
                Else
                    If Not ListViewItem1.Checked Then
                        MsgBox("Sorry, per-store registration is disabled in this demo version." & vbCrLf & "See Readme.txt for detailed information.", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, Me.Text)
                        e.NewValue = CheckState.Unchecked

                    Else


                        ListViewItem1.Checked = Not ListViewItem1.Checked

                        ListViewItem1.ForeColor = Color.Red
                        btnChangeSW.Enabled = True
                    End If
                End If
                blnInteractive = True
            End If

        End If
    End Sub

    ''' <summary>
    ''' Same rules as ListView1, except that once installed only bold rows may change, and they may
    ''' be checked as well as unchecked; the demo message appears only when a non-bold row is being
    ''' checked.
    ''' </summary>
    Private Sub ListView3_ItemCheck(ByVal sender As Object, ByVal e As System.Windows.Forms.ItemCheckEventArgs) Handles ListView3.ItemCheck
        Dim ListViewItem1 As ListViewItem
        If blnInteractive Then
            blnInteractive = False
            mItemCheck = e
            ListViewItem1 = Me.ListView3.Items(e.Index)
            If ListViewItem1 IsNot Nothing Then
                If btnInstall.Text = "Install" Then
                    If ListViewItem1.Checked Then
                        ListViewItem1.Checked = False

                        ListViewItem1.ForeColor = Color.Red

                        btnChange.Enabled = True
                    End If
                    e.NewValue = CheckState.Unchecked
                Else
                    If Not ListViewItem1.Font.Bold Then
                        If Not ListViewItem1.Checked Then
                            MsgBox("Sorry, only mailboxes shown in bold are enabled in this demo version." & vbCrLf & "See Readme.txt for detailed information.", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, Me.Text)
                        End If
                        e.NewValue = CheckState.Unchecked
                    Else
                        ListViewItem1.Checked = Not ListViewItem1.Checked

                        ListViewItem1.ForeColor = Color.Red
                        btnChange.Enabled = True
                    End If
                End If
            End If
            blnInteractive = True
        End If
    End Sub

    ''' <summary>
    ''' Mono's ListView applies a check change even when ItemCheck sets e.NewValue back, so the
    ''' value that the ItemCheck handlers chose is applied again here.
    ''' </summary>
    Private Sub ListView_ItemChecked(ByVal sender As Object, ByVal e As ItemCheckedEventArgs) Handles ListView1.ItemChecked, ListView3.ItemChecked
        ' Only the row named by the last ItemCheck is corrected, and only while user input is
        ' being handled; the stored args are dropped afterwards either way.
        If blnInteractive AndAlso mItemCheck IsNot Nothing AndAlso mItemCheck.Index = e.Item.Index Then
            blnInteractive = False
            e.Item.Checked = (mItemCheck.NewValue = CheckState.Checked)
            blnInteractive = True
        End If
        mItemCheck = Nothing
    End Sub

    ''' <summary>
    ''' Applies the pending ListView3 changes inside the usual busy cursor and status update.
    ''' </summary>
    Private Sub btnChange_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnChange.Click
        StartAction()

        subRegister()

        EndAction()
    End Sub

    ''' <summary>
    ''' Applies the pending ListView1 changes the same way.
    ''' </summary>
    Private Sub btnChangeSW_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnChangeSW.Click
        StartAction()
        subRegisterSW()

        EndAction()
    End Sub

    ''' <summary>
    ''' Toggles all bold rows of ListView1 at once; rows that change turn red and enable the apply
    ''' button. The caption returns to "Check All" after an uncheck only when the component is
    ''' installed.
    ''' </summary>
    Private Sub cmdCheckAllSW_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCheckAllSW.Click
        Dim i As Integer
        Dim iCount As Integer
        ' With handlers disabled, these bulk changes bypass the demo and install-state checks in
        ' ListView1_ItemCheck.
        blnInteractive = False

        Dim bYes As Boolean
        If Me.cmdCheckAllSW.Text = "Check All" Then
            bYes = True
            cmdCheckAllSW.Text = "Uncheck All"
        Else
            bYes = False
            If btnInstall.Text = "Uninstall" Then
                cmdCheckAllSW.Text = "Check All"
            End If
        End If

        With Me.ListView1.Items
            iCount = .Count - 1

            For i = 0 To iCount
                If .Item(i).Font.Bold Then
                    If bYes Then
                        If Not .Item(i).Checked Then
                            .Item(i).ForeColor = Color.Red
                            btnChangeSW.Enabled = True
                            .Item(i).Checked = True

                        End If
                    Else
                        If .Item(i).Checked Then
                            .Item(i).ForeColor = Color.Red
                            btnChangeSW.Enabled = True
                            .Item(i).Checked = False

                        End If
                    End If
                End If
            Next
        End With
        blnInteractive = True
    End Sub

    ''' <summary>
    ''' Same bulk toggle for the bold rows of ListView3, enabling btnChange when any row changes.
    ''' </summary>
    Private Sub cmdCheckAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCheckAll.Click
        Dim i As Integer
        Dim iCount As Integer
        blnInteractive = False

        Dim bYes As Boolean
        If Me.cmdCheckAll.Text = "Check All" Then
            bYes = True
            cmdCheckAll.Text = "Uncheck All"
        Else
            bYes = False
            If btnInstall.Text = "Uninstall" Then
                cmdCheckAll.Text = "Check All"
            End If
        End If

        With Me.ListView3.Items
            iCount = .Count - 1

            For i = 0 To iCount
                If .Item(i).Font.Bold Then
                    If bYes Then
                        If Not .Item(i).Checked Then
                            .Item(i).ForeColor = Color.Red
                            btnChange.Enabled = True
                            .Item(i).Checked = True

                        End If
                    Else
                        If .Item(i).Checked Then
                            .Item(i).ForeColor = Color.Red
                            btnChange.Enabled = True
                            .Item(i).Checked = False

                        End If
                    End If
                End If
            Next
        End With
        blnInteractive = True
    End Sub

    ''' <summary>
    ''' Reloads the rules list, and EndAction then recomputes the status since the rule count may
    ''' have changed.
    ''' </summary>
    Private Sub cmdRefreshRules_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdRefreshRules.Click
        StartAction()
        basSettings.RestoreSettings(ListView2)

        EndAction()
    End Sub
End Class

' Reacts to synchronous item saves in an Exchange store folder by converting or deleting items
' whose class property matches configured rules. OnSyncSave filters each event by its flag bits
' and by the parent folder's name. It then calls RestoreSettings, which reloads the rules from an
' INI file into the public tab-split arrays on every qualifying save. The arrays are walked in
' parallel by index, and the first matching rule with a known action decides what happens to the
' item. OnSyncDelete does nothing.
Option Explicit On 
Imports ChangeMessageClass.ChangeMessageClass

Namespace ChangeMessageClass
Public Class ChangeMessageClassCls
    Inherits System.EnterpriseServices.ServicedComponent
    Implements Exoledb.IExStoreSyncEvents

    ''' <summary>
    ''' Shared state between RestoreSettings and OnSyncSave: index i of strSourceArr, strActionArr
    ''' and strTargetArr holds INI rule i+1, and intUbound is the last index the save loop reads.
    ''' </summary>
    Public strEmailDomain As String
    Public strSpamFolderUrl As String
    Public strTarget As String
    Public strTargetArr() As String
    Public strSource As String
    Public strSourceArr() As String
    Public intUbound As Integer
    Public strAction As String
    Public strActionArr() As String


    Public Const strAppName = "ChangeMessageClass"

    Protected Overrides Sub Construct(ByVal constructString As String)
    End Sub

    Public Sub OnSyncSave(ByVal pEventInfo As Exoledb.IExStoreEventInfo, _
                 ByVal bstrURLItem As String, _
                 ByVal lFlags As Integer) Implements Exoledb.IExStoreSyncEvents.OnSyncSave
        Dim i As Integer
        Dim objDispInfo As Exoledb.IExStoreDispEventInfo
        Dim objItem As ADODB.Record
        Dim strFolderPath As String
        Dim strFolderName As String
        Dim intPosition As Integer

        ' Any runtime error moves on to the next statement, so a failed field read or a missing
        ' INI file leaves strings empty instead of aborting the save.
        On Error Resume Next

        objDispInfo = pEventInfo
        objItem = objDispInfo.EventRecord
        ' Takes the segment before the last separator: ParentURL "x/Mailbox/test/" gives "test",
        ' while "x/test/Sub" also gives "test".
        strFolderPath = Replace(objItem.ParentURL, "/", "\")
        intPosition = InStrRev(strFolderPath, "\")
        strFolderName = ""
        If intPosition > 0 Then
            strFolderPath = Left(strFolderPath, intPosition - 1)
            intPosition = InStrRev(strFolderPath, "\")
            If intPosition > 0 Then
                strFolderName = Trim(Mid(strFolderPath, intPosition + 1)) & ""
            End If
        End If

        ' Acts only when bits &H1000000 and 8 of lFlags are set and bit 2 is clear; other events
        ' pass through untouched.
        If (lFlags And &H1000000) > 0 Then
            If (lFlags And 8) > 0 Then
                If (lFlags And 2) = 0 Then
                    If Len(strFolderName) > 0 Then
                        ' Case-insensitive substring test, so a folder named "MyTest" also
                        ' qualifies.
                        If InStr(1, strFolderName, "test", vbTextCompare) > 0 Then
                            Call RestoreSettings()
                            Dim strContentClass As String
                            ' With two rules the arrays hold three elements, the last empty; that
                            ' element is skipped by the empty-target check.
                            For i = LBound(strSourceArr) To intUbound
                                strSource = strSourceArr(i)
                                strAction = strActionArr(i)
                                strTarget = strTargetArr(i)
                                If strTarget <> "" Then
                                    If strSource <> "" Then
                                        ' Cleared so that, if the read below fails, the value
                                        ' stays empty and the length check skips the comparison.
                                        strContentClass = ""
                                        strContentClass = _
                                        Trim(objItem.Fields("http://schemas.microsoft.com/mapi/proptag/0x001A001E").Value.ToString)


                                        If Len(strContentClass) > 0 Then
                                            ' Exact match ignoring case; a matching rule whose
                                            ' action is neither known word lets later rules still
                                            ' be tried.
                                            If StrComp(strContentClass, strSource, vbTextCompare) = 0 Then

                                                If StrComp(strAction, "Delete", vbTextCompare) = 0 Then
                                                    objItem.DeleteRecord("", False)
                                                    Exit For
                                                ElseIf StrComp(strAction, "convert to", vbTextCompare) = 0 Then
                                                    ' The new value is only committed by Fields.Update
                                                    ' on the next line.
                                                    objItem.Fields("http://schemas.microsoft.com/mapi/proptag/0x001A001E").Value() = strTarget
                                                    objItem.Fields.Update()
                                                    Exit For
                                                End If
                                            End If
                                        End If
                                    End If
                                End If
                            Next i
                        End If
                    End If
                    objItem = Nothing
                End If
            End If

        End If
    End Sub

    Public Sub OnSyncDelete(ByVal pEventInfo As Exoledb.IExStoreEventInfo, _
                 ByVal bstrURLItem As String, _
                 ByVal lFlags As Integer) Implements Exoledb.IExStoreSyncEvents.OnSyncDelete

    End Sub

    Private Sub RestoreSettings()
        Dim SectionName As String
        Dim strOrigMsgClass As String
        Dim strTargetMsgClass As String
        Dim strActionName As String
        Dim i As Integer

        ' Sets the module-level sIniFile in basIniFile, which is then passed to each
        ' ProfileGetItem call.
        sIniFile = ThisApp.AppPath & "\" & strAppName & ".ini"

        SectionName = strAppName & " RuleSet1"
        strSource = ""
        strAction = ""
        strTarget = ""

        ' Rules are numbered from 1 and reading stops at the first number where all three keys are
        ' empty, so a gap ends the list.
        For i = 1 To Short.MaxValue
            strOrigMsgClass = "OrigMsgClass" & i
            strOrigMsgClass = ProfileGetItem(SectionName, strOrigMsgClass, "", sIniFile)

            strActionName = "Action" & i
            strActionName = ProfileGetItem(SectionName, strActionName, "", sIniFile)

            strTargetMsgClass = "TargetMsgClass" & i
            strTargetMsgClass = ProfileGetItem(SectionName, strTargetMsgClass, "", sIniFile)
            If Len(strOrigMsgClass) < 1 And Len(strActionName) < 1 And Len(strTargetMsgClass) < 1 Then
                Exit For
            End If
            ' Each value is followed by a tab, so two rules give "A<tab>B<tab>" and Split returns
            ' three elements.
            strSource = strSource & strOrigMsgClass & vbTab
            strAction = strAction & strActionName & vbTab
            strTarget = strTarget & strTargetMsgClass & vbTab
        Next i

        strTargetArr = Split(strTarget, vbTab)
        intUbound = UBound(strTargetArr)

        strSourceArr = Split(strSource, vbTab)
        strActionArr = Split(strAction, vbTab)
        ' Keeps the loop bound within strSourceArr, since the three strings are split separately
        ' and an INI value containing a tab changes one array's length.
        If intUbound > UBound(strSourceArr) Then
            intUbound = UBound(strSourceArr)
        End If

    End Sub
End Class
End Namespace

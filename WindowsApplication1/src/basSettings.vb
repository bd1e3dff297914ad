Module basSettings

    Private Const SectionName As String = strAppName & " RuleSet1"

    ''' <summary>
    ''' Empties lv and adds a row per rule of ChangeMessageClass.ini beside the program: the rule's
    ''' number, then its original class, action and target. Numbered keys are read from 1 upward
    ''' until the first number with all three empty, as the sink reads them.
    ''' </summary>
    Public Sub RestoreSettings(ByVal lv As ListView)
        Dim i As Integer
        Dim strOrigMsgClass As String
        Dim strActionName As String
        Dim strTargetMsgClass As String
        Dim ListViewItem1 As ListViewItem

        sIniFile = ThisApp.AppPath & "\" & strAppName & ".ini"
        lv.Items.Clear()
        For i = 1 To Short.MaxValue
            strOrigMsgClass = ProfileGetItem(SectionName, "OrigMsgClass" & i, "", sIniFile)
            strActionName = ProfileGetItem(SectionName, "Action" & i, "", sIniFile)
            strTargetMsgClass = ProfileGetItem(SectionName, "TargetMsgClass" & i, "", sIniFile)
            If Len(strOrigMsgClass) < 1 And Len(strActionName) < 1 And Len(strTargetMsgClass) < 1 Then
                Exit For
            End If
            ListViewItem1 = lv.Items.Add(CStr(i))
            ListViewItem1.SubItems.Add(strOrigMsgClass)
            ListViewItem1.SubItems.Add(strActionName)
            ListViewItem1.SubItems.Add(strTargetMsgClass)
        Next i
    End Sub

    ''' <summary>
    ''' Writes each row's three values under the numbers 1 to n. Rows removed since the last save
    ''' stay in the file unless the caller drops the section first.
    ''' </summary>
    Public Sub SaveSettings(ByVal lv As ListView)
        Dim i As Integer

        sIniFile = ThisApp.AppPath & "\" & strAppName & ".ini"
        For i = 1 To lv.Items.Count
            With lv.Items(i - 1)
                ProfileSaveItem(SectionName, "OrigMsgClass" & i, .SubItems(1).Text, sIniFile)
                ProfileSaveItem(SectionName, "Action" & i, .SubItems(2).Text, sIniFile)
                ProfileSaveItem(SectionName, "TargetMsgClass" & i, .SubItems(3).Text, sIniFile)
            End With
        Next i
    End Sub

End Module

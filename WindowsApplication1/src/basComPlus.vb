Imports COMAdmin
Module basComPlus

    Public strLastTxtPriorityText As String
    Public blnTxtPriorityChange As Boolean

Public Function CheckComPlusAppExists(ByVal strAppName As String) As Boolean

    Dim oCatalog As COMAdmin.COMAdminCatalog
    Dim oAppCollection As COMAdmin.COMAdminCatalogCollection
    Dim oAppsItem As COMAdmin.COMAdminCatalogObject
    Dim oCompCollection As COMAdmin.COMAdminCatalogCollection
    Dim oCompCollItem As COMAdmin.COMAdminCatalogObject
    Dim i As Integer
    Dim strAppConstructorString As String = ""
    Dim strFullConstructorString As String


    On Error GoTo ErrorHandler
    ' The result stays False unless the named application is found. An error after the match still
    ' returns True.
    CheckComPlusAppExists = False
    oCatalog = New COMAdmin.COMAdminCatalogClass
    oAppCollection = oCatalog.GetCollection("Applications")  'COM+ application
    oAppCollection.Populate()

    For i = 0 To oAppCollection.Count() - 1
        oAppsItem = oAppCollection.Item(i)         'CollectionName.Item(Index) & getting item at index (Nothing if none present)
        If Not oAppsItem Is Nothing Then
            If StrComp(oAppsItem.Name, strAppName, CompareMethod.Text) = 0 Then
                CheckComPlusAppExists = True
                'This code gets the ConstructorString for the COM+ component.
                oCatalog.RefreshComponents()
                ' The Components collection is read under the application's ID key.
                oCompCollection = oAppCollection.GetCollection("Components", UCase(oAppsItem.Value("ID")))
                oCompCollection.Populate()
                    'If object isn't nothing, we found the AppName and
                    'should only have one matching.
                For Each oCompCollItem In oCompCollection
                    ' A component belongs to the application when its name starts with the
                    ' application name and a dot, e.g. "ChangeMessageClass.X". This prefix test is
                    ' case-sensitive, unlike the name test above.
                    If StrComp(Mid(oCompCollItem.Name, 1, Len(strAppName) + 1), strAppName & ".", CompareMethod.Binary) = 0 Then
                        If oCompCollItem.Value("ConstructionEnabled") = True Then
                            ' Appending "" turns an unset value into an empty string so Len does
                            ' not fail.
                            If Len(oCompCollItem.Value("ConstructorString") & "") > 0 Then
                                strAppConstructorString = CStr(oCompCollItem.Value("ConstructorString"))
                            End If
                        End If
                        Exit For 'Get outta here. The first match is probably the only one in the collection.
                    End If
                Next
                Exit For 'Get outta here we found the appname.
            End If
        End If
    Next i

' Both normal completion and any error reach this point, so the priority box is always refilled.
' Err.Number is non-zero only when an error jumped here.
ErrorHandler:
    strFullConstructorString = Trim(strAppConstructorString) & ""
        'Falls here when the Application is NOT ComPlus enabled, also by executing the 
        'standard install process there is an access error thrown. So setting this value 
        'will force people into selecting localhost, they should be forced at this point 
        'because in this state the app is not currently installed on a remote machine.
    If strFullConstructorString = "" Then
        ' When no constructor string was read, the current box text is kept. If the box is empty,
        ' the default "65535" is used.
        If InstAllForm.txtPriority.Text = "" Then
            strFullConstructorString = "65535"
        Else
            strFullConstructorString = InstAllForm.txtPriority.Text & ""
        End If
    End If

        'turn on the changer which disables quick installs down in the lvp
        'regardless of if a sender is selected 'only ok with lpc and higher
    blnTxtPriorityChange = True
        'change the priority value to the listed one or default one.
    InstAllForm.txtPriority.Text = strFullConstructorString & ""
        'stop the txtPriority_Change() from forcing the quick install disable
    strLastTxtPriorityText = InstAllForm.txtPriority.Text
    blnTxtPriorityChange = False

    'Mop up code.
    oCompCollItem = Nothing
    oCompCollection = Nothing
    oAppsItem = Nothing
    oAppCollection = Nothing
    oCatalog = Nothing

    ' The newest error goes at the top of txtErr, above earlier entries.
    If Err.Number <> 0 Then _
        InstAllForm.txtErr.Text = "[" & Now & "] CheckComPlusAppExists - ERROR: " & _
        Err.Number & " " & Err.Description & vbCrLf & vbCrLf & InstAllForm.txtErr.Text

End Function


''' <summary>
''' Only the first application whose name matches is removed. Matching ignores case, and a missing
''' name changes nothing.
''' </summary>
Public Sub RemoveComPlusApp(ByVal strAppName As String)

    Dim oCatalog As COMAdmin.COMAdminCatalog
    Dim oAppCollection As COMAdmin.COMAdminCatalogCollection
    Dim oAppsItem As COMAdmin.COMAdminCatalogObject
    Dim i As Integer

    On Error GoTo ErrorHandler

    oCatalog = New COMAdmin.COMAdminCatalogClass
    oAppCollection = oCatalog.GetCollection("Applications")  'COM+ application
    oAppCollection.Populate()

    For i = 0 To oAppCollection.Count - 1
        oAppsItem = oAppCollection.Item(i)         'CollectionName.Item(Index) & getting item at index (Nothing if none present)
        If Not oAppsItem Is Nothing Then
            Dim sName As String = oAppsItem.Name
            ' The name is copied first so the item reference is dropped before the collection
            ' changes.
            oAppsItem = Nothing
            If StrComp(sName, strAppName, CompareMethod.Text) = 0 Then
                ' Removing shifts the later indexes down, so the loop must stop after the first
                ' removal.
                oAppCollection.Remove(i)
                ' Without SaveChanges the removal is not written to the catalog.
                oAppCollection.SaveChanges()
                Exit For
            End If
        End If
    Next i

ErrorHandler:

    'Mop up code.
    oAppsItem = Nothing
    oAppCollection = Nothing
    oCatalog = Nothing


    If Err.Number <> 0 Then _
        InstAllForm.txtErr.Text = "[" & Now & "] RemoveComPlusApp - ERROR: " & _
        Err.Number & " " & Err.Description & vbCrLf & vbCrLf & InstAllForm.txtErr.Text

End Sub

Public Sub AddComPlusApp(ByVal strAppName As String, ByVal Ident As String, ByVal Pwd As String, ByVal ConstructorString As String)

    Dim oCatalog As COMAdmin.COMAdminCatalog
    Dim oAppCollection As COMAdmin.COMAdminCatalogCollection
    Dim oAppDispenser As COMAdmin.COMAdminCatalogObject
    Dim oCompCollection As COMAdmin.COMAdminCatalogCollection
    Dim oCompCollItem As COMAdmin.COMAdminCatalogObject

    On Error GoTo ErrorHandler
    oCatalog = New COMAdmin.COMAdminCatalogClass
    oAppCollection = oCatalog.GetCollection("Applications")
    oAppCollection.Populate()

    'Add a new item (application) to the collection
    oAppDispenser = oAppCollection.Add()

    With oAppDispenser
        .Value("Name") = strAppName
        .Value("ApplicationAccessChecksEnabled") = False
    End With
    ' The application must be saved before InstallComponent and CreateServiceForApplication can
    ' find it by name.
    oAppCollection.SaveChanges()

    ' Install the component into your new application
    oCatalog.InstallComponent(strAppName, strAppName & ".dll", "", "")

    'This code will set the ConstructionString for us
    oCatalog.RefreshComponents()
    ' The service starts on demand and runs as the local system account.
    oCatalog.CreateServiceForApplication (strAppName, _
                                              strAppName, _
                                              "SERVICE_DEMAND_START", _
                                              "SERVICE_ERROR_NORMAL", _
                                              "", _
                                              ".\localsystem", _
                                              "", _
                                              False)
    ' An empty ConstructorString leaves construction settings untouched.
    If ConstructorString <> "" Then
        oCompCollection = oAppCollection.GetCollection("Components", UCase(oAppDispenser.Value("ID")))
        oCompCollection.Populate()
        For Each oCompCollItem In oCompCollection
            If StrComp(Mid(oCompCollItem.Name, 1, Len(strAppName) + 1), strAppName & ".", CompareMethod.Binary) = 0 Then
                oCompCollItem.Value("ConstructionEnabled") = True
                oCompCollItem.Value("ConstructorString") = ConstructorString
                ' Only the first component with the matching prefix gets the constructor string.
                oCompCollection.SaveChanges()
                Exit For
            End If
        Next

    End If

ErrorHandler:
    'Mop up code.
    oCompCollItem = Nothing
    oCompCollection = Nothing
    oAppDispenser = Nothing
    oAppCollection = Nothing
    oCatalog = Nothing

    If Err.Number <> 0 Then _
        InstAllForm.txtErr.Text = "[" & Now & "] AddComPlusApp - ERROR: " & _
        Err.Number & " " & Err.Description & vbCrLf & vbCrLf & InstAllForm.txtErr.Text

End Sub
Public Sub RestartComPlusApp(ByVal strAppName As String)


    Dim oCatalog As COMAdmin.COMAdminCatalog
    Dim oAppCollection As COMAdmin.COMAdminCatalogCollection
    Dim oAppsItem As COMAdmin.COMAdminCatalogObject
    Dim i As Integer


    ' Any failure is ignored and nothing is logged. If shutdown fails, start is still attempted.
    On Error Resume Next

    oCatalog = New COMAdmin.COMAdminCatalogClass
    oAppCollection = oCatalog.GetCollection("Applications")  'COM+ application
    oAppCollection.Populate()

    For i = 0 To oAppCollection.Count - 1
        oAppsItem = oAppCollection.Item(i)         'CollectionName.Item(Index) & getting item at index (Nothing if none present)
        If Not oAppsItem Is Nothing Then
            If StrComp(oAppsItem.Name, strAppName, CompareMethod.Text) = 0 Then
                ' Nothing happens when no application matches the name.
                oCatalog.ShutdownApplication(strAppName)
                oCatalog.StartApplication(strAppName)
                Exit For
            End If
        End If
    Next i

    oAppsItem = Nothing
    oAppCollection = Nothing
    oCatalog = Nothing

End Sub

End Module

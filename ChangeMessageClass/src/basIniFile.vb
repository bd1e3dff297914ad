' Wraps the ANSI Win32 private-profile functions to read, write and remove INI keys and sections;
' ChangeMessageClassCls uses only ProfileGetItem.
Option Explicit On 

Module basIniFile
    Private Declare Function GetPrivateProfileString% Lib "kernel32" _
      Alias "GetPrivateProfileStringA" _
      (ByVal lpSectionName As String, _
      ByVal lpKeyName As String, _
      ByVal lpDefault As String, _
      ByVal lpReturnedString As String, _
      ByVal nBuffSize As Integer, _
      ByVal lpFileName As String)

    Private Declare Function WritePrivateProfileString% Lib "kernel32" _
      Alias "WritePrivateProfileStringA" _
      (ByVal lpSectionName As String, _
      <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.LPStr)> ByVal lpKeyName As String, _
      <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.LPStr)> ByVal lpString As String, _
      ByVal lpFileName As String)

    ''' <summary>
    ''' Set by RestoreSettings; the procedures here take the file as a parameter of the same name,
    ''' which shadows this field.
    ''' </summary>
    Public sIniFile As String

    Public Function ProfileGetItem(ByVal sSection As String, ByVal sKeyName As String, ByVal sDefValue As String, ByVal sIniFile As String) As String
        Dim sResult As String
        Dim lResult As Long, lResSize As Long
        ' Reads into a 2048-space buffer and keeps only the character count the API reports as
        ' copied, so longer values are cut short; a missing key yields sDefValue, and a zero count
        ' returns an empty string.
        sResult = Space$(2048)
        lResSize = Len(sResult)
        lResult = GetPrivateProfileString(sSection, sKeyName, sDefValue, sResult, lResSize, sIniFile)
        If lResult > 0 Then
            ProfileGetItem = Left$(sResult, lResult)
        Else
            ProfileGetItem = ""
        End If
    End Function

    Public Sub ProfileSaveItem(ByVal sSection As String, ByVal sKeyName As String, ByVal sValue As String, ByVal sIniFile As String)
        Call WritePrivateProfileString(sSection, sKeyName, sValue, sIniFile)
    End Sub

    Public Sub ProfileDeleteItem(ByVal sSection As String, ByVal sKeyName As String, ByVal sIniFile As String)
        ' A null value string tells the API to remove the key.
        Call WritePrivateProfileString(sSection, sKeyName, vbNullString, sIniFile)
    End Sub

    Public Sub ProfileDeleteSection(ByVal sSection As String, ByVal sIniFile As String)
        ' A null key name tells the API to remove the whole section.
        Call WritePrivateProfileString(sSection, vbNullString, vbNullString, sIniFile)
    End Sub
End Module

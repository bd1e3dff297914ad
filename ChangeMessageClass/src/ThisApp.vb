' Works out, once through shared field initializers, the running assembly's file name, its
' directory and its file version, and exposes them as read-only properties.
Option Explicit On 

Imports System
Imports System.IO

Public Class ThisApp
    Private Shared mExeName As String = Dir(Reflection.Assembly.GetExecutingAssembly.Location, vbNormal)
    Private Shared mPath As String = Reflection.Assembly.GetExecutingAssembly.Location
    ''' <summary>
    ''' Relies on mPath and mExeName being set first; shared initializers run in textual order. For
    ''' "C:\App\X.dll" this yields "C:\App\".
    ''' </summary>
    Private Shared mAppPath As String = System.IO.Path.GetFullPath(Left(mPath, Len(mPath) - Len(mExeName)))
    Private Shared mExeVersion As String = System.Diagnostics.FileVersionInfo.GetVersionInfo( _
                                           System.Reflection.Assembly.GetExecutingAssembly.Location).FileVersion

    Public Shared ReadOnly Property AppPath() As String
        Get
            Return mAppPath
        End Get
    End Property

    Public Shared ReadOnly Property ExeName() As String
        Get
            Return mExeName
        End Get
    End Property

    Public Shared ReadOnly Property ExeVersion() As String
        Get
            Return mExeVersion
        End Get
    End Property

End Class

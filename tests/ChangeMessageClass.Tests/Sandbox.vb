<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Each test starts on a fresh copy of the sample store with an empty COM+ catalog and no rules
''' file, the stand-ins pointed at them as the README's start command does.
''' </summary>
Public MustInherit Class Sandbox
    Implements IDisposable

    Public Const MailboxRoot As String = "http://MAILSRV.example.local/exchange"
    Public Shared ReadOnly BinFolder As String = AppDomain.CurrentDomain.BaseDirectory
    Public Shared ReadOnly IniFile As String = Path.Combine(BinFolder, "ChangeMessageClass.ini")
    Protected ReadOnly Folder As String = Path.Combine(Path.GetTempPath(), "cmc-" & Guid.NewGuid().ToString("N"))
    Protected ReadOnly Store As String = Path.Combine(Folder, "store", "exchange")
    Protected ReadOnly Stubs As String

    Protected Sub New()
        Dim repo As String = BinFolder
        Do Until Directory.Exists(Path.Combine(repo, "stubs", "data"))
            repo = Path.GetDirectoryName(repo.TrimEnd("/"c))
        Loop
        Stubs = Path.Combine(repo, "stubs")
        FileIO.FileSystem.CopyDirectory(Path.Combine(Stubs, "data", "store"), Path.Combine(Folder, "store"))
        Environment.SetEnvironmentVariable("ADODB_STORE_ROOT", Path.Combine(Folder, "store"))
        Environment.SetEnvironmentVariable("ADODB_DIRECTORY_FILE", Path.Combine(Stubs, "data", "directory.txt"))
        Environment.SetEnvironmentVariable("COMADMIN_CATALOG_FILE", Path.Combine(Folder, "catalog.xml"))
        Environment.SetEnvironmentVariable("COMPUTERNAME", "MAILSRV")
        Environment.SetEnvironmentVariable("USERDNSDOMAIN", "example.local")
        Environment.CurrentDirectory = BinFolder
        File.Delete(IniFile)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Directory.Delete(Folder, True)
    End Sub

    ''' <summary>
    ''' Shows InstAllForm's default instance, as the program does, waits for its first load (which
    ''' runs on activation) and hands it to the test, closing it afterwards.
    ''' </summary>
    Protected Sub WithLoadedForm(ByVal test As Action(Of WindowsApplication1.InstAllForm))
        Dim form As WindowsApplication1.InstAllForm = Global.WindowsApplication1.My.Forms.InstAllForm
        Try
            form.Show()
            Dim deadline As Date = Now.AddSeconds(30)
            Do Until form.blnNotFirstTime OrElse Now > deadline
                Application.DoEvents()
                Threading.Thread.Sleep(10)
            Loop
            Assert.True(form.blnNotFirstTime, "the first load did not run")
            test(form)
        Finally
            form.Close()
        End Try
    End Sub

    ''' <summary>Runs answer on the next modal window with this title, once it is shown.</summary>
    Protected Shared Sub OnNextDialog(ByVal title As String, ByVal answer As Action(Of Form))
        Dim timer As New Timer With {.Interval = 100}
        AddHandler timer.Tick, Sub()
                                   Dim dialog As Form = Application.OpenForms.Cast(Of Form)().FirstOrDefault(Function(f) f.Modal AndAlso f.Visible AndAlso f.Text = title)
                                   If dialog IsNot Nothing Then
                                       timer.Dispose()
                                       answer(dialog)
                                   End If
                               End Sub
        timer.Start()
    End Sub

    Protected Shared Sub ClickButton(ByVal dialog As Form, ByVal text As String)
        dialog.Controls.OfType(Of Button)().First(Function(b) b.Text.Replace("&", "") = text).PerformClick()
    End Sub

    Protected Function ItemPath(ByVal mailbox As String, ByVal folder As String, Optional ByVal item As String = "ChangeMessageClass.reg") As String
        Return Path.Combine(Store, mailbox, folder, item)
    End Function
End Class

' Stand-in for the COM+ catalog (COMAdmin), a Windows COM library that can't be had here. The
' catalog is an XML file named by the environment variable COMADMIN_CATALOG_FILE: an element for
' each application, holding an element for each of its components; their attributes are the
' catalog properties.
Imports System.IO
Imports System.Xml.Linq

Public Class COMAdminCatalog
    Public Function GetCollection(ByVal bstrCollName As String) As Object
        Return New COMAdminCatalogCollection(bstrCollName, Nothing)
    End Function

    ''' <summary>Collections read the catalog file on Populate, so there is nothing to refresh.</summary>
    Public Sub RefreshComponents()
    End Sub

    ''' <summary>
    ''' Loads the DLL by the path given (relative to the current folder) and adds to the application
    ''' a component for each public ServicedComponent class, named by its ProgID.
    ''' </summary>
    Public Sub InstallComponent(ByVal bstrApplIdOrName As String, ByVal bstrDLL As String, ByVal bstrTLB As String, ByVal bstrPSDLL As String)
        Dim doc As XDocument = CatalogFile.Load()
        Dim app As XElement = CatalogFile.FindApplication(doc, bstrApplIdOrName)
        Dim dll As String = Path.GetFullPath(bstrDLL)
        For Each t As Type In Reflection.Assembly.LoadFrom(dll).GetExportedTypes()
            If t.IsSubclassOf(GetType(EnterpriseServices.ServicedComponent)) AndAlso Not t.IsAbstract Then
                app.Add(New XElement("Component", New XAttribute("Name", Runtime.InteropServices.Marshal.GenerateProgIdForType(t)), New XAttribute("DLL", dll)))
            End If
        Next
        CatalogFile.Save(doc)
    End Sub

    ''' <summary>
    ''' Only records the service name on the application element; COM+ registers a Windows service
    ''' for the application, while here the start type, account, password and other arguments are
    ''' ignored.
    ''' </summary>
    Public Sub CreateServiceForApplication(ByVal bstrApplicationIDOrName As String, ByVal bstrServiceName As String, ByVal bstrStartType As String, _
                                           ByVal bstrErrorControl As String, ByVal bstrDependencies As String, ByVal bstrRunAs As String, _
                                           ByVal bstrPassword As String, ByVal bDesktopOk As Boolean)
        Dim doc As XDocument = CatalogFile.Load()
        CatalogFile.FindApplication(doc, bstrApplicationIDOrName).SetAttributeValue("Service", bstrServiceName)
        CatalogFile.Save(doc)
    End Sub

    ''' <summary>
    ''' Only checks that the application is in the catalog file, throwing if not; unlike COM+, no
    ''' running process is shut down.
    ''' </summary>
    Public Sub ShutdownApplication(ByVal bstrApplIdOrName As String)
        CatalogFile.FindApplication(CatalogFile.Load(), bstrApplIdOrName)
    End Sub

    ''' <summary>
    ''' Only checks that the application exists; unlike COM+, nothing is started.
    ''' </summary>
    Public Sub StartApplication(ByVal bstrApplIdOrName As String)
        CatalogFile.FindApplication(CatalogFile.Load(), bstrApplIdOrName)
    End Sub
End Class

Public Class COMAdminCatalogClass
    Inherits COMAdminCatalog
End Class

''' <summary>"Applications", or "Components" of the application whose ID is the key.</summary>
Public Class COMAdminCatalogCollection
    Implements IEnumerable

    Private ReadOnly mElementName As String
    Private ReadOnly mApplicationId As String
    Private mDocument As XDocument
    Private mParent As XElement
    Private ReadOnly mItems As New List(Of COMAdminCatalogObject)

    Friend Sub New(ByVal name As String, ByVal applicationId As String)
        mElementName = name.TrimEnd("s"c)
        mApplicationId = applicationId
    End Sub

    Public Sub Populate()
        mDocument = CatalogFile.Load()
        mParent = mDocument.Root
        If mApplicationId IsNot Nothing Then
            mParent = mParent.Elements("Application").First(Function(a) String.Equals(CStr(a.Attribute("ID")), mApplicationId, StringComparison.OrdinalIgnoreCase))
        End If
        mItems.Clear()
        For Each e As XElement In mParent.Elements(mElementName)
            mItems.Add(New COMAdminCatalogObject(e))
        Next
    End Sub

    Public ReadOnly Property Count() As Integer
        Get
            Return mItems.Count
        End Get
    End Property

    Public Function Item(ByVal lIndex As Integer) As Object
        Return mItems(lIndex)
    End Function

    ''' <summary>A new application gets a new ID.</summary>
    Public Function Add() As Object
        Dim e As New XElement(mElementName)
        If mApplicationId Is Nothing Then e.SetAttributeValue("ID", Guid.NewGuid().ToString("B").ToUpper())
        mParent.Add(e)
        mItems.Add(New COMAdminCatalogObject(e))
        Return mItems(mItems.Count - 1)
    End Function

    Public Sub Remove(ByVal lIndex As Integer)
        mItems(lIndex).Element.Remove()
        mItems.RemoveAt(lIndex)
    End Sub

    ''' <summary>
    ''' Returns the number of items held rather than, as in COM+, the number of objects changed.
    ''' </summary>
    Public Function SaveChanges() As Integer
        CatalogFile.Save(mDocument)
        Return mItems.Count
    End Function

    Public Function GetCollection(ByVal bstrCollName As String, ByVal varObjectKey As Object) As Object
        Return New COMAdminCatalogCollection(bstrCollName, CStr(varObjectKey))
    End Function

    Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
        Return mItems.GetEnumerator()
    End Function
End Class

Public Class COMAdminCatalogObject
    Friend ReadOnly Element As XElement

    Friend Sub New(ByVal element As XElement)
        Me.Element = element
    End Sub

    Public ReadOnly Property Name() As Object
        Get
            Return Value("Name")
        End Get
    End Property

    Public Property Value(ByVal bstrPropName As String) As Object
        Get
            Return CStr(Element.Attribute(bstrPropName))
        End Get
        Set(ByVal value As Object)
            Element.SetAttributeValue(bstrPropName, value)
        End Set
    End Property
End Class

Friend Module CatalogFile
    Private Function FileName() As String
        Dim name As String = Environment.GetEnvironmentVariable("COMADMIN_CATALOG_FILE")
        If String.IsNullOrEmpty(name) Then Throw New InvalidOperationException("COMADMIN_CATALOG_FILE names no catalog file.")
        Return name
    End Function

    Friend Function Load() As XDocument
        If File.Exists(FileName()) Then Return XDocument.Load(FileName())
        Return New XDocument(New XElement("Catalog"))
    End Function

    Friend Sub Save(ByVal doc As XDocument)
        doc.Save(FileName())
    End Sub

    Friend Function FindApplication(ByVal doc As XDocument, ByVal name As String) As XElement
        Dim app As XElement = doc.Root.Elements("Application").FirstOrDefault(Function(a) String.Equals(CStr(a.Attribute("Name")), name, StringComparison.OrdinalIgnoreCase))
        If app Is Nothing Then Throw New InvalidOperationException("The application """ & name & """ is not in the COM+ catalog.")
        Return app
    End Function
End Module

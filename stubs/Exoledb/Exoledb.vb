' Stand-in for the mail store's Exoledb type library (a Windows COM library that can't be had
' here): the synchronous event interfaces with only the members that the sink and its caller use.

''' <summary>Implemented by a synchronous store event sink; the store calls it on each save and delete.</summary>
Public Interface IExStoreSyncEvents
    Sub OnSyncSave(ByVal pEventInfo As IExStoreEventInfo, ByVal bstrURLItem As String, ByVal lFlags As Integer)
    Sub OnSyncDelete(ByVal pEventInfo As IExStoreEventInfo, ByVal bstrURLItem As String, ByVal lFlags As Integer)
End Interface

''' <summary>The event information the store hands to the sink.</summary>
Public Interface IExStoreEventInfo
End Interface

''' <summary>The same event information, giving the item being saved as an ADODB.Record.</summary>
Public Interface IExStoreDispEventInfo
    ReadOnly Property EventRecord() As Object
End Interface

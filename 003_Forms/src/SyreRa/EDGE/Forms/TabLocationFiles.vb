Imports SyreRa.EDGE.Data
Imports SyreRa.EDGE.GenericForms.Forms

Namespace SyreRa.EDGE.Forms
''' <summary>
''' Location files tab: the file attachments whose place is a location.
''' </summary>
Public Class TabLocationFiles
    Inherits TabGenericProxyMulti

    Public Sub New(tabName As String)
        MyBase.New(FormatInfo.GetInstance.GetTableFile(), DataTableProxyMulti.SpmTables.None, tabName)
        GetProxy.ShowColumnMaster_All()
        GetProxy.FilterMasterTable_Master("place_type", New List(Of Object) From {FormatInfoEQEDD.TABLE_Location}, True)
    End Sub
End Class
End Namespace

Imports SyreRa.EDGE.Data
Imports SyreRa.EDGE.GenericForms.Forms

Namespace SyreRa.EDGE.Forms
''' <summary>
''' Purge tab: the purge readings with their SPM activities, one row per reading.
''' </summary>
Public Class TabActivitySPM_Purge
    Inherits TabGenericProxyMulti

    Public Sub New()
        MyBase.New(FormatInfoEQEDD.TABLE_Purge, DataTableProxyMulti.SpmTables.Activity, FormatInfo.TAB_NAME_ACTIVITYSPM_PURGE)
        GetProxy.ShowColumnMaster_All()
    End Sub
End Class
End Namespace

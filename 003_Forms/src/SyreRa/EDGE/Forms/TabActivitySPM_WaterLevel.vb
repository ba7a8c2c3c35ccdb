Imports SyreRa.EDGE.Data
Imports SyreRa.EDGE.GenericForms.Forms

Namespace SyreRa.EDGE.Forms
''' <summary>
''' Water level tab: the water level readings with their SPM activities, one row per reading.
''' </summary>
Public Class TabActivitySPM_WaterLevel
    Inherits TabGenericProxyMulti

    Public Sub New()
        MyBase.New(FormatInfoEQEDD.TABLE_WaterLevel, DataTableProxyMulti.SpmTables.Activity, FormatInfo.TAB_NAME_ACTIVITYSPM_WATERLEVEL)
        GetProxy.ShowColumnMaster_All()
    End Sub
End Class
End Namespace

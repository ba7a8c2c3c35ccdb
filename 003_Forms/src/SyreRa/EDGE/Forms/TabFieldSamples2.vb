Imports SyreRa.EDGE.Data
Imports SyreRa.EDGE.GenericForms.Forms

Namespace SyreRa.EDGE.Forms
''' <summary>
''' Field samples as one grid: every column of the field sample table with its SPM samples.
''' </summary>
Public Class TabFieldSamples2
    Inherits TabGenericProxyMulti

    Public Sub New()
        MyBase.New(FormatInfoEQEDD.TABLE_FieldSamples, DataTableProxyMulti.SpmTables.FieldSample, FormatInfo.TAB_NAME_FIELD_SAMPLES_2)
        GetProxy.ShowColumnMaster_All()
    End Sub
End Class
End Namespace

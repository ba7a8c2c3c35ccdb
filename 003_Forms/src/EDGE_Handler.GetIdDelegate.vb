' Adds to the partial handler class a delegate type for any function that derives an integer from
' a data row.
Imports SyreRa.EDGE.BaseObjects
Imports SyreRa.EDGE.Extra
Imports log4net
Imports System.Runtime.CompilerServices
#If Not _MAP_DIRECTLY_TO_DAO_ Then
Imports System.Web.Services
#End If
Imports SyreRa.EDGE.Data
Imports BF = SyreRa.EDGE.BaseForms
Imports SyreRa.EDGE.Forms
Imports SyreRa.EDGE.DAO
Imports SyreRa.EDGE.Security
Imports SyreRa.Common.Caching
Imports Infragistics.Win.UltraWinTabControl
Imports SyreRa.Common.Extensions

Partial Public Class EDGE_Handler
    Inherits SyreRa.EDP.EddCustomHandler


    ''' <summary>
    ''' Any method taking one DataRow and returning Integer can be bound; that method decides how
    ''' the row yields the value.
    ''' </summary>
    Public Delegate Function GetIdDelegate(ByVal eddRow As DataRow) As Integer

#Region "Nested Classes"


#End Region

End Class

Imports System.Data.SqlClient
Imports MIRELIA.Common.DAL.Helpers

Namespace Silos.EventLog_List
''' <summary>
''' Cache entry for usp_System_GetEventLog_List; keyed by EventStatusID, FromDate, ToDate.
''' </summary>
Public Class CacheItem
    Inherits Framework.CacheItem

#Region " Parameters and Linqable Properties "

    Public Property EventStatusID As Integer?
    Public Property FromDate As Date?
    Public Property ToDate As Date?

    ' Create the SQL parameters when required
    Public ReadOnly Property SQLParameters As List(Of SqlParameter)
        Get
            Dim params As New List(Of SqlParameter)
            params.Add(ParameterHelper.CreateParameter("EventStatusID", SqlDbType.Int, ParameterDirection.Input, EventStatusID))
            params.Add(ParameterHelper.CreateParameter("FromDate", SqlDbType.Date, ParameterDirection.Input, FromDate))
            params.Add(ParameterHelper.CreateParameter("ToDate", SqlDbType.Date, ParameterDirection.Input, ToDate))
            Return params
        End Get
    End Property

    ' Create the Linq parameters when required
    Public ReadOnly Property LinqParameters As List(Of SqlParameter)
        Get
            Dim params As New List(Of SqlParameter)
            params.AddRange(SQLParameters)
            Return params
        End Get
    End Property

#End Region

#Region " Constructors "

    Public Sub New()
        ' Do not set defaults here as these are reserved for the "default" cache
    End Sub

    Public Sub New(EventStatusID As Integer?, FromDate As Date?, ToDate As Date?)
        Me.New()
        Me.EventStatusID = EventStatusID
        Me.FromDate = FromDate
        Me.ToDate = ToDate
    End Sub

#End Region

End Class
End Namespace

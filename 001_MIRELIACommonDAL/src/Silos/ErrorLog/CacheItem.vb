Imports System.Data.SqlClient
Imports MIRELIA.Common.DAL.Helpers

Namespace Silos.ErrorLog
''' <summary>
''' Cache entry for usp_System_GetErrorLog; keyed by ErrorLogID, ErrorTypeID, FromDate, ToDate.
''' </summary>
Public Class CacheItem
    Inherits Framework.CacheItem

#Region " Parameters and Linqable Properties "

    Public Property ErrorLogID As Integer?
    Public Property ErrorTypeID As Integer?
    Public Property FromDate As Date?
    Public Property ToDate As Date?

    ' Create the SQL parameters when required
    Public ReadOnly Property SQLParameters As List(Of SqlParameter)
        Get
            Dim params As New List(Of SqlParameter)
            params.Add(ParameterHelper.CreateParameter("ErrorLogID", SqlDbType.Int, ParameterDirection.Input, ErrorLogID))
            params.Add(ParameterHelper.CreateParameter("ErrorTypeID", SqlDbType.Int, ParameterDirection.Input, ErrorTypeID))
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

    Public Sub New(ErrorLogID As Integer?, ErrorTypeID As Integer?, FromDate As Date?, ToDate As Date?)
        Me.New()
        Me.ErrorLogID = ErrorLogID
        Me.ErrorTypeID = ErrorTypeID
        Me.FromDate = FromDate
        Me.ToDate = ToDate
    End Sub

#End Region

End Class
End Namespace

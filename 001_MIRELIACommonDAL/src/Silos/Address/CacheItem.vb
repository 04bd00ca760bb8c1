Imports MIRELIA.Common.DAL.Framework
Imports MIRELIA.Common.DAL.Helpers
Imports System.Data.SqlClient

Namespace Silos.Address
''' <summary>
''' Cache entry for usp_GetAddress, keyed by AddressID alone.
''' </summary>
Public Class CacheItem
    Inherits Framework.CacheItem

#Region " Parameters and Linqable Properties "

    ' Define the filter criteria / linqable properties
    Public Property AddressID As Integer?

    ' Create the SQL parameters when required
    Public ReadOnly Property SQLParameters As List(Of SqlParameter)
        Get
            ' A new list on every read, so each command gets its own parameter objects.
            Dim params As New List(Of SqlParameter)
            params.Add(ParameterHelper.CreateParameter("AddressID", SqlDbType.Int, , AddressID))
            Return params
        End Get
    End Property

    ' Create the Linq parameters when required
    Public ReadOnly Property LinqParameters As List(Of SqlParameter)
        Get
            ' AddressID is the only filter, so this matches SQLParameters.
            Dim params As New List(Of SqlParameter)
            params.AddRange(SQLParameters)
            Return params
        End Get
    End Property

#End Region

#Region " Constructors "

    ''' <summary>
    ''' AddressID stays Nothing here.
    ''' </summary>
    Public Sub New()
        ' Do not set defaults here as these are reserved for the "default" cache
    End Sub

    Public Sub New(AddressID? As Integer)
        Me.AddressID = AddressID
    End Sub

#End Region

End Class
End Namespace

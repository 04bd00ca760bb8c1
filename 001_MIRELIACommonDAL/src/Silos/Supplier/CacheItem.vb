' Holds an optional supplier ID for a cache entry and turns it into SQL parameter lists.
' SQLParameters builds a new one-item list on each read, and LinqParameters copies that list into
' another new list.
Imports System.Data.SqlClient
Imports MIRELIA.Common.DAL.Helpers

Namespace Silos.Supplier

    Public Class CacheItem
        Inherits DAL.Framework.CacheItem

        Public Property SupplierID As Int32?

        Public ReadOnly Property SQLParameters() As List(Of SqlParameter)
            Get
                Dim pDatas As New List(Of SqlParameter)
                ' SupplierID is passed to the helper unchecked, so a Nothing value reaches
                ' CreateParameter as it is.
                pDatas.Add(ParameterHelper.CreateParameter("SupplierID", SqlDbType.Int, ParameterDirection.Input, SupplierID))
                Return pDatas
            End Get
        End Property

        Public ReadOnly Property LinqParameters() As List(Of SqlParameter)
            Get
                Dim pParams As New List(Of SqlParameter)
                ' Copying gives the caller its own list, so adding or removing items here does not
                ' change what SQLParameters returns.
                pParams.AddRange(SQLParameters)
                Return pParams
            End Get
        End Property

        Public Sub New()

            MyBase.New()

        End Sub

        Public Sub New(ByVal SupplierID As Int32?)

            MyBase.New()

            Me.SupplierID = SupplierID

        End Sub

    End Class

End Namespace

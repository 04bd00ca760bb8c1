Imports System.Data.SqlClient
Imports MIRELIA.Common.DAL.Helpers

Namespace Silos.CurrentVersion
''' <summary>
''' Cache entry for usp_System_GetCurrentVersion; the procedure takes no parameters.
''' </summary>
Public Class CacheItem
    Inherits Framework.CacheItem

#Region " Parameters and Linqable Properties "


    ' Create the SQL parameters when required
    Public ReadOnly Property SQLParameters As List(Of SqlParameter)
        Get
            Dim params As New List(Of SqlParameter)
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

#End Region

End Class
End Namespace

' Keeps the database credentials given at construction and exposes ErrorMessageList, a blocking,
' thread-safe collection of error messages that stays Nothing until something assigns it.
Imports MIRELIA.Common.DAL.Framework
Imports MIRELIA.Common.DAL.Interfaces

Partial Public Class DataLayer
    Implements IDataLayer

#Region " Constructors "

    Sub New(ByVal appDbCredentials As AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub

#End Region

#Region "Variables & Properties"

    Public Property ErrorMessageList As Concurrent.BlockingCollection(Of ErrorMessage) Implements IDataLayer.ErrorMessageList

    Private _appDbCredentials As AppDBCredentials

#End Region


End Class

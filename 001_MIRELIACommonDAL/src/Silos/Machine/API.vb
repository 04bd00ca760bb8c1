Imports MIRELIA.Common.DAL.Framework

Namespace Silos.Machine
''' <summary>
''' Provides API access to the Machine caching and SQL Server database layer
''' </summary>
Partial Public Class API

#Region " Instance Properties and Methods "

    ''' <summary>
    ''' The set of credentials that will be used by this instance to connect to the database 
    ''' (only one set of credentials are permitted for any given instance of this class)
    ''' </summary>
    Private ReadOnly _appDbCredentials As AppDBCredentials

    ''' <summary>
    ''' The credentials are fixed when the instance is created, and every Get and Save on this
    ''' instance opens its connection with them.
    ''' </summary>
    Public Sub New(appDbCredentials As AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub

#End Region

#Region " Nested Types "

#End Region

#Region " Events "

#End Region

End Class

#Region " EventArgs classes for passing event information to subscribers "

#End Region

#Region " Class level Events, Enums and EventArgs classes "

#End Region

#Region " Class level Delegates "

#End Region
End Namespace

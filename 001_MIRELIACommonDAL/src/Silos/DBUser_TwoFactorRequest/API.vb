Imports System.Collections.Concurrent
Imports System.Data.SqlClient
Imports MIRELIA.Common.DAL.Constants
Imports MIRELIA.Common.DAL.Framework
Imports MIRELIA.Common.DAL.Helpers
Imports MIRELIA.Common.Helpers
Namespace Silos.DBUser_TwoFactorRequest

    ''' <summary>
    ''' Runs usp_Permissions_ProcessDBUser_TwoFactorRequest for one user. Connection and database
    ''' failures are recorded in the returned ProcResult instead of being thrown, so callers must
    ''' check the result.
    ''' </summary>
    Public Class API

        'a private reference to the credentials for the application DB - used as the controller never interacts directly with other databases
        Private ReadOnly _appDbCredentials As AppDBCredentials

        ''' <summary>
        ''' A field rather than a local because Proc_InfoMessage appends to it. It holds the
        ''' messages of the latest call on this instance.
        ''' </summary>
        Private _infoMessage As Text.StringBuilder

        Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "DBUser_TwoFactorRequest"

        Default Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                ' True only when exactly one item has the id. No match and a duplicate id both
                ' give False.
                Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
            End Get
        End Property

        Public Sub New(appDbCredentials As AppDBCredentials)
            'the appDbCredentials passed as a parameter, although used in this method are held as private, within the API layer
            _appDbCredentials = appDbCredentials
        End Sub

        '---------------------------------------------------------------------------------------------------------------------------------------------------------------
        Public Function Execute(Optional ByVal DBUserID As Integer? = Nothing) As ProcResult

            'define any parameters
            Dim parameters As New List(Of SqlParameter)
            Dim webUserName As String = Nothing

            'ensure the time of the last activity is recorded
            APSV.LastActivityDateTime = DateTime.Now

            ' The outer Finally hides the hourglass even when an exception escapes the inner
            ' block.
            Try
                'define parameters
                parameters.Add(ParameterHelper.CreateParameter("DBUserID", SqlDbType.Int, ParameterDirection.Input, DBUserID))

                'define the procedure
                Dim result = New ProcResult With {.ProcName = "usp_Permissions_ProcessDBUser_TwoFactorRequest",
                                                  .RootName = "DBUser_TwoFactorRequest",
                                                  .Parameters = parameters,
                                                  .ProcType = Enums.ProcType.PROCESS}

                'display the hourglass. Specifically checking if this subscription has been assigned, as most DAL activity performed by this library is done from a background thread, and this would
                'throw an "Cross-thread operation not valid: Control 'xxxxxx' accessed from a thread other than the thread it was created on." error.  This would not be an issue in debug mode,
                'but when running outside of VS it would crash the application.
                APSV.ShowDALHourGlass?.Invoke()

                'setup the connection to the application database
                Dim conn As New Connection

                Dim cmd As New SqlCommand

                'use this to time how long the execution takes
                Dim startTime = DateTime.Now.Ticks

                _infoMessage = New Text.StringBuilder

                Try
                    If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                        ' OpenConn reports failure by its return value. Throwing here sends it
                        ' through the general catch, so it is recorded like any other error.
                        Throw New Exception(conn.ConnectionError)
                    End If

                    ' Set only after a successful open, so cmd.Connection is Nothing whenever the
                    ' open failed.
                    cmd.Connection = conn.Conn
                    cmd.CommandType = CommandType.StoredProcedure
                    cmd.CommandTimeout = APSV.DataLayer.GetQueryTimeout(21146)
                    cmd.CommandText = result.ProcName

                    'get the parameters to pass to the query
                    cmd.Parameters.AddRange(parameters.ToArray)

                    'as we may or may not have any sql output available, we add a handler for the connection method that can be called
                    'whenever there is any output. There is no guarantee we will need this data, but as we may do, it is better (unlike RaiseError in SQL 2000)
                    'to capture all available information for any calling procedure.  It probably will not manifest itself in a friendly manner for system
                    'users, but the code calling this procedure may wish to use EXTERNAL logging to track these issues and fix them.
                    AddHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage

                    'run this as a non query to pick up the scalar value, it may not always be set, so using normal methods
                    'will cause a cast error when the scalar is not an INT
                    cmd.ExecuteNonQuery()

                    result.Finalise(webUserName, startTime, Nothing, Nothing, Nothing, False)

                Catch sqlEx As SqlException
                    ' SqlException must be caught before Exception. Otherwise the general catch
                    ' would take it and pass it to Finalise in the wrong argument.
                    result.Finalise(webUserName, startTime, Nothing, Nothing, sqlEx, False)

                Catch ex As Exception
                    result.Finalise(webUserName, startTime, Nothing, ex, Nothing, False)

                Finally

                    ' This Finally runs on success and failure alike. _infoMessage is renewed
                    ' before the open, so it holds only this call's messages.
                    result.Information = _infoMessage

                    ' Skipped when the open failed, because the handler was never attached.
                    If cmd.Connection IsNot Nothing Then
                        RemoveHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
                    End If

                    ' expire any relevant processes
                    CacheExpiry.ExpireProcessRelatedCache()

                    'call the close and dispose methods to tidy up the connections to the server (this will also ensure transactions are rolled back if no commit performed)
                    If conn IsNot Nothing Then conn.CloseConn()
                    conn.Dispose()
                End Try

                'return the result
                Return result

            Finally
                'hide hourglass
                APSV.HideDALHourGlass?.Invoke()
            End Try

        End Function

        Private Sub Proc_InfoMessage(sender As Object, e As SqlInfoMessageEventArgs)
            _infoMessage.AppendLine(e.Message)
        End Sub

    End Class

End Namespace

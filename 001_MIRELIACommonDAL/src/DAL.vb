' Creates each Silos API object the first time its property on the application service is read,
' building it from the shared DBConnection.AppDbCredentials, and defines the result object that
' data calls fill in. CacheItem carries a fetched DataTable together with cache expiry, timing and
' error details. Its Finalise classifies an error from a SQL exception, another exception, a
' message or a missing web user ID, drops the data, and then logs either the error or a
' performance record. Callers then check Success and the row-count checks, read values through
' GetSingleValue, or build user-facing text from the message members. ParameterHelper builds
' SqlParameters and renders a procedure call with its arguments as an EXEC string, which is used
' in those logs and exceptions. An extension also empties a BlockingCollection.
Imports System.Threading
Imports System.Reflection
Imports Newtonsoft.Json

Partial Public Class AppDBService

#Region "Silos"

    Private _supplier_SimpleList_IsInstantiated As Boolean
    Private _supplier_SimpleList As Silos.Supplier_SimpleList.API
    ''' <summary>
    ''' Creates the API on the first read and returns the same instance on later reads. The flag is
    ''' set on every read, so it records that the property has been read at least once. The
    ''' properties below follow the same pattern.
    ''' </summary>
    Public ReadOnly Property Supplier_SimpleList As Silos.Supplier_SimpleList.API
        Get
            If _supplier_SimpleList Is Nothing Then
                _supplier_SimpleList = New Silos.Supplier_SimpleList.API(DBConnection.AppDbCredentials)
            End If
            _supplier_SimpleList_IsInstantiated = True
            Return _supplier_SimpleList
        End Get
    End Property

    Private _sysDate_IsInstantiated As Boolean
    Private _sysDate As Silos.SysDate.API
    ''' <summary>
    ''' Reports whether SysDate has been read, without creating the API; reading SysDate itself
    ''' would create it and set the flag.
    ''' </summary>
    Public ReadOnly Property SysDate_IsInstantiated As Boolean
        Get
            Return _sysDate_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property SysDate As Silos.SysDate.API
        Get
            If _sysDate Is Nothing Then
                _sysDate = New Silos.SysDate.API(DBConnection.AppDbCredentials)
            End If
            _sysDate_IsInstantiated = True
            Return _sysDate
        End Get
    End Property

    Private _sysDateTime_IsInstantiated As Boolean
    Private _sysDateTime As Silos.SysDateTime.API
    Public ReadOnly Property SysDateTime_IsInstantiated As Boolean
        Get
            Return _sysDateTime_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property SysDateTime As Silos.SysDateTime.API
        Get
            If _sysDateTime Is Nothing Then
                _sysDateTime = New Silos.SysDateTime.API(DBConnection.AppDbCredentials)
            End If
            _sysDateTime_IsInstantiated = True
            Return _sysDateTime
        End Get
    End Property

    Private _timesheet_IsInstantiated As Boolean
    Private _timesheet As Silos.Timesheet.API
    Public ReadOnly Property Timesheet_IsInstantiated As Boolean
        Get
            Return _timesheet_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property Timesheet As Silos.Timesheet.API
        Get
            If _timesheet Is Nothing Then
                _timesheet = New Silos.Timesheet.API(DBConnection.AppDbCredentials)
            End If
            _timesheet_IsInstantiated = True
            Return _timesheet
        End Get
    End Property

    Private _timesheetList_IsInstantiated As Boolean
    Private _timesheetList As Silos.TimesheetList.API
    Public ReadOnly Property TimesheetList_IsInstantiated As Boolean
        Get
            Return _timesheetList_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property TimesheetList As Silos.TimesheetList.API
        Get
            If _timesheetList Is Nothing Then
                _timesheetList = New Silos.TimesheetList.API(DBConnection.AppDbCredentials)
            End If
            _timesheetList_IsInstantiated = True
            Return _timesheetList
        End Get
    End Property


    Private _timesheetSummary_IsInstantiated As Boolean
    Private _timesheetSummary As Silos.TimesheetSummary.API
    Public ReadOnly Property TimesheetSummary_IsInstantiated As Boolean
        Get
            Return _timesheetSummary_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property TimesheetSummary As Silos.TimesheetSummary.API
        Get
            If _timesheetSummary Is Nothing Then
                _timesheetSummary = New Silos.TimesheetSummary.API(DBConnection.AppDbCredentials)
            End If
            _timesheetSummary_IsInstantiated = True
            Return _timesheetSummary
        End Get
    End Property

    Private _title_IsInstantiated As Boolean
    Private _title As Silos.Title.API
    Public ReadOnly Property Title_IsInstantiated As Boolean
        Get
            Return _title_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property Title As Silos.Title.API
        Get
            If _title Is Nothing Then
                _title = New Silos.Title.API(DBConnection.AppDbCredentials)
            End If
            _title_IsInstantiated = True
            Return _title
        End Get
    End Property

    Private _trafficLight_IsInstantiated As Boolean
    Private _trafficLight As Silos.TrafficLight.API
    Public ReadOnly Property TrafficLight_IsInstantiated As Boolean
        Get
            Return _trafficLight_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property TrafficLight As Silos.TrafficLight.API
        Get
            If _trafficLight Is Nothing Then
                _trafficLight = New Silos.TrafficLight.API(DBConnection.AppDbCredentials)
            End If
            _trafficLight_IsInstantiated = True
            Return _trafficLight
        End Get
    End Property

    Private _unauthorisedSession_IsInstantiated As Boolean
    Private _unauthorisedSession As Silos.UnauthorisedSession.API
    Public ReadOnly Property UnauthorisedSession_IsInstantiated As Boolean
        Get
            Return _unauthorisedSession_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property UnauthorisedSession As Silos.UnauthorisedSession.API
        Get
            If _unauthorisedSession Is Nothing Then
                _unauthorisedSession = New Silos.UnauthorisedSession.API(DBConnection.AppDbCredentials)
            End If
            _unauthorisedSession_IsInstantiated = True
            Return _unauthorisedSession
        End Get
    End Property

    Private _websiteAction_IsInstantiated As Boolean
    Private _websiteAction As Silos.WebsiteAction.API
    Public ReadOnly Property WebsiteAction_IsInstantiated As Boolean
        Get
            Return _websiteAction_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property WebsiteAction As Silos.WebsiteAction.API
        Get
            If _websiteAction Is Nothing Then
                _websiteAction = New Silos.WebsiteAction.API(DBConnection.AppDbCredentials)
            End If
            _websiteAction_IsInstantiated = True
            Return _websiteAction
        End Get
    End Property

#End Region

End Class


Namespace Framework

    ''' <summary>
    ''' Holds connection settings as plain properties with no checks. DatabaseID is nullable, so an
    ''' absent ID stays Nothing rather than 0.
    ''' </summary>
    Public Class AppDBCredentials

        Public Property DatabaseID As Integer?
        Public Property APPNAMESPACE As String
        Public Property Server As String
        Public Property ServerShortName As String
        Public Property Database As String
        Public Property UserName As String
        Public Property Password As String
        Public Property IsAzure As Boolean

    End Class

    ''' <summary>
    ''' Holds the outcome of one query: the table in MasterData plus cache expiry, execution time
    ''' and error details. Finalise fills the error and timing fields, and the message members turn
    ''' them into text for logs and users.
    ''' </summary>
    Public Class CacheItem
        Implements IDisposable

        Public Property ProcName As String
        Public Property RootName As String
        Public Property RootDisplayName As String
        Public Property SelectCommand As String
        ''' <summary>
        ''' Only read when SelectCommand is Nothing, to render the EXEC text for ParameterText.
        ''' </summary>
        Public Property Parameters As List(Of SqlClient.SqlParameter)
        Public Property QueryTimeout As Integer
        Public Property MaxRows As Integer?
        Public Property IsMaxRows As Boolean
        ''' <summary>
        ''' Friend, so outside callers reach the rows only through Data, which hands out a copy.
        ''' </summary>
        Friend Property MasterData As DataTable
        Public Property CacheItemID As Long
        Dim _cacheExpiryMins As Integer? = Nothing
        Public Property CacheExpiryMins As Integer?
            Get
                Return _cacheExpiryMins
            End Get
            Set(value As Integer?)
                If value.HasValue Then
                    ' 90 puts ExpiryDateTime 90 minutes from now. Nothing leaves ExpiryDateTime
                    ' unchanged.
                    ExpiryDateTime = Date.Now.AddMinutes(value.Value)
                End If
                _cacheExpiryMins = value
            End Set
        End Property
        Public Property ExpiryDateTime As Date
        Public Property ErrorNumber As Integer?
        Public Property ErrorType As Constants.Enums.ErrorType
        Public Property ErrorTypeName As String
        Public Property ExecutionTime As Integer?
        Private Property ErrorMessageText As String
        ''' <summary>
        ''' DAL errors are named after the root as '{RootName}.Get', e.g. 'Title.Get' for a RootName
        ''' of Title. Other errors and successes use ProcName, or a fixed label when the item ran an
        ''' ad-hoc SelectCommand.
        ''' </summary>
        Public ReadOnly Property EventName() As String
            Get
                If ErrorType = Constants.Enums.ErrorType.DALError OrElse ErrorType = Constants.Enums.ErrorType.DALValidation Then
                    Return $"{RootName}.Get"
                ElseIf SelectCommand Is Nothing Then
                    Return ProcName
                Else
                    Return "Execute SQL Select"
                End If
            End Get
        End Property

        ''' <summary>
        ''' For a procedure call this is the EXEC text rendered by ParameterHelper; for an ad-hoc
        ''' query it is the SQL text itself.
        ''' </summary>
        Public ReadOnly Property ParameterText() As String
            Get
                If SelectCommand Is Nothing Then
                    Return Helpers.ParameterHelper.ParameterText(ProcName, Parameters)
                Else
                    Return SelectCommand
                End If
            End Get
        End Property
        Public ReadOnly Property ExtendedErrorMessage As String
            Get
                Return $"{"An error occurred while"} executing '{EventName}':{vbNewLine}{vbNewLine}{ErrorTypeName}: {ErrorMessageText}"
            End Get
        End Property
        ''' <summary>
        ''' The timeout and missing-procedure cases are checked first and get short messages, and
        ''' the missing-procedure case ignores customErrorPrefix. Any other error shows EventName
        ''' and the raw error text under the prefix, which defaults to the generic getting-data
        ''' wording.
        ''' </summary>
        Public Function UserErrorMessage(Optional customErrorPrefix As String = Nothing) As String
            Dim errPrefix As String = If(customErrorPrefix, $"{"An error occurred while"} getting data")
            If ErrorType = Constants.Enums.ErrorType.SQLTimeout Then
                Return $"{errPrefix}:{vbNewLine}{vbNewLine}* '{ProcName}' timed out"
            ElseIf ErrorMessageText.StartsWith("Could not find stored procedure") Then
                Return $"Stored procedure '{ProcName}' could not be found"
            Else
                Return $"{errPrefix}:{vbNewLine}{vbNewLine}* '{EventName}' failed to execute{vbNewLine}{vbNewLine}{ErrorMessageText}"
            End If
        End Function
        ''' <summary>
        ''' Branches only on IsEmpty, so any non-empty table produces the multiple-records wording.
        ''' The text is therefore only accurate once IsSingleRow has returned False.
        ''' </summary>
        Public ReadOnly Property SingleRowDataErrorMessage As String
            Get
                If IsEmpty Then
                    Return $"A data error occurred while getting a single '{RootDisplayName}' record:{vbNewLine}{vbNewLine}* {ProcName} did not return any data"
                Else
                    Return $"A data error occurred while getting a single '{RootDisplayName}' record:{vbNewLine}{vbNewLine}* {ProcName} returned multiple records"
                End If
            End Get
        End Property
        ''' <summary>
        ''' The empty case returns a fixed message and ignores customErrorPrefix; only the
        ''' multiple-records case uses the prefix.
        ''' </summary>
        Public Function SingleRowUserDataErrorMessage(Optional customErrorPrefix As String = Nothing) As String
            If IsEmpty Then
                Return $"The expected '{RootDisplayName}' record could not be found. It may have been deleted by another user."
            Else
                Dim errPrefix As String = If(customErrorPrefix, $"A data error occurred while getting a single '{RootDisplayName}' record")
                Return $"{errPrefix}:{vbNewLine}{vbNewLine}* {ProcName} returned multiple records"
            End If
        End Function
        Public ReadOnly Property EmptyDataErrorMessage As String
            Get
                Return $"A data error occurred while getting '{RootDisplayName}' record(s):{vbNewLine}{vbNewLine}* {ProcName} did not return any data"
            End Get
        End Property
        ''' <summary>
        ''' With prefix 'Load failed' and RootDisplayName 'Title' this gives 'Load failed:', a blank
        ''' line, then '* No 'Title' record(s) could be found'. With no prefix only that last
        ''' sentence is returned, without the asterisk.
        ''' </summary>
        Public Function EmptyUserDataErrorMessage(Optional customErrorPrefix As String = Nothing) As String
            Dim msg As String = ""
            If Not customErrorPrefix Is Nothing Then
                msg += $"{customErrorPrefix}:{vbNewLine}{vbNewLine}* "
            End If
            msg += $"No '{RootDisplayName}' record(s) could be found"
            Return msg
        End Function
        ''' <summary>
        ''' Returns a copy of the table, so changes the caller makes do not reach MasterData.
        ''' Returns Nothing when there is no table, such as after an error or Dispose.
        ''' </summary>
        Public ReadOnly Property Data As DataTable
            Get
                Return MasterData?.Copy()
            End Get
        End Property
        ''' <summary>
        ''' Depends only on ErrorNumber, which every error branch of Finalise sets. An item never
        ''' finalised with an error counts as successful even when it has no table.
        ''' </summary>
        Public ReadOnly Property Success() As Boolean
            Get
                Return Not ErrorNumber.HasValue
            End Get
        End Property
        ''' <summary>
        ''' True only when ErrorNumber holds 2812; with no error number, Equals returns False.
        ''' </summary>
        Public ReadOnly Property IsProcedureNotFound() As Boolean
            Get
                Return ErrorNumber.Equals(2812)
            End Get
        End Property

        ''' <summary>
        ''' Declared nullable but never returns Nothing: a missing table counts as 0 rows, so
        ''' IsEmpty is True and IsSingleRow is False after an error or Dispose.
        ''' </summary>
        Public ReadOnly Property RowCount() As Integer?
            Get
                If MasterData IsNot Nothing AndAlso MasterData.Rows IsNot Nothing Then
                    Return MasterData.Rows.Count
                End If
                Return 0
            End Get
        End Property
        Public ReadOnly Property IsSingleRow() As Boolean
            Get
                Return RowCount.Equals(1)
            End Get
        End Property
        Public ReadOnly Property IsEmpty() As Boolean
            Get
                Return RowCount.Equals(0)
            End Get
        End Property

        Public Sub New()

        End Sub
        ''' <summary>
        ''' Releases the table; the item counts as empty afterwards.
        ''' </summary>
        Public Sub Dispose() Implements IDisposable.Dispose
            ' The null-conditional call makes a second Dispose a no-op.
            MasterData?.Dispose()
            MasterData = Nothing
        End Sub
        Public Sub New(ByVal table As DataTable)
            MasterData = table
        End Sub

        ''' <summary>
        ''' Assigning through CacheExpiryMins rather than the field also sets ExpiryDateTime when
        ''' expiryMins has a value. With Nothing, ExpiryDateTime keeps the default Date value.
        ''' </summary>
        Public Sub New(ByVal table As DataTable, ByVal id As Long, ByVal expiryMins As Integer?)
            MasterData = table
            CacheItemID = id
            CacheExpiryMins = expiryMins
        End Sub
        ''' <summary>
        ''' Reads fieldName from the first row. A failed item throws first, and with validation on
        ''' any count other than exactly one row throws a ScreenDataException flagged for single-row
        ''' data. With validation off, zero rows give Nothing (the default of T, e.g. 0 for
        ''' Integer), and several rows give the first row's value.
        ''' </summary>
        Public Function GetSingleValue(Of T)(fieldName As String, Optional isValidateSingleRow As Boolean = True) As T
            Try
                If Not Success Then
                    Throw New Structures.ScreenDataException(Me, False, False)
                End If
                If isValidateSingleRow AndAlso Not IsSingleRow Then
                    Throw New Structures.ScreenDataException(Me, True, False)
                End If
                If Not isValidateSingleRow AndAlso MasterData.Rows.Count = 0 Then
                    Return Nothing
                End If
                Return MasterData.Rows(0).Field(Of T)(fieldName)
            Catch ex As Structures.ScreenDataException
                Throw ex
            Catch ex As Exception
                ' Any other failure, such as a missing column or a value Field(Of T) cannot
                ' convert, is wrapped with the field name and the parameter text.
                Throw New Structures.ScreenDataException($"{"An error occurred while"} getting the value of '{fieldName}':{vbNewLine}{vbNewLine}{ex.Message}", False, False, ex, ParameterText)
            End Try
        End Function

        ''' <summary>
        ''' Called once the query has run or failed. Only the first source present is used, in the
        ''' order SQL exception, other exception, error message, then missing web user ID. Each of
        ''' these sets ErrorNumber, drops the table and sets CacheExpiryMins to 0, which through its
        ''' setter moves ExpiryDateTime to now. With none of them, the item keeps its current error
        ''' state and data.
        ''' </summary>
        Friend Sub Finalise(Optional webUserName As String = Nothing, Optional startTimer As Long? = Nothing, Optional errorMessage As String = Nothing, Optional exception As Exception = Nothing, Optional sqlException As SqlClient.SqlException = Nothing, Optional isWebUIDRequired As Boolean = False)

            If sqlException IsNot Nothing Then
                ErrorMessageText = sqlException.Message
                ErrorNumber = sqlException.Number
                CacheExpiryMins = 0
                MasterData = Nothing
                ' Number 50000 with text beginning '*' is classed as SQL validation. Number -2 is
                ' classed as a timeout, which UserErrorMessage turns into its short timed-out
                ' text.
                If sqlException.Number = 50000 AndAlso sqlException.Message.StartsWith("*") Then
                    ErrorType = Constants.Enums.ErrorType.SQLValidation
                    ErrorTypeName = "SQL Validation"
                ElseIf ErrorNumber = -2 Then
                    ErrorType = Constants.Enums.ErrorType.SQLTimeout
                    ErrorTypeName = "SQL Timeout"
                Else
                    ErrorType = Constants.Enums.ErrorType.SQLException
                    ErrorTypeName = "SQL Exception"
                End If
            ElseIf exception IsNot Nothing Then
                ErrorMessageText = exception.Message
                ' HResult always gives ErrorNumber a value, so Success becomes False even though
                ' this error did not come from SQL.
                ErrorNumber = exception.HResult
                CacheExpiryMins = 0
                MasterData = Nothing
                ErrorTypeName = "DAL Error"
                ErrorType = Constants.Enums.ErrorType.DALError
            ElseIf errorMessage IsNot Nothing Then
                ErrorMessageText = errorMessage
                ' -1 is shared by message-based and missing-web-user errors; EventName then
                ' reports '{RootName}.Get' for this branch.
                ErrorNumber = -1
                CacheExpiryMins = 0
                MasterData = Nothing
                ErrorTypeName = "DAL Validation"
                ErrorType = Constants.Enums.ErrorType.DALValidation
            ElseIf isWebUIDRequired Then
                ErrorMessageText = "Access Denied"
                ErrorNumber = -1
                CacheExpiryMins = 0
                MasterData = Nothing
                ErrorTypeName = "Missing WebUID"
                ErrorType = Constants.Enums.ErrorType.MissingWebUID
            End If

            ' startTimer is expected to hold a Date.Now.Ticks reading. Ticks are 100 ns, so a
            ' difference of 25,000,000 ticks gives 2500 ms. The time is computed before logging,
            ' so both log calls below include it.
            If startTimer IsNot Nothing Then
                ExecutionTime = CInt(TimeSpan.FromTicks(Date.Now.Ticks - Convert.ToInt64(startTimer)).TotalMilliseconds)
            End If

            ' Errors are logged with their type, number and text, except for
            ' usp_System_GetErrorType, which returns before logging. Successful stored-procedure
            ' calls are logged as SQLPerformance with row count and time, except for
            ' usp_Permissions_GetDBUser_ForcedLogOut. Ad-hoc SelectCommand queries are not logged
            ' on success.
            If ErrorNumber IsNot Nothing Then
                If ProcName = "usp_System_GetErrorType" Then
                    Return
                End If
                Global.MIRELIA.Common.Helpers.GeneralHelpers.LogError(EventName, CInt(ErrorType), Nothing, ErrorMessageText, Nothing, Nothing, ErrorNumber, Nothing,
                                 ExecutionTime, ParameterText, webUserName, Nothing, Nothing, Nothing)
            ElseIf SelectCommand Is Nothing AndAlso ProcName <> "usp_Permissions_GetDBUser_ForcedLogOut" Then
                Global.MIRELIA.Common.Helpers.GeneralHelpers.LogError(ProcName, Constants.Enums.ErrorType.SQLPerformance, Nothing, Nothing, Nothing, Nothing, Nothing, RowCount, ExecutionTime, ParameterText, webUserName, Nothing, Nothing, Nothing)
            End If
        End Sub

    End Class

End Namespace


Namespace Helpers

    Friend Module Extensions

        ''' <summary>
        ''' Empties the collection by taking and discarding items until Count reaches 0. Items added
        ''' by another thread during the loop are taken as well.
        ''' </summary>
        <Runtime.CompilerServices.Extension>
        Public Sub Clear(Of T)(blockingCollection As Concurrent.BlockingCollection(Of T))
            If blockingCollection Is Nothing Then
                Throw New ArgumentNullException(NameOf(blockingCollection))
            End If
            While blockingCollection.Count > 0
                Dim item As T
                blockingCollection.TryTake(item)
            End While
        End Sub

    End Module

End Namespace


Namespace Helpers

    Public Module ParameterHelper

        Friend Function ParameterText(procName As String, sqlParameters As List(Of SqlClient.SqlParameter)) As String
            Dim sb As New System.Text.StringBuilder
            sb.Append($"EXEC dbo.{procName}")
            If sqlParameters?.Count > 0 Then
                For Each sqlParameter In sqlParameters
                    ' Compares by reference with the first parameter, so only the first one gets
                    ' no leading comma.
                    If Not sqlParameter Is sqlParameters(0) Then
                        sb.Append(",")
                    End If
                    sb.Append(" ")
                    sb.Append($"{sqlParameter.ParameterName}=")
                    If sqlParameter.Value Is DBNull.Value Then
                        sb.Append("NULL")
                    Else
                        Dim text As String
                        If sqlParameter.SqlDbType = SqlDbType.VarChar OrElse sqlParameter.SqlDbType = SqlDbType.NVarChar OrElse sqlParameter.SqlDbType = SqlDbType.Time Then
                            text = $"'{sqlParameter.Value}'"
                        ElseIf sqlParameter.SqlDbType = SqlDbType.Date Then
                            text = $"'{CDate(sqlParameter.Value):yyyy-MM-dd}'"
                        ElseIf sqlParameter.SqlDbType = SqlDbType.DateTime Then
                            text = $"'{CDate(sqlParameter.Value):yyyy-MM-dd HH:mm:ss}'"
                        ElseIf sqlParameter.SqlDbType = SqlDbType.Bit Then
                            text = $"{CInt(sqlParameter.Value)}"
                        Else
                            text = $"{sqlParameter.Value}"
                        End If
                        sb.Append(text)
                    End If
                Next
            End If
            Return sb.ToString
        End Function

        Public Function CreateParameter(fieldName As String, sqlType As SqlDbType, Optional direction As ParameterDirection = ParameterDirection.Input, Optional value As Object = Nothing) As SqlClient.SqlParameter
            Dim sqlParameter As New SqlClient.SqlParameter
            sqlParameter.ParameterName = $"@{fieldName}"
            sqlParameter.Direction = direction
            sqlParameter.SqlDbType = sqlType
            If value Is Nothing Then
                If sqlParameter.SqlDbType.Equals(SqlDbType.Bit) Then
                    sqlParameter.Value = False
                Else
                    sqlParameter.Value = DBNull.Value
                End If
            Else
                sqlParameter.Value = value
            End If
            Return sqlParameter
        End Function

    End Module

End Namespace

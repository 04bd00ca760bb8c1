Imports System.Timers
Imports MIRELIA.Common.DAL.Constants
Imports MIRELIA.Common.DAL.Framework
Imports MIRELIA.Common.DAL.Helpers

Namespace Framework

    <Serializable>
    Public Class ProcResult
        Inherits Proc
        Implements IDisposable, ICloneable

#Region "Constructors"

        ''' <summary>
        ''' DMLItem starts as Nothing, and Dispose checks for that before disposing it.
        ''' </summary>
        Public Sub New()
            MyBase.New()

            'Initialize [DMLItem]
            DMLItem = Nothing
        End Sub

#End Region

#Region " Methods "

        Public Shadows Function Clone() As Object Implements System.ICloneable.Clone
            ' Clone the members that should be copies.
            'Clone the base class
            Return MyBase.Clone()
        End Function

        ''' <summary>
        ''' The same contract as CacheItem.Finalise: only the first supplied cause is recorded, in
        ''' the order sqlException, exception, errorMessage, missing WebUID; Success is set, the call
        ''' is timed from startTimer (Date.Now.Ticks), and the outcome is logged (a success as
        ''' SQLPerformance) unless writeToErrorLog is False.
        ''' </summary>
        Friend Sub Finalise(Optional webUserName As String = Nothing, Optional startTimer As Long? = Nothing, Optional errorMessage As String = Nothing, Optional exception As Exception = Nothing, Optional sqlException As SqlClient.SqlException = Nothing, Optional isWebUIDRequired As Boolean = False, Optional writeToErrorLog As Boolean = True)

            If sqlException IsNot Nothing Then
                ErrorMessageText = sqlException.Message
                ErrorNumber = sqlException.Number
                If sqlException.Number = 50000 AndAlso sqlException.Message.StartsWith("*") Then
                    ErrorType = Enums.ErrorType.SQLValidation
                    ErrorTypeName = "SQL Validation"
                ElseIf ErrorNumber = -2 Then
                    ErrorType = Enums.ErrorType.SQLTimeout
                    ErrorTypeName = "SQL Timeout"
                Else
                    ErrorType = Enums.ErrorType.SQLException
                    ErrorTypeName = "SQL Exception"
                End If
            ElseIf exception IsNot Nothing Then
                ErrorMessageText = exception.Message
                ErrorNumber = exception.HResult
                ErrorTypeName = "DAL Error"
                ErrorType = Enums.ErrorType.DALError
            ElseIf errorMessage IsNot Nothing Then
                ErrorMessageText = errorMessage
                ErrorNumber = -1
                ErrorTypeName = "DAL Validation"
                ErrorType = Enums.ErrorType.DALValidation
            ElseIf isWebUIDRequired Then
                ErrorMessageText = "Access Denied"
                ErrorNumber = -1
                ErrorTypeName = "Missing WebUID"
                ErrorType = Enums.ErrorType.MissingWebUID
            End If
            Success = Not ErrorNumber.HasValue

            If startTimer IsNot Nothing Then
                ExecutionTime = CInt(TimeSpan.FromTicks(Date.Now.Ticks - Convert.ToInt64(startTimer)).TotalMilliseconds)
            End If

            If Not writeToErrorLog Then Return
            If Not Success Then
                Global.MIRELIA.Common.Helpers.GeneralHelpers.LogError(EventName, CInt(ErrorType), Nothing, ErrorMessageText, Nothing, Nothing, ErrorNumber, Nothing,
                                 ExecutionTime, ParameterText, webUserName, Nothing, Nothing, Nothing)
            ElseIf CommandText Is Nothing Then
                Global.MIRELIA.Common.Helpers.GeneralHelpers.LogError(ProcName, Enums.ErrorType.SQLPerformance, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, ExecutionTime, ParameterText, webUserName, Nothing, Nothing, Nothing)
            End If
        End Sub

        Public Function UserErrorMessage(Optional customErrorPrefix As String = Nothing, Optional customValidationPrefix As String = Nothing) As String
            ' A validation is the procedure's (or the DAL's) own message to the user.
            If Not IsNotValidation Then
                Return If(customValidationPrefix Is Nothing, ErrorMessageText, $"{customValidationPrefix}:{vbNewLine}{vbNewLine}{ErrorMessageText}")
            End If
            Dim errPrefix As String = If(customErrorPrefix, $"{"An error occurred while"} {If(ProcType = Enums.ProcType.DELETE, "deleting", "saving")} data")
            If ErrorType = Enums.ErrorType.SQLTimeout Then
                Return $"{errPrefix}:{vbNewLine}{vbNewLine}* '{ProcName}' timed out"
            ElseIf ErrorNumber.Equals(2812) Then
                Return $"Stored procedure '{ProcName}' could not be found"
            Else
                Return $"{errPrefix}:{vbNewLine}{vbNewLine}* '{EventName}' failed to execute{vbNewLine}{vbNewLine}{ErrorMessageText}"
            End If
        End Function

#End Region

#Region "Variables & Properties"

        Public Success As Boolean
        Public IsMaxRows As Boolean

        Public Information As Text.StringBuilder

        ''' <summary>
        ''' NonSerialized: both tables are left out when a result is serialized and come back as
        ''' Nothing.
        ''' </summary>
        <NonSerialized>
        Public MasterData As DataTable
        <NonSerialized>
        Public MasterData_NET As DataSet

        Public ProcType As Enums.ProcType

        Public DMLItem As DMLItem

        Public CacheItemListCount As Integer

        Public Property RootName As String
        ''' <summary>
        ''' The ID the procedure hands back in its InputOutput parameter (a new record's ID).
        ''' </summary>
        Public Property ReturnValue As Integer?
        ''' <summary>
        ''' The SQL text of ExecuteSqlCommand/Script; Nothing for a stored procedure call.
        ''' </summary>
        Public Property CommandText As String
        ''' <summary>
        ''' Keeps the parameter values (passwords) out of ParameterText and so out of the logs.
        ''' </summary>
        Public Property IsHideParameterText As Boolean

        Public Property ErrorNumber As Integer?
        Public Property ErrorType As Enums.ErrorType
        Public Property ErrorTypeName As String
        Public Property ExecutionTime As Integer?
        Private Property ErrorMessageText As String

        Public ReadOnly Property ErrorMessage As String
            Get
                Return ErrorMessageText
            End Get
        End Property

        Public ReadOnly Property EventName As String
            Get
                If ErrorType = Enums.ErrorType.DALError OrElse ErrorType = Enums.ErrorType.DALValidation Then
                    Return $"{RootName}.{StrConv(ProcType.ToString(), VbStrConv.ProperCase)}"
                ElseIf CommandText Is Nothing Then
                    Return ProcName
                Else
                    Return "Execute SQL Command"
                End If
            End Get
        End Property

        Public ReadOnly Property ParameterText As String
            Get
                If IsHideParameterText Then
                    Return If(CommandText Is Nothing, $"EXEC dbo.{ProcName}", Nothing)
                End If
                Return If(CommandText, Helpers.ParameterHelper.ParameterText(ProcName, Parameters))
            End Get
        End Property

        Public ReadOnly Property ExtendedErrorMessage As String
            Get
                Return $"{"An error occurred while"} executing '{EventName}':{vbNewLine}{vbNewLine}{ErrorTypeName}: {ErrorMessageText}"
            End Get
        End Property

        ''' <summary>
        ''' True for a failure that is not an SQL or DAL validation; the screens log those.
        ''' </summary>
        Public ReadOnly Property IsNotValidation As Boolean
            Get
                Return Not Success AndAlso ErrorType <> Enums.ErrorType.SQLValidation AndAlso ErrorType <> Enums.ErrorType.DALValidation
            End Get
        End Property

        ''' <summary>
        ''' An SQL validation that reports a row version conflict: the record was changed by
        ''' another user since it was read.
        ''' </summary>
        Public ReadOnly Property HasRowVersionValidation As Boolean
            Get
                Return ErrorType = Enums.ErrorType.SQLValidation AndAlso ErrorMessageText.Replace(" ", "").IndexOf("RowVersion", StringComparison.OrdinalIgnoreCase) >= 0
            End Get
        End Property

        Public ReadOnly Property HasInformation As Boolean
            Get
                Return Information IsNot Nothing AndAlso Information.Length > 0
            End Get
        End Property

        Public ReadOnly Property InformationString As String
            Get
                Return Information?.ToString()
            End Get
        End Property

#End Region

#Region " IDisposable Support "

        Private disposedValue As Boolean

        ''' <summary>
        ''' This level's tables and DMLItem are released first, then MyBase.Dispose clears
        ''' Parameters and disposes CacheItem. Each level keeps its own private disposedValue, so a
        ''' repeated Dispose still reaches the base call, where that level's own guard stops it.
        ''' </summary>
        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            If Not Me.disposedValue Then
                If disposing Then
                    ' dispose managed resources
                    MasterData?.Dispose()

                    If MasterData_NET IsNot Nothing Then MasterData_NET.Dispose()

                    If DMLItem IsNot Nothing Then DMLItem.Dispose()
                End If
            End If

            ' dispose unmanaged resources

            Me.disposedValue = True

            MyBase.Dispose(disposing)
        End Sub

#Region " IDisposable Support "

        ' DO NOT CHANGE THIS CODE.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
        Public Overloads Sub Dispose() Implements IDisposable.Dispose
            ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub

#End Region

#End Region

    End Class

End Namespace

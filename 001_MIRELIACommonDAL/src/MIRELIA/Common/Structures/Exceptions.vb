Imports MIRELIA.Common.DAL
Imports MIRELIA.Common.DAL.Framework

Namespace Global.MIRELIA.Common.Structures

    ''' <summary>
    ''' Thrown by screens (and CacheItem.GetSingleValue) when data cannot be shown: a failed
    ''' CacheItem, a CacheItem that is not the single row expected, a data error, or a failed
    ''' custom method. The screens hand its fields to SetAbortAndClose.
    ''' </summary>
    Public Class ScreenDataException
        Inherits Exception

        Public ReadOnly Property ErrorType As DAL.Constants.Enums.ErrorType
        Public ReadOnly Property UserErrorMessage As String
        Public ReadOnly Property ParameterText As String

        ''' <summary>
        ''' isNoRowError: the item is not the single row expected. isEmptyDataError: the item has
        ''' no rows. Otherwise the item failed.
        ''' </summary>
        Public Sub New(cacheItem As CacheItem, Optional isNoRowError As Boolean = False, Optional isEmptyDataError As Boolean = False)
            MyBase.New(If(isNoRowError, cacheItem.SingleRowDataErrorMessage, If(isEmptyDataError, cacheItem.EmptyDataErrorMessage, cacheItem.ExtendedErrorMessage)))
            ErrorType = If(isNoRowError OrElse isEmptyDataError, DAL.Constants.Enums.ErrorType.ScreenDataError, DAL.Constants.Enums.ErrorType.ScreenCacheItemError)
            UserErrorMessage = If(isNoRowError, cacheItem.SingleRowUserDataErrorMessage(), If(isEmptyDataError, cacheItem.EmptyUserDataErrorMessage(), cacheItem.UserErrorMessage()))
            ParameterText = cacheItem.ParameterText
        End Sub

        Public Sub New(message As String, isNoRowError As Boolean, isDataError As Boolean, Optional innerException As Exception = Nothing, Optional parameterText As String = Nothing)
            MyBase.New(message, innerException)
            ErrorType = If(isNoRowError OrElse isDataError, DAL.Constants.Enums.ErrorType.ScreenDataError, DAL.Constants.Enums.ErrorType.ScreenUnhandledException)
            UserErrorMessage = message
            Me.ParameterText = parameterText
        End Sub

        Public Sub New(customMethodResult As ICustomMethodResult)
            MyBase.New(customMethodResult.Message)
            Dim result = TryCast(customMethodResult, CustomMethodResultBase)
            ErrorType = If(result?.ErrorType, DAL.Constants.Enums.ErrorType.CustomMethodUnhandledError)
            UserErrorMessage = customMethodResult.UserMessage
            ParameterText = result?.ParameterText
        End Sub

    End Class

    ''' <summary>
    ''' Thrown when a report or e-mail cannot get its data: the CacheItem failed, or is not the
    ''' single row expected (isNoRowError), or is empty (isEmptyDataError).
    ''' </summary>
    Public Class CacheItemException
        Inherits Exception

        Public ReadOnly Property UserErrorMessage As String
        Public ReadOnly Property ParameterText As String

        Public Sub New(cacheItem As CacheItem, Optional isNoRowError As Boolean = False, Optional isEmptyDataError As Boolean = False)
            MyBase.New(If(isNoRowError, cacheItem.SingleRowDataErrorMessage, If(isEmptyDataError, cacheItem.EmptyDataErrorMessage, cacheItem.ExtendedErrorMessage)))
            UserErrorMessage = If(isNoRowError, cacheItem.SingleRowUserDataErrorMessage(), If(isEmptyDataError, cacheItem.EmptyUserDataErrorMessage(), cacheItem.UserErrorMessage()))
            ParameterText = cacheItem.ParameterText
        End Sub

    End Class

End Namespace

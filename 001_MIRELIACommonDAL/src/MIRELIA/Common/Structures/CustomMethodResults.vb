Imports MIRELIA.Common.DAL
Imports MIRELIA.Common.DAL.Framework

Namespace Global.MIRELIA.Common.Structures

    ''' <summary>
    ''' The values every custom method result carries; the classes below only fill them in.
    ''' ErrorType and ParameterText go on to a ScreenDataException built from the result.
    ''' </summary>
    Public MustInherit Class CustomMethodResultBase
        Implements ICustomMethodResult

        Protected Sub New(success As Boolean, hasError As Boolean, message As String, userMessage As String, isScreenDataException As Boolean,
                          Optional errorType As DAL.Constants.Enums.ErrorType = Nothing, Optional parameterText As String = Nothing,
                          Optional isSingleRowDataError As Boolean = False, Optional isEmptyDataError As Boolean = False)
            Me.Success = success
            Me.HasError = hasError
            Me.Message = message
            Me.UserMessage = userMessage
            Me.IsScreenDataException = isScreenDataException
            Me.ErrorType = errorType
            Me.ParameterText = parameterText
            Me.IsSingleRowDataError = isSingleRowDataError
            Me.IsEmptyDataError = isEmptyDataError
        End Sub

        Public ReadOnly Property Message As String Implements ICustomMethodResult.Message
        Public ReadOnly Property UserMessage As String Implements ICustomMethodResult.UserMessage
        Public ReadOnly Property Success As Boolean Implements ICustomMethodResult.Success
        Public ReadOnly Property HasError As Boolean Implements ICustomMethodResult.HasError
        Public ReadOnly Property IsSingleRowDataError As Boolean Implements ICustomMethodResult.IsSingleRowDataError
        Public ReadOnly Property IsEmptyDataError As Boolean Implements ICustomMethodResult.IsEmptyDataError
        Public ReadOnly Property IsScreenDataException As Boolean Implements ICustomMethodResult.IsScreenDataException
        Public ReadOnly Property ErrorType As DAL.Constants.Enums.ErrorType
        Public ReadOnly Property ParameterText As String

        Public ReadOnly Property HasMessage As Boolean Implements ICustomMethodResult.HasMessage
            Get
                Return Not String.IsNullOrEmpty(UserMessage)
            End Get
        End Property

    End Class

    Public Class CustomMethodSuccess
        Inherits CustomMethodResultBase
        Public Sub New()
            MyBase.New(True, False, Nothing, Nothing, False)
        End Sub
    End Class

    ''' <summary>
    ''' The user cancelled; nothing to show.
    ''' </summary>
    Public Class CustomMethodCancel
        Inherits CustomMethodResultBase
        Public Sub New()
            MyBase.New(False, False, Nothing, Nothing, False)
        End Sub
    End Class

    ''' <summary>
    ''' A message for the user; the screen stays open.
    ''' </summary>
    Public Class CustomMethodValidation
        Inherits CustomMethodResultBase
        Public Sub New(message As String)
            MyBase.New(False, False, message, message, False)
        End Sub
    End Class

    ''' <summary>
    ''' A failure. A failed CacheItem, a failed ProcResult that is not a validation, and an
    ''' exception's message abort the screen; a ProcResult validation and a helper's critical
    ''' error are shown to the user.
    ''' </summary>
    Public Class CustomMethodError
        Inherits CustomMethodResultBase

        Public Sub New(cacheItem As CacheItem, Optional fileName As String = Nothing, Optional methodName As String = Nothing)
            MyBase.New(False, True, cacheItem.ExtendedErrorMessage, cacheItem.UserErrorMessage(), True, DAL.Constants.Enums.ErrorType.CustomMethodCacheItemError, cacheItem.ParameterText)
        End Sub

        Public Sub New(procResult As ProcResult)
            MyBase.New(False, True, procResult.ExtendedErrorMessage, procResult.UserErrorMessage(), procResult.IsNotValidation, DAL.Constants.Enums.ErrorType.CustomMethodProcResultError, procResult.ParameterText)
        End Sub

        Public Sub New(jobHelperResult As JobHelperResult)
            MyBase.New(False, True, jobHelperResult.CriticalErrorMessage, jobHelperResult.CriticalErrorMessage, False, DAL.Constants.Enums.ErrorType.CustomMethodDataError)
        End Sub

        Public Sub New(message As String)
            MyBase.New(False, True, message, message, True, DAL.Constants.Enums.ErrorType.CustomMethodUnhandledError)
        End Sub

    End Class

    ''' <summary>
    ''' The CacheItem did not hold the single row expected; aborts the screen.
    ''' </summary>
    Public Class CustomMethodSingleRowDataError
        Inherits CustomMethodResultBase
        Public Sub New(cacheItem As CacheItem, Optional fileName As String = Nothing, Optional methodName As String = Nothing)
            MyBase.New(False, True, cacheItem.SingleRowDataErrorMessage, cacheItem.SingleRowUserDataErrorMessage(), True, DAL.Constants.Enums.ErrorType.CustomMethodDataError, cacheItem.ParameterText,
                       isSingleRowDataError:=True, isEmptyDataError:=cacheItem.IsEmpty)
        End Sub
    End Class

End Namespace

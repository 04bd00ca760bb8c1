Imports CloudStreet.WinForms.Helpers
Imports MIRELIA.Common.DAL.Constants
Imports MIRELIA.Common.Helpers

Namespace Global.MIRELIA.Main.BaseForms
''' <summary>
''' The program's main window. The framework's main form opens, shows and closes the screens; this
''' class adds what the screens call on it: the header colours, the logging of screen errors through
''' the data layer's error log, and the menu counts. The screens reach it as MainForm,
''' My.Forms.MainForm and MAINFORMSV (the default instance) and as App.MainForm.
''' </summary>
Public Class MainForm
    Inherits CloudStreet.WinForms.Base.BaseMainForm

#Region "Properties"

    ''' <summary>
    ''' Back colour of every screen header (its text takes the main window's ForeColor).
    ''' </summary>
    Public Property ApplicationColor As Color = SystemColors.ActiveCaption

#End Region

#Region "Screen Errors"

    ''' <summary>
    ''' Ends a screen that has set its abort flag: logs what it passed to SetAbortAndClose, tells
    ''' the user and closes the screen. sourceFile, methodName and resumeId name the place of the
    ''' error and go into the log's details.
    ''' </summary>
    Public Sub ScreenCriticalError(config As CloudStreet.WinForms.Base.Configuration, Optional resumeId As String = Nothing, Optional sourceFile As String = Nothing, Optional methodName As String = Nothing)
        Dim errorTypeID As Integer = config.AbortErrorType
        Dim message As String = config.AbortMessage
        Dim parameterText As String = config.AbortParameterText
        Dim userErrorMessage As String = config.AbortUserErrorMessage

        ' SetAbortAndClose(ex) records only the exception; a ScreenDataException carries the rest.
        Dim dataException = TryCast(config.AbortException, Common.Structures.ScreenDataException)
        If dataException IsNot Nothing Then
            errorTypeID = dataException.ErrorType
            message = dataException.Message
            parameterText = dataException.ParameterText
            userErrorMessage = dataException.UserErrorMessage
        End If
        If errorTypeID = 0 Then errorTypeID = ErrorType.ScreenUnhandledException
        If message Is Nothing AndAlso config.AbortException IsNot Nothing Then message = config.AbortException.Message

        GeneralHelpers.LogError(config.GetType().Namespace, errorTypeID, userErrorMessage, message, ErrorPlace(sourceFile, methodName, resumeId), config.AbortException, Nothing, Nothing, Nothing, parameterText)

        MessageBoxHelper.ShowOK(If(userErrorMessage, $"An unexpected error occurred in '{config.ScreenTitle}'. The error has been logged and the screen will now close."), False)
        CloseScreen(config)
    End Sub

    ''' <summary>
    ''' Logs a save or process whose result failed other than by validation; the caller tells the user.
    ''' </summary>
    Public Sub LogScreenProcResultError(result As Common.DAL.Framework.ProcResult, Optional sourceFile As String = Nothing, Optional methodName As String = Nothing)
        GeneralHelpers.LogError(result.ProcName, ErrorType.ScreenProcResultError, result.UserErrorMessage(Nothing, Nothing), result.ErrorMessage, ErrorPlace(sourceFile, methodName, Nothing))
    End Sub

    ''' <summary>
    ''' Logs an exception thrown by a screen's custom method (e.g. a report export); the caller tells
    ''' the user where it needs to.
    ''' </summary>
    Public Sub LogCustomMethodException(ex As Exception, Optional sourceFile As String = Nothing, Optional methodName As String = Nothing)
        Dim cacheItemException = TryCast(ex, Common.Structures.CacheItemException)
        If cacheItemException IsNot Nothing Then
            GeneralHelpers.LogError("Custom Method Cache Item Error", ErrorType.CustomMethodCacheItemError, cacheItemException.UserErrorMessage, ex.Message, ErrorPlace(sourceFile, methodName, Nothing), ex)
        Else
            GeneralHelpers.LogError("Custom Method Exception", ErrorType.CustomMethodUnhandledError, Nothing, ex.Message, ErrorPlace(sourceFile, methodName, Nothing), ex)
        End If
    End Sub

    ''' <summary>
    ''' Logs a fault found by the screen's own checks (e.g. a button with no valid action).
    ''' </summary>
    Public Sub LogScreenRuntimeError(message As String)
        GeneralHelpers.LogError("Screen Runtime Error", ErrorType.ScreenRuntimeError, Nothing, message)
    End Sub

    Private Shared Function ErrorPlace(sourceFile As String, methodName As String, resumeId As String) As String
        Return String.Join(vbNewLine, {sourceFile, methodName, resumeId}.Where(Function(part) part IsNot Nothing))
    End Function

#End Region

#Region "Menu"

    ''' <summary>
    ''' Has the data layer's menu count handler recount every menu option, then clears the flag
    ''' that asked for it.
    ''' </summary>
    Public Sub RefreshMenuItems()
        APSV.IsRefreshMenuCount = False
        For Each menuOption In TopMenu.MenuOptions
            APSV.RefreshMenuCount(menuOption.Name)
        Next
    End Sub

#End Region

End Class
End Namespace

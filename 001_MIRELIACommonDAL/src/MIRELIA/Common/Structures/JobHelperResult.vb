Imports MIRELIA.Common.Helpers

Namespace Global.MIRELIA.Common.Structures

    ''' <summary>
    ''' Result of a helper or job step. A helper that succeeds returns Nothing, which gives a
    ''' default value with no critical error.
    ''' </summary>
    Public Structure JobHelperResult

        Public Sub New(criticalErrorMessage As String, Optional information As String = Nothing, Optional isWarning As Boolean = False, Optional uploadStatus As BlobStorageHelper.UploadStatus? = Nothing)
            Me.CriticalErrorMessage = criticalErrorMessage
            Me.Information = information
            Me.UploadStatus = uploadStatus
        End Sub

        Public ReadOnly Property CriticalErrorMessage As String
        Public ReadOnly Property Information As String
        Public ReadOnly Property UploadStatus As BlobStorageHelper.UploadStatus?

        Public ReadOnly Property IsCriticalError As Boolean
            Get
                Return CriticalErrorMessage IsNot Nothing
            End Get
        End Property

    End Structure

End Namespace

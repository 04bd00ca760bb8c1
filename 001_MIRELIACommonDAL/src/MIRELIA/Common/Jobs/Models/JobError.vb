' Holds one job error message and whether it is critical, with critical defaulting to False when
' not given.
Imports MIRELIA.Common.DAL
Namespace Global.MIRELIA.Common.Jobs.Models
Public Class JobError
   Public Property ErrorMessage As String
   Public Property IsCriticalError As Boolean

   Public Sub New(errorMessage As String, Optional isCriticalError As Boolean = False)
      Me.ErrorMessage = errorMessage
      Me.IsCriticalError = isCriticalError
   End Sub
End Class
End Namespace

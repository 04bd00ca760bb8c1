Imports MIRELIA.Common.DAL.Framework

Namespace Interfaces

    Public Interface IDataLayer
        ''' <summary>
        ''' A BlockingCollection, so several threads can add error records at once.
        ''' </summary>
        Property ErrorMessageList As Concurrent.BlockingCollection(Of ErrorMessage)
    End Interface

End Namespace

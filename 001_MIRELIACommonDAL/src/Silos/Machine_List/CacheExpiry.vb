' Declares an empty class with no members in the Machine_List namespace.
Namespace Silos.Machine_List

    Public Class CacheExpiry

    End Class
End Namespace

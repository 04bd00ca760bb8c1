' Declares empty CacheExpiry classes with no members in the SysDate and TimesheetList namespaces.
Namespace Silos.SysDate
Public Class CacheExpiry

End Class
End Namespace

Namespace Silos.TimesheetList
Public Class CacheExpiry

End Class
End Namespace

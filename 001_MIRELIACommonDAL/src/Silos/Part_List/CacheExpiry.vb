Namespace Silos.Part_List
''' <summary>
''' Defines how MIRELIA data cache entries will expire
''' </summary>
Public Class CacheExpiry
End Class
End Namespace

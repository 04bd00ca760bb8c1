' Declares a public class in this namespace that has no members.
Option Explicit On
Option Strict On

Namespace Silos.SalesOrderLine_AncillaryList
Public Class CacheExpiry
End Class
End Namespace

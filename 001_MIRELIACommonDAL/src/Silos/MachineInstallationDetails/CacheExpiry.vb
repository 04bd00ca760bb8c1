Imports MIRELIA.Common.Helpers
Imports MIRELIA.Common.DAL.Helpers

Namespace Silos.MachineInstallationDetails

''' <summary>
''' Empty by design. Running this proc clears no other caches.
''' </summary>
Public Class CacheExpiry
  'Note: No, this is not a mistake. We do not expire proc related cache for this proc.

End Class
End Namespace

' Declares no members; MachineIssue's cache is cleared from MachineInstallation's expiry.
Namespace Silos.MachineIssue
	Public Class CacheExpiry

	End Class
End Namespace

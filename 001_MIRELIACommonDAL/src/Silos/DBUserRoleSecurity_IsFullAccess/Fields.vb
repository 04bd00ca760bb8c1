' Column names for the two lookup parameters, each equal to its name.
Namespace Silos.DBUserRoleSecurity_IsFullAccess

  Public Module Fields

    Public SECURITYGROUPID As String = "SECURITYGROUPID"
    Public USERROLEID As String = "USERROLEID"

  End Module

End Namespace

' Column names for role-security rows; each public string holds its own name as text.
Namespace Silos.DBUserRoleSecurity

  Public Module Fields

    Public USERROLESECURITYID As String = "USERROLESECURITYID"
    Public PERMISSIONTYPEID As String = "PERMISSIONTYPEID"
    Public SECURITYGROUPNAME As String = "SECURITYGROUPNAME"
    Public USERROLENAME As String = "USERROLENAME"

  End Module

End Namespace

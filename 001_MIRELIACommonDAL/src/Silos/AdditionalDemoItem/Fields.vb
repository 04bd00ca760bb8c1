' Public string fields ADDITIONALDEMOITEMID, ADDITIONALDEMOITEMNAME and JOBID, each holding its
' own name.
Imports MIRELIA.Common.DAL.Framework.DataItem

Namespace Silos.AdditionalDemoItem


Public Module Fields
    Public ADDITIONALDEMOITEMID As String = "ADDITIONALDEMOITEMID"
    Public ADDITIONALDEMOITEMNAME As String = "ADDITIONALDEMOITEMNAME"
    Public JOBID As String = "JOBID"


End Module

End Namespace

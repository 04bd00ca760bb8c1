' Sets the shared APSV flags: web mode from the caller, live build always on.
Imports MIRELIA.Common.DAL
Namespace Global.MIRELIA.Common
Public Module CustomSV

    Public Sub InitialiseAPSV(Optional fromWeb As Boolean = False)
        MIRELIA.Common.Helpers.APSV.IsWeb = fromWeb
        ' Set regardless of fromWeb.
        MIRELIA.Common.Helpers.APSV.IsLiveBuild = True
    End Sub

End Module
End Namespace

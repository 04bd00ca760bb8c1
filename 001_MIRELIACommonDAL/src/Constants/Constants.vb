Namespace Constants

    ''' <summary>
    ''' Const values are copied into calling assemblies when they are built, so a changed
    ''' SYSTEM_TEXT_FOR_NULL_VALUES only reaches callers once they are rebuilt. The ReadOnly date
    ''' below is read at run time instead.
    ''' </summary>
    Public Class Constants
        ' ****************************************************************************************************************************************************************
        ' DO NOT CHANGE THIS VALUE!
        ' When the user changes their culture setting, the CultureChangedDateTime value is updated.
        ' This date/time is used to determine if the user's session is valid.
        ' If the CultureChangedDateTime value is less than the permitted session creation date/time (the session creation date/time is encrypted and held in the authentication cookie),
        ' then the session is invalid, and the user is forced to log in.
        '
        ' Find usages of CultureChangedDateTime in the code to see how it's used.
        Public Shared ReadOnly INVALID_CULTURE_CHANGE_DATETIME As New Date(1970, 1, 1, 0, 0, 0) ' IMPORTANT : DO NOT CHANGE THIS VALUE!
        ' ****************************************************************************************************************************************************************
        ' DO NOT CHANGE THIS VALUE!
        ' This constant is used as a placeholder for tables with a nullable [sysUser_ID] column WHERE this column is a FOREIGN KEY (FK) to the [sysUser].[sysUser_ID] column.
        ' This is necessary as the GET functions returns a [_strErrorMessage] of 'null' from LINQ (i.e. an explicit null value) and
        ' [_strErrorMessage] of 'system' is used in place of explicit null values (which are only permitted for NULLABLE columns)
        ' (NOTE: Not only 'null', but also blanks, <Nothing> and <DBNull.Value> are converted to 'system').
        Public Const SYSTEM_TEXT_FOR_NULL_VALUES As String = "SYSTEM" ' IMPORTANT : DO NOT CHANGE THIS VALUE!

    End Class

End Namespace

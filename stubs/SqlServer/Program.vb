' Stand-in for SQL Server (see README): entry point, filled by its issue.
Module Program
    Sub Main()
    End Sub
End Module

' Holds the nested enumerations for how a database call is processed (SQL or EF), which kind of
' error message applies, and what sort of procedure is run.
Namespace Constants

    Public Class Enums

        Public Enum DatabaseProcessingType
            SQL
            EF
        End Enum

        Public Enum ErrorMessageType
            UNSPECIFIED
            DUPLICATE_RECORD
            DATABASE_FOREIGN_KEY_VIOLATION
            DATABASE_FOREIGN_KEY_VIOLATION_TABLE_LIST
            EMAIL_ERROR
            NO_DATA
        End Enum

        Public Enum ProcType
            GET_CACHE
            PROCESS
            DML
        End Enum
    End Class

End Namespace

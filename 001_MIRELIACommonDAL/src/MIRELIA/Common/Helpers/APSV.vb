Imports MIRELIA.Common.DAL
Imports MIRELIA.Common.DAL.Framework

Namespace Global.MIRELIA.Common.Helpers

    ''' <summary>
    ''' Application-wide values: the process-wide data layer and the hooks the host program sets
    ''' (hour-glasses, max-rows handling, menu count refresh).
    ''' </summary>
    Public Module APSV

#Region "Variables & Properties"

        Public Property DataLayer As AppDBService

        Public Property AppNamespace As String
        Public Property AppDisplayName As String
        Public Property IsWeb As Boolean
        Public Property IsLiveBuild As Boolean
        Public Property AlertEmailAddress As String
        Public Property ReportImage As System.Drawing.Image

        ''' <summary>
        ''' Stamped at the start of every DAL call, for inactivity tracking.
        ''' </summary>
        Public Property LastActivityDateTime As Date

        Public Property ShowDALHourGlass As Action
        Public Property HideDALHourGlass As Action
        Public Property ShowProcessHourGlass As Action
        Public Property HideProcessHourGlass As Action
        Public Property ShowEmailHourGlass As Action
        Public Property HideEmailHourGlass As Action

        ''' <summary>
        ''' Called with a result that was cut at its procedure's MaxRows.
        ''' </summary>
        Public Property HandleDALIsMaxRows As Action(Of CacheItem)

        ''' <summary>
        ''' Set True by CacheExpiry routines; the screens then refresh the menu item counts.
        ''' </summary>
        Public Property IsRefreshMenuCount As Boolean

        ''' <summary>
        ''' Set by the host program; RefreshMenuCount hands the screen name on to it.
        ''' </summary>
        Public Property HandleRefreshMenuCount As Action(Of String)

        ''' <summary>
        ''' The database date (silo SysDate); Nothing when it cannot be read.
        ''' </summary>
        Public ReadOnly Property SysDate As Date?
            Get
                With DataLayer.SysDate.Get()
                    If Not .IsSingleRow Then Return Nothing
                    Return .Data.Rows(0).Field(Of Date?)(DAL.Silos.SysDate.Fields.SYSDATE)
                End With
            End Get
        End Property

        ''' <summary>
        ''' The database date and time (silo SysDateTime); Nothing when it cannot be read.
        ''' </summary>
        Public ReadOnly Property SysDateTime As Date?
            Get
                With DataLayer.SysDateTime.Get()
                    If Not .IsSingleRow Then Return Nothing
                    Return .Data.Rows(0).Field(Of Date?)(DAL.Silos.SysDateTime.Fields.SYSDATETIME)
                End With
            End Get
        End Property

        ''' <summary>
        ''' The server's local date and time (silo LocalDateTime); the machine's time when it
        ''' cannot be read.
        ''' </summary>
        Public ReadOnly Property LocalDateTime As Date
            Get
                With DataLayer.LocalDateTime.Get()
                    If Not .IsSingleRow Then Return Date.Now
                    Return .Data.Rows(0).Field(Of Date)(DAL.Silos.LocalDateTime.Fields.LOCALDATETIME)
                End With
            End Get
        End Property

#End Region

#Region " Methods "

        Public Sub RefreshMenuCount(screenName As String)
            HandleRefreshMenuCount?.Invoke(screenName)
        End Sub

#End Region

    End Module

End Namespace

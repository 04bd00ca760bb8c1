Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Settings
Imports MIRELIA.Common.DAL.Framework
Imports MIRELIA.Common.Helpers
Imports MIRELIA.Common.Structures
Imports Silos = MIRELIA.Common.DAL.Silos

Namespace About.Editor

    ''' <summary>
    ''' Shows the program's display name and version and the database's current version.
    ''' </summary>
    Public Class DataBinder

        Private ReadOnly _cfg As Configuration

        ''' <summary>
        ''' Cleared on construction and after each RefreshControls; Configuration.Refresh reloads
        ''' the controls when it is True.
        ''' </summary>
        Public Property IsDirty As Boolean = False

        Public Sub New(configuration As Configuration)
            _cfg = configuration
            Me.IsDirty = False
        End Sub

        ''' <summary>
        ''' Stores the current database version row in SCREENDATA and throws when the read fails or
        ''' does not give a single row; Configuration.Refresh catches the exception.
        ''' </summary>
        Private Sub LoadScreenData()
            With _cfg.Fields
                If True Then
                    Dim cacheItem As CacheItem = APSV.DataLayer.CurrentVersion.Get()
                    If Not cacheItem.Success Then Throw New ScreenDataException(cacheItem)
                    If Not cacheItem.IsSingleRow Then Throw New ScreenDataException(cacheItem, True)

                    SCREENDATA.CacheItem = cacheItem
                Else
                    SCREENDATA.CacheItem = Nothing
                End If
            End With
        End Sub

        Public Sub RefreshControls()
            With _cfg.Fields
                ' Events are suppressed while the values are set, and the Finally block turns them
                ' back on even when LoadScreenData throws.
                WFSV.IsSuppressEvents = True
                Try

                ' Before the first show the boxes are emptied, so a failed load after a repeated
                ' Initialise leaves none of the earlier values on screen.
                If Not _cfg.IsInitialised Then
                    .ApplicationNameTextBox.Value = Nothing
                    .ProgramVersionTextBox.Value = Nothing
                    .DatabaseVersionTextBox.Value = Nothing
                End If

                LoadScreenData()

                If _cfg.IsAbortAndClose Then
                    WFSV.IsSuppressEvents = False
                    Exit Sub
                End If

                If True Then
                    .ApplicationNameTextBox.Value = APSV.AppDisplayName
                    ' The version of the assembly that holds this screen, as four dot-separated
                    ' parts: major.minor.build.revision.
                    .ProgramVersionTextBox.Value = GetType(Configuration).Assembly.GetName().Version.ToString()
                    ' VERSIONNUMBER is read from the single row that LoadScreenData checked.
                    .DatabaseVersionTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.CurrentVersion.Fields.VERSIONNUMBER, True)
                End If

                Finally
                    WFSV.IsSuppressEvents = False
                End Try
                Me.IsDirty = False
            End With
        End Sub

    End Class

End Namespace

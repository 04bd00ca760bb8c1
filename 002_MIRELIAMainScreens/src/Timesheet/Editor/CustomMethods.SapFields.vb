' Handles the validation events of the timesheet editor's time pickers and turns picker values
' into fields on the shared configuration. The time-in and time-out pickers build timestamps on
' the APSV.SysDate day. They then recompute the work hours from the difference between the two
' pickers, which writes both the decimal hours field and the work-hours picker. The work-hours and
' travel-hours pickers convert their own span straight to decimal hours.
Imports MIRELIA.Common.Helpers

Namespace Timesheet.Editor
Public Class CustomMethods
    Inherits CloudStreet.WinForms.Base.CustomMethods
    Dim _cfg As Configuration
    Friend Sub New(config As Configuration)
        _cfg = config
    End Sub

    Friend Function TimeInTimeTimePicker_Validated(sender As Object, e As EventArgs) As Common.Structures.ICustomMethodResult
        With _cfg.Fields
            ' If SysDate is Nothing, the null-conditional Add yields Nothing, so TimeIn is cleared
            ' even when the picker holds a value.
            .TimeIn = If(.TimeInTimeTimePicker.Value.HasValue,
                         APSV.SysDate?.Add(.TimeInTimeTimePicker.Value.Value),
                         Nothing)
        End With
        CalculateWorkTime()
        Return New Common.Structures.CustomMethodSuccess
    End Function
    Friend Function TimeOutTimeTimePicker_Validated(sender As Object, e As EventArgs) As Common.Structures.ICustomMethodResult
        With _cfg.Fields
            .TimeOut = If(.TimeOutTimeTimePicker.Value.HasValue,
                         APSV.SysDate?.Add(.TimeOutTimeTimePicker.Value.Value),
                         Nothing)
        End With
        CalculateWorkTime()
        Return New Common.Structures.CustomMethodSuccess
    End Function

    Friend Function WorkHoursTimeTimePicker_Validated(sender As Object, e As EventArgs) As Common.Structures.ICustomMethodResult
        With _cfg.Fields
            If .WorkHoursTimeTimePicker.Value.HasValue Then
                Dim span As TimeSpan = .WorkHoursTimeTimePicker.Value.Value
                ' Only Hours and Minutes count, so 1:30 gives 1 + 30/60 = 1.5, while days and
                ' seconds are dropped.
                .WorkHours = span.Hours + (span.Minutes / 60)
            Else
                .WorkHours = Nothing
            End If
        End With
        Return New Common.Structures.CustomMethodSuccess
    End Function
    Friend Function TravelHoursTimeTimePicker_Validated(sender As Object, e As EventArgs) As Common.Structures.ICustomMethodResult
        With _cfg.Fields
            If .TravelHoursTimeTimePicker.Value.HasValue Then
                Dim span As TimeSpan = .TravelHoursTimeTimePicker.Value.Value
                .TravelHours = span.Hours + (span.Minutes / 60)
            Else
                .TravelHours = Nothing
            End If
        End With
        Return New Common.Structures.CustomMethodSuccess
    End Function
#Region "Aux functions area"

    Private Sub CalculateWorkTime()
        With _cfg.Fields
            ' Recalculation needs both pickers set; otherwise WorkHours and its picker keep their
            ' previous values.
            If .TimeInTimeTimePicker.Value IsNot Nothing AndAlso .TimeOutTimeTimePicker.Value IsNot Nothing Then
                Dim workSpan As TimeSpan = (.TimeOutTimeTimePicker.Value - .TimeInTimeTimePicker.Value).Value
                Dim workHours As Decimal = (workSpan.Hours + (workSpan.Minutes / 60))
                ' A time-out at or before time-in (out 09:00, in 17:00 gives -8) stores zero hours
                ' and empties the work-hours picker instead of keeping a negative value.
                If workHours > 0 Then
                    .WorkHours = workHours
                    .WorkHoursTimeTimePicker.Value = workSpan
                Else
                    .WorkHours = 0
                    .WorkHoursTimeTimePicker.Value = Nothing
                End If
            End If
        End With
    End Sub
#End Region
End Class
End Namespace

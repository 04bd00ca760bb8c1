' Handles events for a sales order details screen. Two validation handlers keep the warranty end
' date in step with the start date and period, and two send handlers build an email with a PDF
' report attached. Every method reads or writes the shared Fields of the Configuration given to
' the constructor. Each returns a custom-method result: success, unless the config lookup or a
' mail step reports a critical error.
Imports MIRELIA.Common.Structures
Imports MIRELIA.Common.Helpers

Namespace SalesOrder.Details

    Public Class CustomMethods : Inherits CloudStreet.WinForms.Base.CustomMethods

        ''' <summary>
        ''' Holds the screen's field set; it is set once in the constructor and used by every
        ''' handler.
        ''' </summary>
        Private _cfg As Configuration

#Region " Constructors "

        Friend Sub New(config As Configuration)
            MyBase.New()
            _cfg = config
        End Sub

#End Region

#Region " Custom Methods "

        ''' <summary>
        ''' When both the period and the start date are set, the end date is the start date plus the
        ''' period in months. For example, 15 Jan with a period of 6 gives 15 Jul. AddMonths clamps
        ''' to the month's last day, so 31 Jan plus 1 gives 28 or 29 Feb. If either value is empty,
        ''' the end date is left as it is.
        ''' </summary>
        Friend Function WarrantyPeriodTextBox_Validated(sender As Object, e As EventArgs) As ICustomMethodResult
            With _cfg.Fields
                If .WarrantyPeriodTextBox.Value IsNot Nothing AndAlso .WarrantyStartDateDatePicker.Value IsNot Nothing Then
                    .WarrantyEndDateDatePicker.Value = .WarrantyStartDateDatePicker.Value.Value.AddMonths(.WarrantyPeriodTextBox.Value)
                End If
            End With
            Return New CustomMethodSuccess()
        End Function

        ''' <summary>
        ''' Uses the same calculation as the period handler, so editing either input recalculates
        ''' the end date.
        ''' </summary>
        Friend Function WarrantyStartDateDatePicker_Validated(sender As Object, e As EventArgs) As ICustomMethodResult
            With _cfg.Fields
                If .WarrantyPeriodTextBox.Value IsNot Nothing AndAlso .WarrantyStartDateDatePicker.Value IsNot Nothing Then
                    .WarrantyEndDateDatePicker.Value = .WarrantyStartDateDatePicker.Value.Value.AddMonths(.WarrantyPeriodTextBox.Value)
                End If
            End With
            Return New CustomMethodSuccess()
        End Function

        Friend Function SendEmail_Requisition(sender As Object, e As EventArgs) As ICustomMethodResult
            With _cfg.Fields

                Dim cnfg = APSV.DataLayer.Config.Get()

                ' The lookup must succeed and return a single row before Rows(0) is read below.
                ' Otherwise an error result comes back and no email is built.
                If cnfg.Success = False Then
                    Return New CustomMethodError(cnfg)
                ElseIf cnfg.IsSingleRow = False Then
                    Return New CustomMethodSingleRowDataError(cnfg)
                End If

                Dim mailResult As JobHelperResult

                With New Common.Helpers.EmailHelper

                    .Subject = "Your Spares Requisition with MireLia"
                    .Body = "Please see the attached Spares Requisition Form."
                    .IsAllowBlankRecipient = True
                    ' The company address from the config row is always added. The order's own
                    ' address is added only when it is non-empty.
                    .AddRecipient(cnfg.Data.Rows(0).Field(Of String)(MIRELIA.Common.DAL.Silos.Config.Fields.COMPANYEMAILADDRESS))

                    If String.IsNullOrEmpty(_cfg.Fields.EmailAddress) = False Then
                        .AddRecipient(_cfg.Fields.EmailAddress)
                    End If

                    mailResult = .AttachPDFReport(New Common.Reports.PartRequisition.Custom.Report(_cfg.Fields.SalesOrderID))
                    ' A critical error stops the handler before any message is opened. Results
                    ' that are not critical are ignored and the flow goes on.
                    If mailResult.IsCriticalError Then Return New CustomMethodError(mailResult)

                    mailResult = .OpenOutlookMessage()
                    If mailResult.IsCriticalError Then
                        Return New CustomMethodError(mailResult)
                    End If

                End With

            End With
            Return New CustomMethodSuccess

        End Function

        ''' <summary>
        ''' Follows the same steps as the requisition email, with a different subject, body and
        ''' report.
        ''' </summary>
        Friend Function SendEmail_Quotation(sender As Object, e As EventArgs) As ICustomMethodResult
            With _cfg.Fields

                Dim cnfg = APSV.DataLayer.Config.Get()

                If cnfg.Success = False Then
                    Return New CustomMethodError(cnfg)
                ElseIf cnfg.IsSingleRow = False Then
                    Return New CustomMethodSingleRowDataError(cnfg)
                End If

                Dim mailResult As JobHelperResult

                With New Common.Helpers.EmailHelper

                    .Subject = "MireLia Price and Delivery"
                    .Body = "Please see the attached Spares Quotation Form."
                    .IsAllowBlankRecipient = True
                    .AddRecipient(cnfg.Data.Rows(0).Field(Of String)(MIRELIA.Common.DAL.Silos.Config.Fields.COMPANYEMAILADDRESS))

                    If String.IsNullOrEmpty(_cfg.Fields.EmailAddress) = False Then
                        .AddRecipient(_cfg.Fields.EmailAddress)
                    End If

                    ' The quotation report also receives the current user's display name, along
                    ' with the sales order ID.
                    mailResult = .AttachPDFReport(New Common.Reports.PartQuotation.Custom.Report(_cfg.Fields.SalesOrderID, CloudStreet.WinForms.Settings.WFSV.CurrentUser.DisplayName))
                    If mailResult.IsCriticalError Then Return New CustomMethodError(mailResult)

                    mailResult = .OpenOutlookMessage()
                    If mailResult.IsCriticalError Then
                        Return New CustomMethodError(mailResult)
                    End If

                End With

            End With
            Return New CustomMethodSuccess()
        End Function


#End Region

    End Class

End Namespace

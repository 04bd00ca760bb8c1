' Fills in defaults when the sales order line editor opens, and recomputes its line prices.
' PostInitialise works on a line with no SalesOrderLineID. It takes the machine from the sales
' order's lines and the supplier from the supplier list. Both come from the first returned row. It
' then runs the business logic's MachineModelID_TextChanged handler. InitialisePriceFields sets
' each line price to quantity times unit price.
Imports CloudStreet.WinForms.Methods
Imports MIRELIA.Common.Structures
Imports MIRELIA.Common.DAL
Imports MIRELIA.Common.DAL.Silos
Imports MIRELIA.Common.Helpers
Imports MIRELIA.Common.DAL.Framework
Imports CloudStreet.WinForms

Namespace SalesOrderLine.Editor

    Public Class CustomMethods
        Inherits CloudStreet.WinForms.Base.CustomMethods

        Private _cfg As Configuration

        Friend Sub New(config As Configuration)
            Me._cfg = config
        End Sub

        'PostInitialise
        Friend Function PostInitialise() As ICustomMethodResult
            With _cfg.Fields
                ' Only a line without a SalesOrderLineID gets defaults, so an existing line keeps
                ' its stored values.
                If Not .SalesOrderLineID.HasValue Then
                    If .SalesOrderID.HasValue Then
                        Dim result1 As CacheItem = APSV.DataLayer.SalesOrderLine_List.Get(, , .SalesOrderID)
                        ' A failed lookup returns an error result at once, which also skips the
                        ' MachineModelID_TextChanged call below.
                        If Not result1.Success Then
                            Return New CustomMethodError(result1)
                        End If
                        If Not result1.IsEmpty Then
                            .MachineIDComboBox.SelectedValue = result1.Data.Rows(0).Field(Of Integer?)(SalesOrderLine_List.Fields.MACHINEID)
                        End If
                    End If
                    Dim result2 As CacheItem = APSV.DataLayer.Supplier_List.Get(, , True)
                    If Not result2.Success Then
                        Return New CustomMethodError(result2)
                    End If
                    If Not result2.IsEmpty Then
                        ' The ID and the displayed name come from the same first row, keeping
                        ' SupplierID and the selector text matched.
                        .SupplierID = result2.Data.Rows(0).Field(Of Integer?)(Supplier_List.Fields.SUPPLIERID)
                        .SupplierIDSelector.Value = result2.Data.Rows(0).Field(Of String)(Supplier_List.Fields.SUPPLIERNAME)
                    End If
                End If
            End With

            ' Runs whether or not defaults were applied, passing Nothing for both the sender and
            ' the event arguments.
            _cfg.BusinessLogic.MachineModelID_TextChanged(Nothing, Nothing)

            Return New CustomMethodSuccess
        End Function

        'InitialisePriceFields
        Friend Function InitialisePriceFields(sender As Object, e As EventArgs) As ICustomMethodResult
            With _cfg.Fields
                ' For example, a quantity of 3 and a unit price of 2.50 give a line price of 7.50.
                .CustomerLinePriceTextBox.Value = .QuantityTextBox.Value * .CustomerUnitPriceTextBox.Value
                .SupplierLinePriceTextBox.Value = .QuantityTextBox.Value * .SupplierUnitPriceTextBox.Value
            End With
            Return New CustomMethodSuccess
        End Function

    End Class

End Namespace

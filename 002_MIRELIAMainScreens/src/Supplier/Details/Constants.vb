' Names the three tabs, two grids and the commands of the supplier details screen. Command
' prefixes follow the tab or grid each belongs to, and each value equals its constant name.
Namespace Supplier.Details
Module Constants
#Region "Screen"

#Region "Tabs"
    Public Const TAB_MAIN As String = "Main"
    Public Const TAB_CONTACT As String = "Contact"
    Public Const TAB_CONTACTLOG As String = "ContactLog"
#End Region

#Region "Grids"
    ''' <summary>
    ''' Both grid values include the word Grid, and their upper-case forms serve as prefixes for the
    ''' grid commands below.
    ''' </summary>
    Public Const CONTACTGRID As String = "ContactGrid"
    Public Const CONTACTLOGGRID As String = "ContactLogGrid"
#End Region

#End Region

#Region "Commands"
    ''' <summary>
    ''' These two commands sit outside any tab or grid region and carry no prefix.
    ''' </summary>
    Public Const DELETEBUTTON As String = "DELETEBUTTON"

    Public Const ADDSUPPLIERBUTTON As String = "ADDSUPPLIERBUTTON"

#Region "Main"
    Public Const MAIN_EDITMAINADDRESSBUTTON As String = "MAIN_EDITMAINADDRESSBUTTON"
    Public Const MAIN_EDITINVOICEADDRESSBUTTON As String = "MAIN_EDITINVOICEADDRESSBUTTON"
#End Region

#Region "Contact"
    Public Const CONTACT_ADDCONTACTBUTTON As String = "CONTACT_ADDCONTACTBUTTON"
#End Region

#Region "Contactgrid"
    Public Const CONTACTGRID_EDITCONTACTBUTTON As String = "CONTACTGRID_EDITCONTACTBUTTON"
#End Region

#Region "Contactlog"
    ''' <summary>
    ''' The _SUPPLIER segment is part of both the name and the value.
    ''' </summary>
    Public Const CONTACTLOG_ADDCONTACTLOG_SUPPLIERBUTTON As String = "CONTACTLOG_ADDCONTACTLOG_SUPPLIERBUTTON"
#End Region

#Region "Contactloggrid"
    Public Const CONTACTLOGGRID_EDITCONTACTLOG_SUPPLIERBUTTON As String = "CONTACTLOGGRID_EDITCONTACTLOG_SUPPLIERBUTTON"
#End Region
#End Region


End Module
End Namespace

' Declares key strings for three tabs, two grids and several buttons. Tab and grid values are
' mixed-case words, while each button value repeats its constant name.
Namespace Client.Details
Module Constants
    Public Const TAB_MAIN As String = "Main"

    Public Const TAB_CONTACT As String = "Contact"
    Public Const TAB_CONTACTLOG As String = "ContactLog"

    Public Const CONTACTGRID As String = "ContactGrid"
    Public Const CONTACTLOGGRID As String = "ContactLogGrid"


    Public Const DELETEBUTTON As String = "DELETEBUTTON"

    Public Const ADDCLIENTBUTTON As String = "ADDCLIENTBUTTON"

    Public Const MAIN_EDITMAINADDRESSBUTTON As String = "MAIN_EDITMAINADDRESSBUTTON"
    Public Const MAIN_EDITINVOICEADDRESSBUTTON As String = "MAIN_EDITINVOICEADDRESSBUTTON"

    ''' <summary>
    ''' A button's prefix is a tab or grid value in upper case plus an underscore, e.g.
    ''' "ContactGrid" gives CONTACTGRID_ for CONTACTGRID_EDITCONTACTBUTTON, and "ContactLog" gives
    ''' CONTACTLOG_.
    ''' </summary>
    Public Const CONTACT_ADDCONTACTBUTTON As String = "CONTACT_ADDCONTACTBUTTON"
    Public Const CONTACTGRID_EDITCONTACTBUTTON As String = "CONTACTGRID_EDITCONTACTBUTTON"

    Public Const CONTACTLOG_ADDCONTACTLOG_CLIENTBUTTON As String = "CONTACTLOG_ADDCONTACTLOG_CLIENTBUTTON"
    Public Const CONTACTLOGGRID_EDITCONTACTLOG_CLIENTBUTTON As String = "CONTACTLOGGRID_EDITCONTACTLOG_CLIENTBUTTON"
End Module
End Namespace

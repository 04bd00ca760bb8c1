' Declares string keys for a filter, a grid tab, a grid and six buttons. Each button key's value
' is its own constant name spelled out, so the key can be read straight from the string.
Namespace Action.List
Module Constants
    Public Const FILTER_DATA As String = "FILTER_DATA"
    ''' <summary>
    ''' TAB_GRID and GRID both hold "Grid", so a comparison by value cannot tell a tab key from a
    ''' grid key.
    ''' </summary>
    Public Const TAB_GRID As String = "Grid"
    Public Const GRID As String = "Grid"
    Public Const ADDCONTACTLOG_CLIENTBUTTON As String = "ADDCONTACTLOG_CLIENTBUTTON"
    Public Const ADDCONTACTLOG_SUPPLIERBUTTON As String = "ADDCONTACTLOG_SUPPLIERBUTTON"
    Public Const GRID_EDITCONTACTLOG_CLIENTBUTTON As String = "GRID_EDITCONTACTLOG_CLIENTBUTTON"
    Public Const GRID_EDITCONTACTLOG_SUPPLIERBUTTON As String = "GRID_EDITCONTACTLOG_SUPPLIERBUTTON"
    Public Const GRID_EDITCLIENTBUTTON As String = "GRID_EDITCLIENTBUTTON"
    Public Const GRID_EDITSUPPLIERBUTTON As String = "GRID_EDITSUPPLIERBUTTON"

End Module
End Namespace

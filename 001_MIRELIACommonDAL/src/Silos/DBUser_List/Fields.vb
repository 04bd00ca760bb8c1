Namespace Silos.DBUser_List
''' <summary>
''' Upper-case column names of the result set.
''' </summary>
Public Module Fields
    ''' <summary>
    ''' Each value equals its field's name; they name columns of the DataTable held in a DBUser_List
    ''' item's MasterData.
    ''' </summary>
    Public DISPLAYNAME As String = "DISPLAYNAME"
    Public EMAILADDRESS As String = "EMAILADDRESS"
    Public ISTESTSYSTEMUSER As String = "ISTESTSYSTEMUSER"
    Public OFFICEPHONE As String = "OFFICEPHONE"
    Public USERINITIALS As String = "USERINITIALS"
    Public USERNAME As String = "USERNAME"
    Public USERROLENAME As String = "USERROLENAME"
    Public USERSTATUSNAME As String = "USERSTATUSNAME"
End Module
End Namespace

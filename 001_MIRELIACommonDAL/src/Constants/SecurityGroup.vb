' Supplies the group names as compile-time string constants in a public module, so they can be
' used without a qualifier wherever Constants is imported. Because they are Const, the compiler
' copies each value into every assembly that uses it, and changed text takes effect there only
' after that assembly is rebuilt. System, Admin and Universal Full Access match the names of the
' three DBSecurityGroup members.
Namespace Constants
''' <summary>Enumeration of MIRELIA Security Groups.</summary>
Public Module SecurityGroup
    Public Const ACTIONS As String = "Actions"
    Public Const ADMIN As String = "Admin"
    Public Const CLIENTS As String = "Clients"
    Public Const CONTACT_LOG As String = "Contact Log"
    Public Const CONTACTS As String = "Contacts"
    Public Const DELIVERY_OPTIONS As String = "Delivery Options"
    Public Const ISSUES As String = "Issues"
    Public Const JOBS As String = "Jobs"
    Public Const MACHINE_CONTROL_SYSTEMS As String = "Machine Control Systems"
    Public Const MACHINE_MODELS As String = "Machine Models"
    Public Const MACHINE_RANGES As String = "Machine Ranges"
    Public Const MACHINES As String = "Machines"
    Public Const PARTS As String = "Parts"
    Public Const REGIONS As String = "Regions"
    Public Const SALES As String = "Sales"
    Public Const SUPPLIERS As String = "Suppliers"
    Public Const SYSTEM As String = "System"
    Public Const TIMESHEETS As String = "Timesheets"
    Public Const TITLES As String = "Titles"
    Public Const UNIVERSAL_FULL_ACCESS As String = "Universal Full Access"
End Module
End Namespace

' Holds process-wide shared fields with no initializers, so each stays Nothing until other code
' assigns it, and dates are kept as strings.
Namespace DorriTra
Public Class GlobalVariables
    Public Shared B64LDate As String
    Public Shared LicDate As String

    Public Shared StDate As String
    Public Shared EnDate As String

    Public Shared WAPPBody As String
    Public Shared ConnectionString As String

    Public Shared selectedCompany As String
    Public Shared selectedMobile As String
    Public Shared IMKey As String
End Class
End Namespace

' Keeps login, permission and status values in shared fields that last for the whole process.
' Strings start as Nothing, RemindersCount as 0 and ServerDateTime as Date.MinValue.
Imports System.Windows.Forms

Namespace DorriTra
Public Class SessionData
    Public Shared UserType As String
    Public Shared UserName As String
    Public Shared InsertFlag As String
    Public Shared UpdatedFlag As String
    Public Shared DeleteFlag As String
    Public Shared SelectedCellAdd As String
    Public Shared RemindersCount As Integer
    Public Shared GitLicFile As String

    Public Shared ServerDateTime As Date
    Public Shared VersionStatus As String
    Public Shared LicStatus As String
End Class
End Namespace

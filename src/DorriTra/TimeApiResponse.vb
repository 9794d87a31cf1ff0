' Holds a time lookup result both as separate Integer parts and as preformatted strings, and
' nothing here keeps the two forms consistent. The date property is bracketed because Date is a
' Visual Basic keyword.
Namespace DorriTra
Public Class TimeApiResponse
    Public Property year As Integer
    Public Property month As Integer
    Public Property day As Integer
    Public Property hour As Integer
    Public Property minute As Integer
    Public Property seconds As Integer
    Public Property milliSeconds As Integer
    Public Property dateTime As String
    Public Property [date] As String
    Public Property time As String
    Public Property timeZone As String
    Public Property dayOfWeek As String
    Public Property dstActive As Boolean
End Class
End Namespace

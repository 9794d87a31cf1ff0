' Declares property-only data holders with no logic of their own. Most follow one shape: a Success
' flag plus a nested object with details such as a status code, error and message. IMAPIV2Response
' differs, carrying a code, status text, a record count and a list of RESPONSE records.
Namespace DorriTra
''' <summary>
''' Data holds the sent message's details (id, body, sender, type).
''' </summary>
Public Class SuccessResponse
    Public Property Success As Boolean
    Public Property Data As SendMessageData
End Class

Public Class SendMessageData
    Public Property Id As String
    Public Property SenderPhoneNumber As String
    Public Property FromMe As Boolean
    ''' <summary>
    ''' Timestamp is kept as a raw Long, with no unit or conversion applied here.
    ''' </summary>
    Public Property Timestamp As Long
    Public Property Type As String
    Public Property Body As String
    Public Property Base64data As String
    Public Property MimeType As String
    Public Property Filename As String
End Class

Public Class TxnRespWithQRCode
    Public Property Success As Boolean
    Public Property QRCode As Byte()
    Public Property Data As Data
End Class

''' <summary>
''' Data is the detail type for both TxnRespWithQRCode and DisconnectResponse, so changing its
''' members changes both.
''' </summary>
Public Class Data
    Public Property StatusCode As Integer
    ''' <summary>
    ''' Error needs brackets because it is a Visual Basic keyword; the property name itself is still
    ''' Error.
    ''' </summary>
    Public Property [Error] As String
    Public Property Message As String
End Class

Public Class CheckPhoneNumberResponse
    Public Property Success As Boolean
    Public Property Data As CheckPhoneNumberData
End Class

Public Class CheckPhoneNumberData
    Public Property StatusCode As Integer
    Public Property Message As String
    Public Property [Error] As String
End Class

Public Class TxnRespWithConnectionState
    Public Property Success As Boolean
    Public Property Connected As Boolean
    Public Property State As String
    Public Property User As String
    Public Property Server As String
    Public Property UpdateAvailable As Boolean
End Class

Public Class DisconnectResponse
    Public Property Success As Boolean
    Public Property Reason As String
    Public Property Data As Data
End Class

Public Class IMAPIV2Response
    Public Property CODE As Integer
    Public Property STATUS As String
    Public Property MESSAGE As String
    ''' <summary>
    ''' TOTAL_RECORDS is set independently of the list below, so nothing here guarantees it equals
    ''' RESPONSE.Count.
    ''' </summary>
    Public Property TOTAL_RECORDS As Integer
    Public Property RESPONSE As List(Of RESPONSE)
End Class

Public Class RESPONSE
    Public Property UNIQUE_QUERY_ID As String
    Public Property QUERY_TYPE As String
    ''' <summary>
    ''' Times, mobile numbers and the call duration are all plain strings, so callers must parse and
    ''' validate them.
    ''' </summary>
    Public Property QUERY_TIME As String
    Public Property SENDER_NAME As String
    Public Property SENDER_MOBILE As String
    Public Property SENDER_EMAIL As String
    Public Property SENDER_COMPANY As String
    Public Property SENDER_ADDRESS As String
    Public Property SENDER_CITY As String
    Public Property SENDER_STATE As String
    Public Property SENDER_COUNTRY_ISO As String
    Public Property SENDER_MOBILE_ALT As String
    Public Property SENDER_EMAIL_ALT As String
    Public Property QUERY_PRODUCT_NAME As String
    Public Property QUERY_MESSAGE As String
    Public Property CALL_DURATION As String
    Public Property RECEIVER_MOBILE As String
End Class
End Namespace

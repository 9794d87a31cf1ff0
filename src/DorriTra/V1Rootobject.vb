' Declares data containers with no behaviour. An outer class nests two types: one record carrying
' an error message plus many string, date and loosely typed fields, and a second type carrying
' only an error message. Nothing here reads, validates or links them; callers set and read the
' properties directly.
Namespace DorriTra
Public Class V1Rootobject
    Public Class IMAPIV1Response
        Public Property Error_Message As String
        Public Property RN As String
        Public Property QUERY_ID As String
        Public Property QTYPE As String
        Public Property SENDERNAME As String
        Public Property SENDEREMAIL As String
        Public Property SUBJECT As String
        ''' <summary>
        ''' Unlike the string date fields nearby, this is a DateTime value type, so if it is never
        ''' assigned it holds DateTime.MinValue rather than Nothing.
        ''' </summary>
        Public Property DATE_RE As DateTime
        Public Property DATE_R As String
        Public Property DATE_TIME_RE As String
        Public Property GLUSR_USR_COMPANYNAME As String
        ''' <summary>
        ''' Object-typed properties like this one accept any value and default to Nothing, so
        ''' readers must check the runtime type before converting.
        ''' </summary>
        Public Property READ_STATUS As Object
        Public Property SENDER_GLUSR_USR_ID As Object
        Public Property MOB As String
        Public Property COUNTRY_FLAG As String
        Public Property QUERY_MODID As String
        Public Property LOG_TIME As String
        Public Property QUERY_MODREFID As Object
        Public Property DIR_QUERY_MODREF_TYPE As Object
        Public Property ORG_SENDER_GLUSR_ID As Object
        Public Property ENQ_MESSAGE As String
        Public Property ENQ_ADDRESS As String
        Public Property ENQ_CALL_DURATION As String
        Public Property ENQ_RECEIVER_MOB As String
        Public Property ENQ_CITY As String
        Public Property ENQ_STATE As String
        Public Property PRODUCT_NAME As String
        Public Property COUNTRY_ISO As String
        Public Property EMAIL_ALT As String
        Public Property MOBILE_ALT As String
        Public Property PHONE As Object
        Public Property PHONE_ALT As Object
        Public Property IM_MEMBER_SINCE As Object
        Public Property TOTAL_COUNT As String
    End Class

    ''' <summary>
    ''' Holds only the error text, under the same property name the larger record also declares.
    ''' </summary>
    Public Class ErrMessage
        Public Property Error_Message As String
    End Class

End Class
End Namespace

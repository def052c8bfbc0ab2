''' <summary>
''' Enumerations shared by the library's classes.
''' </summary>
Public Class CLS_ENUMERATORS

    ''' <summary>
    ''' A yes/no value that can also be unresolved. NONE means "not known yet" (GLOBAL asks again);
    ''' YES is 1, the number GLOBAL writes to and reads from its cache file.
    ''' </summary>
    Public Enum eBoolean
        NONE
        YES = 1
        NO
    End Enum

    ''' <summary>
    ''' How CLS_Email sends a message: over SMTP or through SendGrid.
    ''' </summary>
    Public Enum eEmailSendingMethod
        SMTP
        SENDGRID
    End Enum

End Class

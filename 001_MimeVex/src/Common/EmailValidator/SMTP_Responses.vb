' Maps the SMTP reply codes expected after connect, a command, DATA, and QUIT.
Namespace Common.EmailValidator
    Enum SMTP_Responses
        CONNECT_SUCCESS = 220
        GENERIC_SUCCESS = 250
        DATA_SUCCESS = 354
        QUIT_SUCCESS = 221
    End Enum
End Namespace

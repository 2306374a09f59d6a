' Lists the reasons a client login can fail; members are numbered 0 to 7 in declaration order.
Namespace GoogleCloudPrint.Login
    Public Enum ClientLoginErrorCode
        LoginOrPasswordInvalid
        NotVerified
        TermsNotAgreed
        CaptchaRequired
        Unknown
        AccountDeleted
        AccountDisabled
        ServiceUnavailable
    End Enum
End Namespace

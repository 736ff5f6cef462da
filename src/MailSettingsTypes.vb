Partial Friend NotInheritable Class MailSettings

    ''' <summary>
    ''' Stored as its integer value.
    ''' </summary>
    Friend Enum MailSecurityMode
        NONE
        STARTTLS
        TLS
    End Enum

    ''' <summary>
    ''' Stored as its integer value.
    ''' </summary>
    Friend Enum SmtpAuthKind
        LOGIN = 0
        CRAM_MD5
        NTLM
        PLAIN
        XOAUTH2
    End Enum

End Class

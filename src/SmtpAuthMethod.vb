''' <summary>
''' Values follow declaration order; None (0) is the Smtp default and skips AUTH.
''' </summary>
Public Enum SmtpAuthMethod
    None 'Not use auth.
    Plain 'Plain
    Login 'Login
    CramMd5 'CRAM-MD5
End Enum

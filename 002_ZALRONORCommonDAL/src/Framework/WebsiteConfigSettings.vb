Namespace Framework
''WebsiteConfigSettings
Public Enum WebsiteConfigSettings
    ''' <summary>
    ''' Number of times an invalid login can be attempted before the account is locked
    ''' </summary>
    Bad_login_allowance

    ''' <summary>
    ''' Period after which locked user can be automatically unlocked
    ''' </summary>
    ReLock_period_in_hours

    ''' <summary>
    ''' Allowed password expiry period before creating new one
    ''' </summary>
    Password_expiry_in_days

    ''' <summary>
    ''' If set to '1' this will enable 2FA via email
    ''' </summary>
    Enable_2FA_on_Login

    ''' <summary>
    ''' Sets the interval for sending new 2FA code after specific period
    ''' </summary>
    Resend_2FA_code_after_nr_minutes

    ''' <summary>
    ''' Sets the value for how long 2FA code can be used for initial login
    ''' </summary>
    Delete_2FA_code_after_nr_minutes

    ''' <summary>
    ''' The total number of images that be uploaded to a product
    ''' </summary>
    Product_Images_UploadLimit

    ''' <summary>
    ''' Max upload size for any image - It need to stay equal to w3wp config parameter
    ''' </summary>
    Product_Images_UploadLimit_Size_InMb

    ''' <summary>
    ''' For IIS configuration needed in ZALRONOR as well to be able to allow full request on large images
    ''' </summary>
    System_MaxRequestLengthSetting_In_ZALRONOR_And_IIS

End Enum
End Namespace

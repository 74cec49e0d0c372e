' Numeric MAPI result codes, and the roles an e-mail address can take in a message. Several names
' share one value (1, 3 and 21), so turning such a value back into text yields only one of its
' names.
Namespace Mapi
Public Enum MapiErrorsEnum
    SUCCESS_SUCCESS = 0
    MAPI_USER_ABORT = 1
    MAPI_E_USER_ABORT = 1
    MAPI_E_FAILURE = 2
    MAPI_E_LOGIN_FAILURE = 3
    MAPI_E_LOGON_FAILURE = 3
    MAPI_E_DISK_FULL = 4
    MAPI_E_INSUFFICIENT_MEMORY = 5
    MAPI_E_BLK_TOO_SMALL = 6
    MAPI_E_TOO_MANY_SESSIONS = 8
    MAPI_E_TOO_MANY_FILES = 9
    MAPI_E_TOO_MANY_RECIPIENTS = 10
    MAPI_E_ATTACHMENT_NOT_FOUND = 11
    MAPI_E_ATTACHMENT_OPEN_FAILURE = 12
    MAPI_E_ATTACHMENT_WRITE_FAILURE = 13
    MAPI_E_UNKNOWN_RECIPIENT = 14
    MAPI_E_BAD_RECIPTYPE = 15
    MAPI_E_NO_MESSAGES = 16
    MAPI_E_INVALID_MESSAGE = 17
    MAPI_E_TEXT_TOO_LARGE = 18
    MAPI_E_INVALID_SESSION = 19
    MAPI_E_TYPE_NOT_SUPPORTED = 20
    MAPI_E_AMBIGUOUS_RECIPIENT = 21
    MAPI_E_AMBIG_RECIP = 21
    MAPI_E_MESSAGE_IN_USE = 22
    MAPI_E_NETWORK_FAILURE = 23
    MAPI_E_INVALID_EDITFIELDS = 24
    MAPI_E_INVALID_RECIPS = 25
    MAPI_E_NOT_SUPPORTED = 26
End Enum

''' <summary>
''' Members take default values counting up from 0, so Sender is 0 and BCC is 3.
''' </summary>
Public Enum EMailAddressTypeEnum
    Sender
    [To]
    CC
    BCC
End Enum
End Namespace

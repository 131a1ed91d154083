' Names three backup kinds: process, setting and send log.
Namespace Controllers
Public Enum BackupType
    PROCESS
    SETTING
    SEND_LOG
End Enum

End Namespace

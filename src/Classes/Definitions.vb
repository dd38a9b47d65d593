' Holds the fixed names used in form captions and message-box titles.
Namespace Classes
Public Class Definitions
    Public Class Constants
        Public Const SYSTEM_NAME As String = "MEisterLE"
        Public Const SUBSYSTEM_NAME As String = "デフォルトアカウントのリセット"
    End Class

    Public Class Variables

    End Class
End Class
End Namespace

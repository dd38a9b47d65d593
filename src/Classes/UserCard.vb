' Holds one user record in memory. It has settable properties for the user, login, position and
' authority codes, memo and disabled flag, plus read-only names and permission flags. The two
' password properties are linked, so writing either one recomputes the other through
' LegacyDecrypter. Init returns every field to an unselected state by writing the backing fields
' directly.
Namespace Classes
''' <summary>
''' UserMasterテーブルの1行を表すクラス
''' </summary>
Public Class UserCard

    ''' <summary>
    ''' A public field rather than a property; within this class only Init touches it, resetting it
    ''' to False.
    ''' </summary>
    Public IsAddNew As Boolean
    Private _UserCode As Integer
    Private _UserName As String
    Private _LoginID As String
    ''' <summary>
    ''' Kept paired with _DecodedPassword by the two password setters; only Init assigns both on its
    ''' own, setting both to empty strings.
    ''' </summary>
    Private _EncodedPassword As String
    Private _DecodedPassword As String

    Private _PostCode As Integer
    ''' <summary>
    ''' _PostName, _AuthorityName and the three permission flags have no setters, and within this
    ''' class only Init assigns them.
    ''' </summary>
    Private _PostName As String
    Private _AuthorityCode As Integer
    Private _AuthorityName As String
    Private _CanRead As Boolean
    Private _CanWrite As Boolean
    Private _IsAdministrator As Boolean
    Private _Memo As String
    Private _Disabled As Boolean

    '------------------------------------------------------------
    ' プロパティ
    '------------------------------------------------------------
    ''' <summary>
    ''' ユーザーコード
    ''' </summary>
    Public Property UserCode() As Integer
        Get
            Return _UserCode
        End Get
        Set(ByVal value As Integer)
            _UserCode = value
        End Set
    End Property
    ''' <summary>
    ''' ユーザー名
    ''' </summary>
    Public Property UserName() As String
        Get
            Return _UserName
        End Get
        Set(ByVal value As String)
            _UserName = value
        End Set
    End Property
    ''' <summary>
    ''' ログインID
    ''' </summary>
    Public Property LoginID() As String
        Get
            Return _LoginID
        End Get
        Set(ByVal value As String)
            _LoginID = value
        End Set
    End Property
    ''' <summary>
    ''' 暗号化されたパスワード文字列
    ''' </summary>
    Public Property EncodedPassword() As String
        Get
            Return _EncodedPassword
        End Get
        Set(ByVal value As String)
            _EncodedPassword = value
            ' Setting the encoded form immediately refreshes the plain form, so a caller that
            ' stores an encoded value can read DecodedPassword without a separate step.
            _DecodedPassword = MedicalSupport.Common.Base.LegacyDecrypter.Decrypt(_EncodedPassword)
        End Set
    End Property
    ''' <summary>
    ''' 復号化されたパスワード文字列
    ''' </summary>
    Public Property DecodedPassword() As String
        Get
            Return _DecodedPassword
        End Get
        Set(ByVal value As String)
            _DecodedPassword = value
            ' Mirrors the EncodedPassword setter: assigning plain text here changes what
            ' EncodedPassword returns.
            _EncodedPassword = MedicalSupport.Common.Base.LegacyDecrypter.Encrypt(_DecodedPassword)
        End Set
    End Property
    ''' <summary>
    ''' 役職コード
    ''' </summary>
    Public Property PostCode() As Integer
        Get
            Return _PostCode
        End Get
        Set(ByVal value As Integer)
            _PostCode = value
        End Set
    End Property
    ''' <summary>
    ''' 役職名称
    ''' </summary>
    Public ReadOnly Property PostName() As String
        Get
            Return _PostName
        End Get
    End Property
    ''' <summary>
    ''' 権限コード
    ''' </summary>
    Public Property AuthorityCode() As Integer
        Get
            Return _AuthorityCode
        End Get
        Set(ByVal value As Integer)
            _AuthorityCode = value
        End Set
    End Property
    ''' <summary>
    ''' 権限名称
    ''' </summary>
    Public ReadOnly Property AuthorityName() As String
        Get
            Return _AuthorityName
        End Get
    End Property
    ''' <summary>
    ''' 参照権限
    ''' </summary>
    Public ReadOnly Property CanRead() As Boolean
        Get
            Return _CanRead
        End Get
    End Property
    ''' <summary>
    ''' 書込権限
    ''' </summary>
    Public ReadOnly Property CanWrite() As Boolean
        Get
            Return _CanWrite
        End Get
    End Property
    ''' <summary>
    ''' 管理者権限
    ''' </summary>
    Public ReadOnly Property IsAdministrator() As Boolean
        Get
            Return _IsAdministrator
        End Get
    End Property
    ''' <summary>
    ''' 備考
    ''' </summary>
    Public Property Memo() As String
        Get
            Return _Memo
        End Get
        Set(ByVal value As String)
            _Memo = value
        End Set
    End Property
    ''' <summary>
    ''' 無効フラグ
    ''' </summary>
    Public Property Disabled() As Boolean
        Get
            Return _Disabled
        End Get
        Set(ByVal value As Boolean)
            _Disabled = value
        End Set
    End Property

    '------------------------------------------------------------
    ' 初期化
    '------------------------------------------------------------
    ''' <summary>
    ''' プロパティを未選択状態にする
    ''' </summary>
    Public Sub Init()

        ' Init clears the new-record flag, so a caller that wants a new record must set IsAddNew
        ' after calling Init.
        Me.IsAddNew = False

        ' UserCode resets to -1, while PostCode and AuthorityCode reset to -99 below; a check for
        ' the unselected state must compare against these exact values.
        Me._UserCode = -1
        Me._UserName = ""
        Me._LoginID = ""
        ' Assigned directly, not through the property setters, so neither Encrypt nor Decrypt runs
        ' here.
        Me._EncodedPassword = ""
        Me._DecodedPassword = ""

        Me._PostCode = -99
        Me._PostName = ""
        Me._AuthorityCode = -99
        Me._AuthorityName = ""
        ' All three permission flags start False, so an initialized card reports no read, write or
        ' administrator rights.
        Me._CanRead = False
        Me._CanWrite = False
        Me._IsAdministrator = False

        Me._Memo = ""
        Me._Disabled = False

    End Sub
End Class
End Namespace

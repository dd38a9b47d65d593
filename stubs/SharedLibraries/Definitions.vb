' Stand-in for GlobalDefinitions.Definitions of the shared GlobalDefinitions library, which is not in
' this repository: only the members that ResetDefaultAccount calls. DBInfo is filled from the
' appSettings of the program's App.config.
Imports System.Configuration
Imports System.Data.SqlClient

Namespace GlobalDefinitions
    Public Class Definitions
        Public Enum AuthoMode
            SQlAuthorMode
            WindowsAuthorMode
        End Enum

        Public Class DBInfo
            Public Shared Server As String
            Public Shared DataBase As String
            Public Shared UID As String
            Public Shared PWD As String
            Public Shared AuthorizationMode As AuthoMode
        End Class

        Public Class GLOBALSETTINGSInfo
            Public Shared DeletePassword As String
            Public Shared EquipNo_Auto As Boolean
        End Class

        Public Shared GdbCONN As SqlConnection

        ''' <summary>Reads the server, the database and the authorization mode.</summary>
        Public Shared Sub Definitions_Load()
            DBInfo.Server = ConfigurationManager.AppSettings("Server")
            DBInfo.DataBase = ConfigurationManager.AppSettings("DataBase")
            DBInfo.AuthorizationMode = CType([Enum].Parse(GetType(AuthoMode), ConfigurationManager.AppSettings("AuthorizationMode")), AuthoMode)
        End Sub

        ''' <summary>Reads the SQL login's user and password.</summary>
        Public Shared Sub RegInfo_Load()
            DBInfo.UID = ConfigurationManager.AppSettings("UID")
            DBInfo.PWD = ConfigurationManager.AppSettings("PWD")
        End Sub
    End Class
End Namespace

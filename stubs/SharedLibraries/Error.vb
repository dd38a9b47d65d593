' Stand-in for GlobalDefinitions.Error of the shared GlobalDefinitions library, which is not in this
' repository: AppendLogFile appends one dated line to Error.log beside the program.
Imports System.IO

Namespace GlobalDefinitions
    Public Class [Error]
        Public Shared Sub AppendLogFile(procedureName As String, errorNumber As Integer, description As String, stackTrace As String)
            Dim line As String = String.Join(vbTab, Now.ToString("yyyy/MM/dd HH:mm:ss"), procedureName, errorNumber.ToString(),
                                             description, Replace(stackTrace, Environment.NewLine, " "))
            File.AppendAllText(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Error.log"), line & Environment.NewLine)
        End Sub
    End Class
End Namespace

' Stand-in for SQL-DMO, SQL Server's management objects (COM, Windows only), and for the SQL Server
' instance behind them: the instance's databases are the files <Database>.mdf in the folder that the
' environment variable SQLDMO_DATA names. Only the members that TSbackup calls are here.
Imports System.IO

Namespace SQLDMO

    Public Class SQLServer
        Friend DataFolder As String

        Public Sub Connect(ByVal ServerName As String, ByVal Login As String, ByVal Password As String)
            Dim folder As String = Environment.GetEnvironmentVariable("SQLDMO_DATA")
            If folder Is Nothing OrElse Not Directory.Exists(folder) Then
                Throw New IOException("[SQL Server] Cannot connect to " & ServerName & ".")
            End If
            DataFolder = folder
        End Sub

        Public Sub DisConnect()
            DataFolder = Nothing
        End Sub

        Friend Function DatabaseFile(ByVal Database As String) As String
            Return Path.Combine(DataFolder, Database & ".mdf")
        End Function
    End Class

    ''' <summary>
    ''' A backup file holds backup sets one after another: the mark, name, description, database,
    ''' the data's length and the data.
    ''' </summary>
    Friend Module BackupSets
        Friend Const SetMark As String = "SQLDMO backup set"

        ''' <summary>Writes data in steps of stepPercent, reporting each step.</summary>
        Friend Sub WriteInSteps(ByVal data As Byte(), ByVal target As Stream, ByVal stepPercent As Integer, ByVal report As Action(Of Integer))
            Dim done As Integer = 0
            For percent As Integer = stepPercent To 100 Step stepPercent
                Dim upTo As Integer = CInt(CLng(data.Length) * percent \ 100)
                target.Write(data, done, upTo - done)
                done = upTo
                report(percent)
            Next
            target.Write(data, done, data.Length - done)
        End Sub
    End Module

    Public Class Backup
        Public Event PercentComplete(ByVal Message As String, ByVal Percent As Integer)

        Public Property Files As String
        Public Property Database As String
        Public Property BackupSetName As String = ""
        Public Property BackupSetDescription As String = ""
        Public Property TruncateLog As Integer
        ''' <summary>True starts Files anew; False appends the set to the sets already there.</summary>
        Public Property Initialize As Boolean
        Public Property PercentCompleteNotification As Integer = 10

        Public Sub SQLBackup(ByVal Server As SQLServer)
            Dim data As Byte() = File.ReadAllBytes(Server.DatabaseFile(Database))
            Using w As New BinaryWriter(New FileStream(Files, If(Initialize, FileMode.Create, FileMode.Append)))
                w.Write(SetMark)
                w.Write(BackupSetName)
                w.Write(BackupSetDescription)
                w.Write(Database)
                w.Write(data.Length)
                WriteInSteps(data, w.BaseStream, PercentCompleteNotification,
                             Sub(p) RaiseEvent PercentComplete(p & " percent backed up.", p))
            End Using
        End Sub
    End Class

    Public Class Restore
        Public Event PercentComplete(ByVal Message As String, ByVal Percent As Integer)

        Public Property Files As String
        Public Property Database As String
        Public Property ReplaceDatabase As Boolean
        Public Property PercentCompleteNotification As Integer = 10

        ''' <summary>Restores the first set in Files as Database.</summary>
        Public Sub SQLRestore(ByVal Server As SQLServer)
            Dim target As String = Server.DatabaseFile(Database)
            If File.Exists(target) AndAlso Not ReplaceDatabase Then
                Throw New IOException("[SQL Server] The database " & Database & " already exists.")
            End If
            Dim data As Byte()
            Using r As New BinaryReader(File.OpenRead(Files))
                If r.ReadString() <> SetMark Then
                    Throw New InvalidDataException("[SQL Server] " & Files & " holds no backup set.")
                End If
                r.ReadString()
                r.ReadString()
                r.ReadString()
                data = r.ReadBytes(r.ReadInt32())
            End Using
            Using db As New FileStream(target, FileMode.Create)
                WriteInSteps(data, db, PercentCompleteNotification,
                             Sub(p) RaiseEvent PercentComplete(p & " percent restored.", p))
            End Using
        End Sub
    End Class

End Namespace

' Holds the shared paths and the database helpers behind the backup and restore form.
' GetSysDefaults reads folder paths from a defaults file, GoBackup ends the running application
' and starts frmProgress's timer, and doBackup and doRestore drive SQL-DMO objects against the
' local SQLEXPRESS instance. Both show a message and leave Err.Number set on failure, which the
' calling workers read.
Imports System.IO

Module modBackup

    'Don't monkey around here!!!

    Public isBackUp As Boolean = False
    Public datPath As String
    Public letPath As String
    Public DefDatabasePath As String
    Dim oSQLServer As New SQLDMO.SQLServer
    Private WithEvents oBackup As New SQLDMO.Backup
    Private WithEvents oRestore As New SQLDMO.Restore
    Public ProcName As String = "TotalFishv2"
    Private Const _BACKUPFILE As String = "G:\testBU.bak"
    Private Const _INSTANCE As String = ".\SQLEXPRESS"

    ' The SQL Server login comes from the application settings (TSbackup.exe.config).
    Private ReadOnly _USER As String = My.Settings.SqlUser
    Private ReadOnly _PWD As String = My.Settings.SqlPassword
    Private Const _DATABASE As String = "TFData"
    ''' <summary>
    ''' This is both the backup target and the file BWBackup_DoWork adds to the zip; doBackup writes
    ''' here whatever fname it receives.
    ''' </summary>
    Public fle As String = "C:\Temp\TotalFishv2\dbBackup.bak"
    Public foldersToAdd As String
    Public ZipFile As String
    Public appFile As String = "TotalFishv2.exe"
    Public AppTitle As String = "TotalFish"

    Public Sub GetSysDefaults()
        On Error Resume Next
        If Not (File.Exists("C:\Windows\System32\ZalmeVik\TFdefaults.txt")) Then
            MsgBox("You cannot run a backup until you have set your system defaults")
            Application.Exit()
            ' Application.Exit does not stop frmProgress_Load, which would go on to the backup.
            End
        Else
            Dim sr As System.IO.StreamReader
            sr = File.OpenText("C:\Windows\System32\ZalmeVik\TFdefaults.txt")

            Dim strdefaults As String = sr.ReadToEnd()
            sr.Close()

            Dim SplitLoc As Array
            ' The defaults file holds "**"-separated fields and indexes 0, 1 and 8 are read, so it
            ' needs at least nine; with fewer, the index error is skipped and that variable keeps
            ' its previous value.
            SplitLoc = Split(strdefaults, "**")

            datPath = SplitLoc(0)
            letPath = SplitLoc(1)
            DefDatabasePath = SplitLoc(8)

        End If

        foldersToAdd = letPath & "||"
    End Sub

    Public Sub GoBackup()
        MsgBox(MdlSettings.AppName & " will temporarily close. Click OK to continue.")
        Dim i As Integer
        Dim objProcess() As System.Diagnostics.Process = System.Diagnostics.Process.GetProcesses
        For i = 0 To objProcess.Length - 1
            System.Diagnostics.Debug.WriteLine(objProcess(i).ProcessName)
            ' Matching ignores case, and every process with that name is ended, not just the first
            ' one found.
            If UCase(objProcess(i).ProcessName) = UCase(ProcName) Then
                objProcess(i).Kill()
            End If
        Next
        ' This enables the timer of the default frmProgress instance; Timer1_Tick starts the
        ' backup worker after five ticks.
        frmProgress.Timer1.Enabled = True

    End Sub

    Public Sub doBackup(ByVal fname As String)
        On Error Resume Next
        ' Clearing Err here means a non-zero number afterwards comes from this call alone, which
        ' BWBackup_DoWork relies on.
        Err.Number = 0

        If Not System.IO.Directory.Exists("C:\Temp\TotalFishv2") Then
            System.IO.Directory.CreateDirectory("C:\Temp\TotalFishv2")
        End If

        With modBackup.oBackup

            .Files = fle
            .Database = _DATABASE
            .BackupSetName = _USER
            .BackupSetDescription = "Backup from TotalFish application"

            oSQLServer.Connect(_INSTANCE, _USER, _PWD)
            .TruncateLog = 3
            ' Initialize makes the backup overwrite any earlier backup sets in the file instead of
            ' appending to them.
            .Initialize = True

            ' PercentComplete then fires every 5 percent, and oBackup_Percentage moves the bar.
            .PercentCompleteNotification = 5
            .SQLBackup(oSQLServer)
            oSQLServer.DisConnect()

        End With
        If Not Err.Number = 0 Then
            MessageBox.Show("There was a problem backing up the data. Try again. If you receive this error again contact support.", _
                "Message", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If

    End Sub

    Public Sub doRestore(ByVal fle As String)
        On Error Resume Next
        ' Same reset as in doBackup; BWrestore_DoWork reads Err.Number right after this call to
        ' set e.Cancel.
        Err.Number = 0
        With modBackup.oRestore
            .Files = fle
            .Database = _DATABASE
            .ReplaceDatabase = True
            oSQLServer.Connect(_INSTANCE, _USER, _PWD)
            .PercentCompleteNotification = 5
            .SQLRestore(oSQLServer)
            oSQLServer.DisConnect()
        End With
        If Not Err.Number = 0 Then
            MessageBox.Show("There was a problem restoring the data. Try again. If you receive this error again contact support.", _
                "Message", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If
    End Sub

    Public Sub chkMsg(ByVal message As String)
        MsgBox(message)
    End Sub

    Public Sub oBackup_Percentage(ByVal message As String, ByVal percent As Integer) Handles oBackup.PercentComplete

        frmProgress.ProgressBar1.Value = percent

    End Sub

    Public Sub oRestore_Percentage(ByVal message As String, ByVal percent As Integer) Handles oRestore.PercentComplete

        frmProgress.ProgressBar1.Value = percent

    End Sub

End Module

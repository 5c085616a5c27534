' Runs either a backup or a restore behind a progress form, chosen by isBackUp once the system
' defaults are loaded. A backup waits for five Timer1 ticks, then a worker dumps the database to a
' .bak file, zips it with the folders in foldersToAdd and hands over to frmMailSupport. A restore
' unpacks a chosen zip with a typed password into the temp folder, replaces the files in letPath
' and restores the database from the unpacked .bak. Each worker reports fixed percentages that its
' ProgressChanged handler turns into a label and bar position.
Imports System.IO

Public Class frmProgress

    Private Sub frmProgress_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' GetSysDefaults must run first because it fills letPath and foldersToAdd, which both
        ' workers read, and it ends the program when the defaults file is missing.
        GetSysDefaults()
        Me.Archive1.DefaultEncryption = Dart.PowerTCP.Zip.Encryption.None
        If isBackUp Then
            GoBackup()
        ElseIf OFD1.ShowDialog() = DialogResult.OK Then
            ZipFile = OFD1.FileName
            ' ZipFile is a module field so the restore worker can read the chosen path; cancelling
            ' the dialog closes the form with nothing done.
            BWrestore.RunWorkerAsync()
        Else
            Me.Close()
        End If
    End Sub

    Private Sub BWBackup_DoWork(ByVal sender As System.Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles BWBackup.DoWork
        BWBackup.ReportProgress(25)
        doBackup(fle)
        ' doBackup has shown its own message when the database backup failed.
        If Err.Number <> 0 Then
            e.Cancel = True
            Exit Sub
        End If
        BWBackup.ReportProgress(50)
        Dim SplitLoc As Array
        ' foldersToAdd is a list joined with "||"; each piece goes into the archive after the
        ' database backup file that doBackup just wrote.
        SplitLoc = Split(foldersToAdd, "||")
        Dim i As Integer = 0
        Me.Archive1.Add("C:\Temp\TotalFishv2\dbBackup.bak")
        For i = 0 To SplitLoc.Length - 1
            Me.Archive1.Add(SplitLoc(i))
        Next
        BWBackup.ReportProgress(75)
        Me.Archive1.Zip("C:\Temp\TotalFishv2\TFdata.zip")
    End Sub

    Private Sub BWBackup_ProgressChanged(ByVal sender As Object, ByVal e As System.ComponentModel.ProgressChangedEventArgs) Handles BWBackup.ProgressChanged
        If e.ProgressPercentage = 25 Then
            Me.Label1.Text = "Backing up Database"
            Me.ProgressBar1.Value = 25
        End If
        If e.ProgressPercentage = 50 Then
            Me.Label1.Text = "Adding Files"
            Me.ProgressBar1.Value = 50
        End If
        If e.ProgressPercentage = 75 Then
            Me.Label1.Text = "Completing Backup Process"
            Me.ProgressBar1.Value = 75
        End If
    End Sub

    Private Sub BWBackup_RunWorkerCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles BWBackup.RunWorkerCompleted
        ' e.Error only carries exceptions thrown in DoWork, such as from the archive calls; a
        ' failed database backup arrives as Cancelled instead, already reported by doBackup.
        If e.Error IsNot Nothing Then
            MsgBox("There was a problem backing up the data. Try again. If you receive this error again contact support." & vbNewLine & vbNewLine & e.Error.Message)
        End If
        ' Without a finished archive there is nothing to send to support.
        If e.Cancelled OrElse e.Error IsNot Nothing Then
            Me.Close()
            Exit Sub
        End If
        Me.ProgressBar1.Value = 100
        Me.Visible = False
        frmMailSupport.Show()
    End Sub

    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        ' Label2 works as a tick counter through Val, so starting from 0 it reads 5 after five
        ' ticks, the bar has moved 35 points, and the backup worker starts.
        Label2.Text = Val(Label2.Text) + 1
        ProgressBar1.Value = ProgressBar1.Value + 7
        If Label2.Text = 5 Then
            Label2.Text = 0
            Label1.Text = "Backing up Database"
            BWBackup.RunWorkerAsync()
            ' Disabling the timer prevents a second RunWorkerAsync, which would throw while the
            ' worker is still busy.
            Timer1.Enabled = False
        End If
    End Sub

    Private Sub BWrestore_DoWork(ByVal sender As System.Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles BWrestore.DoWork
        Dim pwd As String = InputBox("Enter password.", AppTitle & "Restore Utility")
        ' From here an error does not stop the work; it is checked after the unzip, the copy and the
        ' database restore.
        On Error Resume Next
        BWrestore.ReportProgress(10)
        ' The password has to be set before Open and Unzip; a failure in either is caught by the
        ' Err check below.
        Me.Archive1.Password = pwd
        Me.Archive1.Open(ZipFile)
        Me.Archive1.Unzip("C:\Temp\TotalFishv2")
        If Err.Number <> 0 Then
            MsgBox("There was an error when trying to restore your data. Make sure you have entered a correct password." & vbNewLine & vbNewLine & Err.Description)
            Application.Exit()
            Exit Sub
        End If
        BWrestore.ReportProgress(25)

        Dim dirInfo As New DirectoryInfo(letPath)
        Dim fileInfo As FileInfo

        'Get a listing of files in this folder. 
        For Each fileInfo In dirInfo.GetFiles("*.*")

            'Delete the file. 
            fileInfo.Delete()

        Next fileInfo

        Dim dirInfo2 As New DirectoryInfo("C:\Temp\TotalFishv2")
        Dim fileInfo2 As FileInfo

        'Get a listing of files in this folder. 
        For Each fileInfo2 In dirInfo2.GetFiles("*.*")

            ' The .bak stays in the temp folder for doRestore; every other unpacked file is copied
            ' into letPath.
            If fileInfo2.Extension = ".bak" Then
            Else
                'Copy file to target directory 
                fileInfo2.CopyTo(Path.Combine(letPath, fileInfo2.Name))
            End If

        Next fileInfo2
        ' A failed delete or copy is skipped and the loop goes on, but Err keeps its number, so
        ' this single check sees a failure in either loop.
        If Err.Number <> 0 Then
            MsgBox("There was an error when trying to restore your data." & vbNewLine & vbNewLine & Err.Description)
            e.Cancel = True
            Exit Sub
        End If
        BWrestore.ReportProgress(60)
        doRestore(Path.Combine("C:\Temp\TotalFishv2", "dbBackup.bak"))
        ' doRestore has shown its own message when the database restore failed.
        e.Cancel = Err.Number <> 0
        BWrestore.ReportProgress(100)
    End Sub

    Private Sub BWrestore_ProgressChanged(ByVal sender As Object, ByVal e As System.ComponentModel.ProgressChangedEventArgs) Handles BWrestore.ProgressChanged
        If e.ProgressPercentage = 10 Then
            Me.Label1.Text = "Decompressing Backup"
            Me.ProgressBar1.Value = 10
        End If
        If e.ProgressPercentage = 25 Then
            Me.Label1.Text = "Copying Dependent Files"
            Me.ProgressBar1.Value = 25
        End If
        If e.ProgressPercentage = 60 Then
            Me.Label1.Text = "Restoring Database Files"
            Me.ProgressBar1.Value = 60
        End If
    End Sub

    Private Sub BWrestore_RunWorkerCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles BWrestore.RunWorkerCompleted
        If e.Cancelled Then
            Me.Close()
            Exit Sub
        End If
        Me.ProgressBar1.Value = 100
        MsgBox("Restore process complete. Check your data.", MsgBoxStyle.Information, MdlSettings.AppName)
        Me.Close()
    End Sub

End Class

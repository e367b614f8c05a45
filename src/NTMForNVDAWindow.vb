' Manages theme folders for NVDA from a Windows Forms window. On load it looks for a running nvda
' process, unpacks the bundled Default archive and creates a No Theem folder, then lists every
' subfolder of the theems directory by name. Adding extracts a chosen zip into that directory and
' asks before overwriting. Using writes the chosen theme's path, with doubled backslashes, into
' theem.ntm. Removing deletes a folder unless theem.ntm already names it. The list is read again
' from disk whenever it gains focus, and the in-use check in btnRemove_Click depends on the exact
' text that btnUse_Click and ConvertPath write.
Imports System.IO

Public Class NTMForNVDAWindow

    Dim userData As String = System.Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData)
    ''' <summary>
    ''' Resolves to the nvda folder under the user's roaming application data; both the theems
    ''' folder and theem.ntm live here.
    ''' </summary>
    Dim userConfig As String = My.Computer.FileSystem.CombinePath(userData, "nvda")
    Dim UserTheem As String = My.Computer.FileSystem.CombinePath(userConfig, "theems")
    ''' <summary>
    ''' Set only by btnRemove_Click, as the full path of the folder about to be deleted.
    ''' </summary>
    Dim selectedTheem As String
    ''' <summary>
    ''' Holds a single line naming the active theme, overwritten by each successful use.
    ''' </summary>
    Dim iniFile As String = My.Computer.FileSystem.CombinePath(userConfig, "theem.ntm")

    Private Sub NTMForNVDAWindow_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Any runtime error in the three calls below jumps to the label, so a failure in one step
        ' silently skips the steps after it.
        On Error GoTo skipRest
        CheckIfNVDARunning()
        ' Runs before reloadTheem so the theems folder, created along with No Theem, usually
        ' exists by the time the list is filled.
        setupTheems()
        reloadTheem()
skipRest:
    End Sub
    ''' <summary>
    ''' Rebuilds lstDIR from the subfolders of the theems folder; loose files in that folder are
    ''' never listed.
    ''' </summary>
    Private Sub reloadTheem()
        lstDIR.Items.Clear()
        If Not (Directory.Exists(UserTheem)) Then
            If MessageBox.Show("No theems folder found in your NVDA config directory do you want to create it now?", "set up wizerd", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then
                Directory.CreateDirectory(UserTheem)
            Else
                ' Leaves the list empty when the user declines to create the folder.
                Exit Sub
            End If
        End If
        ' GetDirectories returns full paths, so only the last segment is kept for display and
        ' later joined back onto UserTheem.
        Dim theem() As String = Directory.GetDirectories(UserTheem)
        If theem.Length = 0 Then
            lstDIR.Items.Clear()
        End If
        For Each dir As String In theem
            ' FileInfo is used only to take the final path segment, for example "Default" from
            ' "...\nvda\theems\Default".
            Dim dirInfo As New System.IO.FileInfo(dir)
            Dim theemName As String = dirInfo.Name
            lstDIR.Items.Add(theemName)
        Next
    End Sub

    Private Sub setupTheems()
        Dim DefaultTheem As String = My.Computer.FileSystem.CombinePath(UserTheem, "Default")
        Dim NoTheem As String = My.Computer.FileSystem.CombinePath(UserTheem, "No Theem")
        Dim examplesPath As String = My.Computer.FileSystem.CombinePath(My.Application.Info.DirectoryPath, "examples")
        If Not (Directory.Exists(NoTheem)) Then
            ' CreateDirectory also creates any missing parents, so this line can bring the nvda
            ' and theems folders into existence.
            Directory.CreateDirectory(NoTheem)
        End If
        Dim DefaultTheemPath = My.Computer.FileSystem.CombinePath(examplesPath, "Default.zip")
        Try
            ' This runs on every launch and overwrites any existing Default files. A missing
            ' archive, or an entry that fails to extract, reaches the Catch below.
            ZipExtract(DefaultTheemPath, UserTheem)
        Catch ex As Exception
            MessageBox.Show("Can not install default theem into your theems directory, make sure the file: " + DefaultTheemPath + " is exist, and try again.", "Default theem can not be found", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Sub

    Private Sub CheckIfNVDARunning()
        For Each runningProcess As System.Diagnostics.Process In System.Diagnostics.Process.GetProcesses
            ' ProcessName has no ".exe" suffix, and lowering the case lets "NVDA" match too.
            If runningProcess.ProcessName.ToLower = "nvda" Then
                Exit Sub
            End If
        Next
        MessageBox.Show("NVDA is not running, please run it first, and then try again", "NVDA is not running", MessageBoxButtons.OK, MessageBoxIcon.Error)
        ' Application.Exit returns to the caller, so NTMForNVDAWindow_Load still runs setupTheems and
        ' reloadTheem after this.
        Application.Exit()
    End Sub

    Private Sub btnRemove_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRemove.Click
        ' A missing theems folder is treated like an empty one rather than making GetDirectories
        ' throw.
        Dim exist() As String = If(Directory.Exists(UserTheem), Directory.GetDirectories(UserTheem), New String() {})
            If exist.Length = 0 Then
                MessageBox.Show("There is no any theem installed in theems directory", "No theem to delete", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                lstDIR.Items.Clear()
                Exit Sub
            End If
        If lstDIR.SelectedIndex = -1 Then
            MessageBox.Show("Select a theem to delete first", "No theem selected", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If
        ' SelectedItem is the displayed folder name, so joining it to UserTheem rebuilds the full
        ' folder path.
        selectedTheem = My.Computer.FileSystem.CombinePath(UserTheem, lstDIR.SelectedItem)
        If Directory.Exists(selectedTheem) Then
            If MessageBox.Show("Are you sure you want to delete this theem: " & lstDIR.SelectedItem & ", this can not be reverse", "are you sure", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then
                ' check if theem is in use
                If File.Exists(iniFile) Then
                    Dim content As String = My.Computer.FileSystem.ReadAllText(iniFile)
                    ' Must match the format written in btnUse_Click: the theme name between two pairs
                    ' of backslash characters.
                    If content.EndsWith("\\" & lstDIR.SelectedItem & "\\") Then
                        MessageBox.Show("Can not delete theem, this theem is currentlyin use", "THEEM IS IN USE", MessageBoxButtons.OK, MessageBoxIcon.Error)
                        Exit Sub
                    End If
                End If
                Try
                    ' delete theem
                    Directory.Delete(selectedTheem, True)
                    ' The entry leaves the list only after the delete succeeds, so a failed delete
                    ' keeps it visible.
                    lstDIR.Items.Remove(lstDIR.SelectedItem)
                    MessageBox.Show("Theem deleted successfully", "success", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Catch ex As IOException
                    MessageBox.Show("Can not delete theem, it maybe deleted already", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                End Try
            End If
        Else
            MessageBox.Show("Theem not found, it may be deleted already", "Theem not found", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End If

    End Sub

    ''' <summary>
    ''' Reloading on Enter picks up folders that were added or removed outside this window since the
    ''' last refresh.
    ''' </summary>
    Private Sub UpdateList(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lstDIR.Enter
        reloadTheem()
    End Sub

    Private Sub btnAdd_Click(sender As System.Object, e As System.EventArgs) Handles btnAdd.Click
        If ofdZip.ShowDialog() = Windows.Forms.DialogResult.OK Then
            Dim selectedFile As String = ofdZip.FileName
            If MessageBox.Show("Do you want to install theem from the following file: " + selectedFile, "Theem Installation", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then
                Try
                    ' Runs a first pass with ExtractExistingFileAction.Throw, so a name collision
                    ' raises a ZipException and the user is asked before anything is replaced.
                    Using zip As Ionic.Zip.ZipFile = Ionic.Zip.ZipFile.Read(selectedFile)
                        For Each ZipEntry As Ionic.Zip.ZipEntry In zip
                            ' Entries extracted before a collision stay on disk, and the update
                            ' pass below overwrites them along with the rest.
                            ZipEntry.Extract(UserTheem, Ionic.Zip.ExtractExistingFileAction.Throw)
                        Next
                        MessageBox.Show("The theem was instald successfully", "congratulations", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    End Using
                Catch ex As Ionic.Zip.ZipException When Ionic.Zip.ZipFile.IsZipFile(selectedFile, True)
                    ' The zip reads and extracts whole, so the exception came from a file that is
                    ' already there.
                    If MessageBox.Show("This theem is already exist, do you want to update it?", "confirmation ", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then
                        Try
                            ' The second pass overwrites silently and extracts every entry again,
                            ' not only the ones that collided.
                            ZipExtract(selectedFile, UserTheem)
                            MessageBox.Show("The theem was instald successfully", "congratulations", MessageBoxButtons.OK, MessageBoxIcon.Information)
                        Catch exception As System.Exception
                            MessageBox.Show("Can not install theem from the file: " + selectedFile, "Theem can not be installed", MessageBoxButtons.OK, MessageBoxIcon.Error)
                        End Try
                    End If
                Catch ex As Exception
                    MessageBox.Show("Can not install theem from the file: " + selectedFile, "Theem can not be installed", MessageBoxButtons.OK, MessageBoxIcon.Error)
                End Try
            End If
        End If
    End Sub

    Private Sub btnUse_Click(sender As System.Object, e As System.EventArgs) Handles btnUse.Click
        If lstDIR.SelectedIndex = -1 Then
            MessageBox.Show("Select a theem to use first", "No theem selected", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If
        ' If creation fails the code still goes on to the confirmation, and the writer below
        ' creates the file itself.
        If (Not (File.Exists(iniFile))) Then
            Try
                Dim sw As StreamWriter = System.IO.File.CreateText(iniFile)
                sw.Close()
            Catch ex As Exception
                MessageBox.Show("Can not create file: " + iniFile, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try
        End If
        If MessageBox.Show("Do you want to use this theem: " & lstDIR.SelectedItem, "use this theem?", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then
            ' For C:\x\theems and the name Dark this gives C:\\x\\theems\\Dark\\, the text that
            ' btnRemove_Click later looks for at the end of the file.
            Dim selecTheem As String = ConvertPath(UserTheem) & lstDIR.SelectedItem & "\\"
            Try

                ' Passing False truncates the file, so it only ever holds the latest choice.
                Dim writer As New StreamWriter(iniFile, False)
                writer.Write(selecTheem)
                writer.Close()

            Catch ex As Exception
                If MessageBox.Show("Can not write to file: " & iniFile & ". make sure the path is writable and accessable", "Can not write to file: ", MessageBoxButtons.RetryCancel, MessageBoxIcon.Error) = Windows.Forms.DialogResult.Retry Then
                    ' Retrying re-enters the whole handler, so the user is asked to confirm the
                    ' theme again.
                    Call btnUse_Click(sender, e)
                End If
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Rejoins the path with each separator doubled and appends a trailing pair; Visual Basic
    ''' strings have no escapes, so "\\" is two literal backslashes.
    ''' </summary>
    Private Function ConvertPath(ByVal Path As String) As String
        Dim ary As String() = Path.Split("\")
        Dim length As Integer = ary.Length
        ' Reversing and then reading from index length - cnt restores the original order. For
        ' "C:\a\b" the reversed parts are b, a, C:, and the loop appends C:\\, then a\\, then b\\
        ' when cnt reaches length.
        Array.Reverse(ary)
        Dim cnt As Integer = 1
        Dim sb As New System.Text.StringBuilder
        Do While (length >= cnt)
            ' Appends the original last part and stops; an empty input splits into one empty part
            ' and yields just "\\".
            If ((length - cnt) = 0) Then
                sb.Append(ary(0) & "\\")
                Exit Do
            End If
            sb.Append(ary(length - cnt) & "\\")
            cnt = cnt + 1
        Loop
        Return sb.ToString
    End Function

    Private Sub btnAbout_Click(sender As System.Object, e As System.EventArgs) Handles btnAbout.Click
        MessageBox.Show("NVDA Theem Manager:" + vbCrLf + "Version: 1.0" + vbCrLf + "Auther: Sample Author" + vbCrLf + "Website: http://www.theme-manager.example/" + vbCrLf + vbCrLf + vbCrLf + "This program is free software; you can redistribute it and/or modify it under the terms of the GNU General Public License as published by the Free Software Foundation; either version 2 of the License, or (at your option) any later version.  This program is distributed in the hope that it will be useful, but WITHOUT ANY WARRANTY; without even the implied warranty of MERCHANTABILITY or FITNESS FOR A PARTICULAR PURPOSE.  See the GNU General Public License for more details.", "About NTM For NVDA", MessageBoxButtons.OK, MessageBoxIcon.Information)
    End Sub

    Private Sub btnHelp_Click(sender As System.Object, e As System.EventArgs) Handles btnHelp.Click
        Dim readme As String = My.Computer.FileSystem.CombinePath(My.Application.Info.DirectoryPath, "readme.txt")
        Try
            If File.Exists(readme) Then
                ' Process.Start on a .txt path opens it with the program the shell associates with
                ' that extension; any failure is swallowed below.
                Process.Start(readme)
            Else
                MessageBox.Show("Help file can not be found", "File not found", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End If
        Catch ex As Exception

        End Try
    End Sub

    Private Sub lstDIR_SelectedIndexChanged(sender As System.Object, e As System.EventArgs) Handles lstDIR.SelectedIndexChanged

    End Sub

    Private Sub btnExit_Click(sender As System.Object, e As System.EventArgs) Handles btnExit.Click
        Application.Exit()
    End Sub

    ''' <summary>
    ''' Extracts every entry under ExtractionPath, replacing existing files; errors reach the
    ''' caller, and the Using block closes the archive either way.
    ''' </summary>
    Private Sub ZipExtract(ByVal ArchivePath As String, ByVal ExtractionPath As String)
        Using zip As Ionic.Zip.ZipFile = Ionic.Zip.ZipFile.Read(ArchivePath)
            Try
                For Each ZipEntry As Ionic.Zip.ZipEntry In zip
                    ZipEntry.Extract(ExtractionPath, Ionic.Zip.ExtractExistingFileAction.OverwriteSilently)
                Next
            Catch exception As System.Exception
                Throw
            End Try
        End Using
    End Sub

    ''' <summary>
    ''' Pressing Enter in the list works like the Use button, with the same selection check and
    ''' confirmation.
    ''' </summary>
    Private Sub UseTheem(ByVal sender As Object, e As System.Windows.Forms.KeyEventArgs) Handles lstDIR.KeyDown
        Select Case e.KeyCode
            Case Keys.Enter
                Call btnUse_Click(sender, e)
        End Select
    End Sub

    Private Sub showhelp(ByVal sender As System.Object, ByVal hlpevent As System.Windows.Forms.HelpEventArgs) Handles Me.HelpRequested
        ' Passing HelpEventArgs works because btnHelp_Click ignores its event arguments.
        Call btnHelp_Click(sender, hlpevent)
    End Sub

    Private Sub helpKey(ByVal sender As Object, e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        ' Mono raises no HelpRequested for F1, so the key opens the readme here. Handled keeps Windows
        ' from raising HelpRequested as well.
        If e.KeyCode = Keys.F1 Then
            e.Handled = True
            Call btnHelp_Click(sender, e)
        End If
    End Sub
End Class

Imports System.IO

''' <summary>
''' One test a job of the main window, then the rules that Use, Add and Remove rest on.
''' </summary>
Public Class NTMForNVDAWindowTests

    ''' <summary>
    ''' Runs the program through Main, as at a real start, rather than through Dialogs.Show.
    ''' </summary>
    <Fact>
    Public Sub Start_InstallsDefault_MakesNoTheem_AndListsTheFolders()
        ' True starts the nvda stub and waits for the process, so Main finds NVDA running. No
        ' answers are queued, so any message would be recorded in Captions, which must stay empty.
        Using dialogs As New Dialogs(True)
            Dim listed As String() = Nothing
            ' Main runs its own message loop and returns only when the window closes. This timer
            ' polls inside that loop, copies the list once the window is visible, then clicks Exit
            ' to end Main.
            Using look As New Timer With {.Interval = 50, .Enabled = True}
                AddHandler look.Tick, Sub()
                                          Dim window = Application.OpenForms.OfType(Of NTMForNVDAWindow).FirstOrDefault()
                                          ' Checking listed makes the copy and the Exit click
                                          ' happen once, even if more ticks arrive before the loop
                                          ' ends.
                                          If window Is Nothing OrElse Not window.Visible OrElse listed IsNot Nothing Then Exit Sub
                                          listed = window.lstDIR.Items.Cast(Of String).ToArray()
                                          window.btnExit.PerformClick()
                                      End Sub
                NTM_For_NVDA.My.MyApplication.Main(New String() {})
            End Using
            Assert.Equal({"Default", "No Theem"}, listed)
            ' The text ends with a bare line feed, vbLf, not vbCrLf.
            Assert.Equal("The Default theem of NTM For NVDA." & vbLf, File.ReadAllText(Path.Combine(dialogs.Theems, "Default", "theem.txt")))
            Assert.Empty(dialogs.Captions)
        End Using
    End Sub

    <Fact>
    Public Sub Start_WithoutNVDA_SaysSoAndExits()
        ' Set only after Main returns, so it stays Nothing while the program keeps running.
        Dim captions As List(Of String) = Nothing
        ' On a thread of its own, so that a program that goes on running fails the test.
        Dim start As New Threading.Thread(Sub()
                                              ' False starts no nvda stub. With no answers queued,
                                              ' the single message gets OK.
                                              Using dialogs As New Dialogs(False)
                                                  NTM_For_NVDA.My.MyApplication.Main(New String() {})
                                                  captions = dialogs.Captions
                                              End Using
                                          End Sub) With {.IsBackground = True}
        ' IsBackground lets the test process end even if this thread stays stuck in Main.
        start.Start()
        ' Join waits up to ten seconds and returns False if the thread is still running then.
        Assert.True(start.Join(10000), "The program goes on after the message.")
        Assert.Equal({"NVDA is not running"}, captions)
    End Sub

    <Fact>
    Public Sub Use_WritesThePathOfTheSelectedTheem_WithDoubledBackslashes()
        ' The Yes answers the confirmation that Use asks.
        Using dialogs As New Dialogs(True, DialogResult.Yes)
            Dim window = dialogs.Show()
            window.lstDIR.SelectedItem = "Default"
            window.btnUse.PerformClick()
            Assert.Equal({"use this theem?"}, dialogs.Captions)
            ' The application data folder holds a backslash in its name, so ConvertPath splits there.
            Assert.Equal(dialogs.Theems.Replace("\", "\\") & "\\Default\\", File.ReadAllText(Path.Combine(dialogs.Config, "nvda", "theem.ntm")))
        End Using
    End Sub

    <Fact>
    Public Sub Use_ByEnterInTheList_AsksForASelectionFirst()
        ' The first Enter comes with nothing selected, so its message takes the OK. The second
        ' Enter, on No Theem, takes the Yes.
        Using dialogs As New Dialogs(True, DialogResult.OK, DialogResult.Yes)
            Dim window = dialogs.Show()
            Dialogs.Press(window.lstDIR, Keys.Enter)
            window.lstDIR.SelectedItem = "No Theem"
            Dialogs.Press(window.lstDIR, Keys.Enter)
            Assert.Equal({"No theem selected", "use this theem?"}, dialogs.Captions)
            Assert.EndsWith("No Theem\\", File.ReadAllText(Path.Combine(dialogs.Config, "nvda", "theem.ntm")))
        End Using
    End Sub

    <Fact>
    Public Sub Add_ExtractsTheChosenZipIntoTheems_AndRefusesAFileThatIsNoZip()
        ' Answers in call order: OK opens the zip and Yes installs it; OK closes congratulations
        ' and OK opens the second file. Yes answers its installation question, and the refusal
        ' gets OK from the empty queue.
        Using dialogs As New Dialogs(True, DialogResult.OK, DialogResult.Yes, DialogResult.OK, DialogResult.OK, DialogResult.Yes)
            Dim window = dialogs.Show()
            ' FileName must be set before the click, because OK to the file dialog presses Open
            ' and the dialog takes the name already set.
            window.ofdZip.FileName = MakeZip(dialogs)
            window.btnAdd.PerformClick()
            ' The same path now holds plain text, so the second Add gets a .zip name that is no
            ' zip archive.
            File.WriteAllText(window.ofdZip.FileName, "no zip")
            window.btnAdd.PerformClick()
            Assert.Equal({window.ofdZip.Title, "Theem Installation", "congratulations", window.ofdZip.Title, "Theem Installation", "Theem can not be installed"}, dialogs.Captions)
            ' Dark still holds the text of the first Add, so the failed Add left it untouched.
            Assert.Equal("new", File.ReadAllText(Path.Combine(dialogs.Theems, "Dark", "theem.txt")))
        End Using
    End Sub

    <Fact>
    Public Sub Add_OfATheemAlreadyThere_AsksAndOverwritesIt()
        ' OK opens the zip, the first Yes answers the installation question, and the second Yes
        ' answers the overwrite confirmation. Congratulations gets OK from the empty queue.
        Using dialogs As New Dialogs(True, DialogResult.OK, DialogResult.Yes, DialogResult.Yes)
            Dim window = dialogs.Show()
            Directory.CreateDirectory(Path.Combine(dialogs.Theems, "Dark"))
            File.WriteAllText(Path.Combine(dialogs.Theems, "Dark", "theem.txt"), "old")
            window.ofdZip.FileName = MakeZip(dialogs)
            window.btnAdd.PerformClick()
            ' The confirmation caption ends with a space, exactly as the window shows it.
            Assert.Equal({window.ofdZip.Title, "Theem Installation", "confirmation ", "congratulations"}, dialogs.Captions)
            Assert.Equal("new", File.ReadAllText(Path.Combine(dialogs.Theems, "Dark", "theem.txt")))
        End Using
    End Sub

    <Fact>
    Public Sub Remove_DeletesTheSelectedTheem()
        Using dialogs As New Dialogs(True, DialogResult.Yes)
            Dim window = dialogs.Show()
            window.lstDIR.SelectedItem = "No Theem"
            window.btnRemove.PerformClick()
            Assert.Equal({"are you sure", "success"}, dialogs.Captions)
            Assert.False(Directory.Exists(Path.Combine(dialogs.Theems, "No Theem")))
            ' The list drops the removed theem right after the click.
            Assert.Equal({"Default"}, window.lstDIR.Items.Cast(Of String))
        End Using
    End Sub

    <Fact>
    Public Sub Remove_Refuses_WithNothingSelected_TheTheemInUse_AndNothingInstalled()
        ' OK closes the nothing-selected message and Yes uses Default. The next Yes answers "are
        ' you sure" before the in-use refusal, and the last message gets OK.
        Using dialogs As New Dialogs(True, DialogResult.OK, DialogResult.Yes, DialogResult.Yes)
            Dim window = dialogs.Show()
            window.btnRemove.PerformClick()
            window.lstDIR.SelectedItem = "Default"
            window.btnUse.PerformClick()
            window.btnRemove.PerformClick()
            Assert.True(Directory.Exists(Path.Combine(dialogs.Theems, "Default")))
            ' Theems is emptied on disk while Default stays selected in the list, so the last
            ' Remove meets the case of nothing installed.
            For Each theem In Directory.GetDirectories(dialogs.Theems)
                Directory.Delete(theem, True)
            Next
            window.btnRemove.PerformClick()
            Assert.Equal({"No theem selected", "use this theem?", "are you sure", "THEEM IS IN USE", "No theem to delete"}, dialogs.Captions)
        End Using
    End Sub

    <Fact>
    Public Sub Refresh_ListsFoldersAddedOutside_WhenTheListGetsFocus()
        Using dialogs As New Dialogs(True)
            Dim window = dialogs.Show()
            ' The folder is created only on disk, outside the program.
            Directory.CreateDirectory(Path.Combine(dialogs.Theems, "Dark"))
            ' Moving focus away and back makes the list gain focus anew, which is when the test
            ' expects it to reread the folders.
            window.btnUse.Focus()
            window.lstDIR.Focus()
            Assert.Equal({"Dark", "Default", "No Theem"}, window.lstDIR.Items.Cast(Of String))
        End Using
    End Sub

    <Fact>
    Public Sub Help_ByButtonOrF1_SaysWhenTheReadmeIsMissing()
        Dim readme As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "readme.txt")
        Using dialogs As New Dialogs(True)
            Dim window = dialogs.Show()
            ' With the readme present, this click shows no message, since only two captions are
            ' expected.
            window.btnHelp.PerformClick()
            ' Finally puts the file back, so later tests still find it.
            File.Move(readme, readme & ".away")
            Try
                window.btnHelp.PerformClick()
                ' F1 goes to the About button, so the help key works from a control other than
                ' Help.
                Dialogs.Press(window.btnAbout, Keys.F1)
            Finally
                File.Move(readme & ".away", readme)
            End Try
            Assert.Equal({"File not found", "File not found"}, dialogs.Captions)
        End Using
    End Sub

    <Fact>
    Public Sub About_ShowsTheAboutMessage()
        Using dialogs As New Dialogs(True)
            dialogs.Show().btnAbout.PerformClick()
            Assert.Equal({"About NTM For NVDA"}, dialogs.Captions)
        End Using
    End Sub

    <Fact>
    Public Sub Exit_ByEscape_ClosesTheWindow()
        Using dialogs As New Dialogs(True)
            Dim window = dialogs.Show()
            Dialogs.Press(window.lstDIR, Keys.Escape)
            ' A form shown with Show is disposed when it closes, so IsDisposed tells that Escape
            ' closed it.
            Assert.True(window.IsDisposed)
        End Using
    End Sub

    ''' <summary>A theem zip as users get them: its top folder, Dark, holds the theem's file.</summary>
    Private Shared Function MakeZip(ByVal dialogs As Dialogs) As String
        ' The zip sits in the random temp folder that Dispose deletes as a whole, next to the
        ' application data folder.
        Dim zipPath As String = Path.Combine(Path.GetDirectoryName(dialogs.Config), "Dark.zip")
        Using zip As New Ionic.Zip.ZipFile()
            ' The forward slash makes Dark the top folder in the archive, which is where the Add
            ' tests then read theem.txt.
            zip.AddEntry("Dark/theem.txt", "new")
            zip.Save(zipPath)
        End Using
        Return zipPath
    End Function
End Class

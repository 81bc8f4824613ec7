''' <summary>
''' Tests that drive Form1's update and check what it leaves on the unit's flash and in the
''' LocalMachine registry. Most tests first call Unit.Reset, then press Start through PressStart,
''' which collects and closes the message boxes the press shows. Package, the sample tree beside the
''' program, is shared by every test, so any test that alters it must put it back. The VNC test uses
''' two forms in turn, the second standing for the next run.
''' </summary>
Public Class UpdaterTests
    ''' <summary>
    ''' Parent of the AutoHide and OnTop subkeys, whose "Default" values the update is expected to
    ''' set to 0.
    ''' </summary>
    Private Const TaskbarKey As String = "SOFTWARE\Microsoft\Shell\"

    <Fact>
    Public Sub StartScreenNamesTheVersionsItUpdates()
        Dim version As Version = GetType(Form1).Assembly.GetName().Version
        Using form As New Form1
            form.Show()

            Assert.Equal("Press ""Start"" to update the MCT7-MC system software for versions V1.0 to " & version.ToString(3), form.infoLab.Text)
        End Using
    End Sub

    <Fact>
    Public Sub UpdateCopiesThePackageSetsTheTaskbarAndKeepsTheUnitsConfiguration()
        Unit.Reset()
        File.WriteAllText(Flash & "StartUp/other.lnk", "old")
        File.WriteAllText(Flash & "nk/Def/loopRR.cfg", "unit's own")
        Directory.CreateDirectory(Flash & "nk/MCT")
        File.WriteAllText(Flash & "nk/MCT/dropped.dll", "old release")
        ' Both values start at 1 so that reading 0 later shows the update wrote them.
        For Each name As String In {"AutoHide", "OnTop"}
            Microsoft.Win32.Registry.LocalMachine.CreateSubKey(TaskbarKey & name).SetValue("Default", 1)
        Next
        Using form As New Form1
            form.Show()

            Assert.StartsWith("Update Complete!", Assert.Single(PressStart(form)))

            ' One step more than the package's file count, so 40 package files give a Maximum of
            ' 41.
            Assert.Equal(Names(Package()).Length + 1, form.pBar.Maximum)
        End Using
        ' Each pair maps a package folder to its place on flash. The relative names must match
        ' exactly, so the planted nk/MCT/dropped.dll has to be gone.
        For Each tree As String() In {({"MCT", "nk/MCT"}), ({"Help", "nk/Help"}), ({"Resource", "nk/Resource"}), ({"VNC", "VNC"}), ({"Init", "nk/Init"})}
            Assert.Equal(Names(Path.Combine(Package(), tree(0))), Names(Flash & tree(1)))
        Next
        ' other.lnk is removed and desktop.ini kept. Ordinal sorting puts uppercase before
        ' lowercase, so "/desktop.ini" comes last.
        Assert.Equal({"/HideTaskbar.exe", "/MCTRun.lnk", "/desktop.ini"}, Names(Flash & "StartUp"))
        Assert.True(File.Exists(Flash & "Desktop/_.exe"))
        ' The unit's own loopRR.cfg survives, while cloudData.cfg comes from the package.
        Assert.Equal("unit's own", File.ReadAllText(Flash & "nk/Def/loopRR.cfg"))
        Assert.Equal(File.ReadAllText(Path.Combine(Package(), "Def/cloudData.cfg")), File.ReadAllText(Flash & "nk/Def/cloudData.cfg"))
        For Each name As String In {"AutoHide", "OnTop"}
            Assert.Equal(0, Microsoft.Win32.Registry.LocalMachine.OpenSubKey(TaskbarKey & name).GetValue("Default"))
        Next
    End Sub

    <Fact>
    Public Sub UpdateWithVncActiveDisablesItFirstAndRestoresItOnTheNextRun()
        Unit.Reset()
        File.WriteAllText(Flash & "StartUp/VNC Start.lnk", "vnc")
        Using form As New Form1
            form.Show()

            ' The first press only disables VNC: it leaves the marker file, removes the VNC link
            ' and copies nothing.
            Assert.StartsWith("VNC is active and must be auto-disabled!", Assert.Single(PressStart(form)))
        End Using
        Assert.True(File.Exists(Flash & "vncActive.txt"))
        Assert.Equal({"/desktop.ini"}, Names(Flash & "StartUp"))
        Assert.False(Directory.Exists(Flash & "nk/MCT"))

        Using repowered As New Form1
            repowered.Show()

            Assert.StartsWith("Update Complete!", Assert.Single(PressStart(repowered)))
        End Using
        Assert.Contains("/VNC Start.lnk", Names(Flash & "StartUp"))
        Assert.Contains("/MCTRun.lnk", Names(Flash & "StartUp"))
        Assert.False(File.Exists(Flash & "vncActive.txt"))
    End Sub

    <Fact>
    Public Sub UpdateFromAPackageWithoutHelpEndsInAnErrorAndLetsTheOperatorRetry()
        Unit.Reset()
        File.WriteAllText(Flash & "StartUp/other.lnk", "old")
        ' Help is hidden by renaming it, and Finally restores it so that later tests see the full
        ' package.
        Directory.Move(Path.Combine(Package(), "Help"), Path.Combine(Package(), "Help.away"))
        Try
            PressStartAndSeeItFailWithRetryOpen("Error during setup.")
        Finally
            Directory.Move(Path.Combine(Package(), "Help.away"), Path.Combine(Package(), "Help"))
        End Try
        ' StartUp is cleared before the error arises, so other.lnk stays gone.
        Assert.Equal({"/desktop.ini"}, Names(Flash & "StartUp"))
    End Sub

    <Fact>
    Public Sub UpdateThatCannotWriteTheTaskbarStopsAndLetsTheOperatorRetry()
        Unit.Reset()
        ' Mono keeps each key as a folder; a file in its place can't be opened as a key.
        Dim autoHide As String = "/etc/mono/registry/LocalMachine/software/microsoft/shell/autohide"
        ' False makes the delete quiet when the key is absent.
        Microsoft.Win32.Registry.LocalMachine.DeleteSubKeyTree(TaskbarKey & "AutoHide", False)
        File.WriteAllText(autoHide, "not a key")
        Try
            PressStartAndSeeItFailWithRetryOpen("Error during taskbar reg setup.")
        Finally
            File.Delete(autoHide)
        End Try
        ' The registry failure comes before nk/MCT is created.
        Assert.False(Directory.Exists(Flash & "nk/MCT"))
    End Sub

    Private Sub PressStartAndSeeItFailWithRetryOpen(ByVal message As String)
        Using form As New Form1
            form.Show()

            Assert.StartsWith(message, Assert.Single(PressStart(form)))

            ' After a failure, Start must be pressable again and the progress display hidden.
            Assert.True(form.btnSet.Enabled)
            Assert.False(form.pBar.Visible)
            Assert.False(form.waitLab.Visible)
        End Using
    End Sub

    <Fact>
    Public Sub CopyDirectoryWithoutOverwriteKeepsExistingFilesAndNeedsTheSourceAndTheDestinationsParent()
        Dim work As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
        Directory.CreateDirectory(work & "/source")
        Directory.CreateDirectory(work & "/dest")
        File.WriteAllText(work & "/source/kept.cfg", "new")
        File.WriteAllText(work & "/source/added.cfg", "new")
        File.WriteAllText(work & "/dest/kept.cfg", "old")
        Using form As New Form1
            ' False is the no-overwrite flag: kept.cfg stays old while added.cfg is copied.
            form.CopyDirectory(work & "/source", work & "/dest", False)

            Assert.Equal("old", File.ReadAllText(work & "/dest/kept.cfg"))
            Assert.Equal("new", File.ReadAllText(work & "/dest/added.cfg"))
            ' A missing source, or a destination whose parent is missing, both throw
            ' DirectoryNotFoundException.
            Assert.Throws(Of DirectoryNotFoundException)(Sub() form.CopyDirectory(work & "/missing", work & "/dest2"))
            Assert.Throws(Of DirectoryNotFoundException)(Sub() form.CopyDirectory(work & "/source", work & "/missing/dest"))
        End Using
        Directory.Delete(work, True)
    End Sub
End Class

Imports System.IO

Public Class Form1
    Dim f_numFiles As Integer
    Dim f_progBarCnt As Integer
    Private f_vncName As String
    Private f_vncSecurity As String
    Private f_vncPassword As String
    Private f_portNum As Integer
    Private f_vncData(13) As String
    Const C_ceDir As String = "\NorFlash\"

    'Registry Key Enumerations
    Const HKEY_CLASSES_ROOT As Integer = &H80000000
    Const HKEY_CURRENT_USER As Integer = &H80000001
    Const HKEY_LOCAL_MACHINE As Integer = &H80000002
    Const HKEY_USERS As Integer = &H80000003
    Public Declare Function RegFlushKey Lib "CoreDll.dll" (ByVal hkey As Integer) As Integer

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    Public Shared Sub Main()
        Application.Run(New Form1)
    End Sub

    Private Sub Form1_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            Dim Revision As String = System.Reflection.Assembly.GetExecutingAssembly().GetName.Version.ToString()
            infoLab.Text = "Press ""Start"" to update the MCT7-MC system software for versions V1.0 to " & Revision.Substring(0, Revision.LastIndexOf("."))
        Catch ex As Exception

        End Try

    End Sub

    Private Sub btnSet_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSet.Click
        Dim rPath As String
        Dim fReturn As Integer
        Dim vncRunning As Boolean
        Try
            ' Directory of the running executable. The new files are expected under its nk
            ' subfolder.
            rPath = Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly().Location) & "\"
            pBar.Minimum = 0
            pBar.Value = 0
            pBar.Visible = True
            waitLab.Visible = True
            btnSet.Enabled = False
            waitLab.Text = "Please wait..."
            Application.DoEvents()
            getFileNumInDirectories(rPath & "nk")
            ' One slot of slack. CopyDirectory raises Maximum if the count reaches it. For
            ' example, 40 files gives Maximum 41.
            pBar.Maximum = f_numFiles + 1
            f_progBarCnt = 0

            'Insure Taskbar is hidden
            If removeVNC() Then
                ' removeVNC has already saved the VNC state in vncActive.txt and cleared StartUp.
                ' After the repower, the next run finds no VNC shortcut, continues, and restores
                ' it from the marker file.
                MsgBox("VNC is active and must be auto-disabled! Please repower unit and run setup again to continue.", MsgBoxStyle.Exclamation, "VNC Enabled")
                Exit Sub
            End If
            If writeTaskbarReg() = False Then
                ' StartUp is already cleared, so the operator must be able to retry.
                btnSet.Enabled = True
                pBar.Visible = False
                waitLab.Visible = False
                Exit Sub
            End If

            If File.Exists("\NorFlash\vncActive.txt") Then
                vncRunning = True
            End If

            ' Old trees are deleted first so files dropped from the new release do not survive.
            ' nk\Def is never deleted, which keeps existing configuration files.
            If Directory.Exists("\NorFlash\nk\MCT") Then 'Delete MCT dir if Exists
                Directory.Delete("\NorFlash\nk\MCT", True)
            End If
            If Directory.Exists("\NorFlash\nk\Help") Then 'Delete Help dir if Exists
                Directory.Delete("\NorFlash\nk\Help", True)
            End If
            If Directory.Exists("\NorFlash\nk\Resource") Then 'Delete Resource dir if Exists
                Directory.Delete("\NorFlash\nk\Resource", True)
            End If
            If Directory.Exists("\NorFlash\VNC") Then 'Delete VNC dir if Exists
                Directory.Delete("\NorFlash\VNC", True)
            End If
            If Directory.Exists("\NorFlash\nk\Init") Then 'Delete Init dir if Exists
                Directory.Delete("\NorFlash\nk\Init", True)
            End If

            CopyDirectory(rPath & "nk\MCT", "\NorFlash\nk\MCT", True)
            CopyDirectory(rPath & "nk\Help", "\NorFlash\nk\Help", True)
            CopyDirectory(rPath & "nk\Resource", "\NorFlash\nk\Resource", True)
            CopyDirectory(rPath & "nk\VNC", "\NorFlash\VNC", True)
            CopyDirectory(rPath & "nk\Init", "\NorFlash\nk\Init", True)
            ' The shortcut comes from the freshly copied Init directory, so this must run after
            ' the copy into Init.
            If vncRunning Then
                File.Copy("\NorFlash\nk\Init\VNC Start.lnk", "\NorFlash\StartUp\VNC Start.lnk", True)
            End If

            File.Copy("\NorFlash\nk\Init\MCTRun.lnk", "\NorFlash\StartUp\MCTRun.lnk", True)
            If File.Exists("\NorFlash\vncActive.txt") Then
                File.Delete("\NorFlash\vncActive.txt")
            End If

            ' Copied only when absent, so an operator's existing configuration is kept.
            If File.Exists("\NorFlash\nk\Def\cloudData.cfg") = False Then
                File.Copy(rPath & "nk\Def\cloudData.cfg", "\NorFlash\nk\Def\cloudData.cfg", True)
            End If
            If File.Exists("\NorFlash\nk\Def\loopRR.cfg") = False Then
                File.Copy(rPath & "nk\Def\loopRR.cfg", "\NorFlash\nk\Def\loopRR.cfg", True)
            End If

            File.Copy("\NorFlash\nk\Init\_.exe", "\NorFlash\Desktop\_.exe", True)
            File.Copy("\NorFlash\nk\Init\HideTaskbar.exe", "\NorFlash\StartUp\HideTaskbar.exe", True)

            ' Flushing commits the taskbar values written earlier, so they survive the repower the
            ' operator is told to do.
            fReturn = RegFlushKey(HKEY_CURRENT_USER)
            fReturn = RegFlushKey(HKEY_LOCAL_MACHINE)

            waitLab.Visible = False
            pBar.Visible = False
            MsgBox("Update Complete! Please Re-power unit to startup MCT runtime.", MsgBoxStyle.Information, "Repower MCT")
        Catch ex As Exception
            ' Re-enabled so the operator can retry. StartUp is cleared again, and if the VNC
            ' shortcut was already restored, the marker is rewritten so the next run restores it.
            btnSet.Enabled = True
            pBar.Visible = False
            waitLab.Visible = False
            removeVNC()
            MsgBox("Error during setup. A program could be running in memory. Please re-power unit and try again.", MsgBoxStyle.Critical, "Setup")
        End Try


    End Sub

    ''' <summary>
    ''' Returns True only when the VNC shortcut was in StartUp. Deletes every StartUp file except
    ''' desktop.ini. On an error it returns whatever was set so far, without a message.
    ''' </summary>
    Private Function removeVNC() As Boolean
        Dim dirArr() As String
        Dim dirElement As String
        Dim vncActiveFile As StreamWriter = Nothing

        removeVNC = False
        Try
            If File.Exists("\NorFlash\StartUp\VNC Start.lnk") Then
                ' Written before the StartUp files are deleted, so the VNC state is not lost with
                ' the shortcut.
                vncActiveFile = New StreamWriter("\NorFlash\vncActive.txt")
                vncActiveFile.WriteLine("True")
                vncActiveFile.Close()
                vncActiveFile = Nothing
                removeVNC = True
            End If

            dirArr = Directory.GetFiles("\NorFlash\StartUp\")
            For Each dirElement In dirArr
                If (Path.GetFileName(dirElement) = "desktop.ini") Then
                Else
                    File.Delete(dirElement)
                End If
            Next
            Return removeVNC
        Catch ex As Exception
            Return removeVNC
        End Try

    End Function

    ''' <summary>
    ''' Throws if the source or the destination's parent is missing. Creates the destination, then
    ''' recurses into subdirectories. Progress only advances in overwrite mode.
    ''' </summary>
    Public Sub CopyDirectory(ByVal SourcePath As String, ByVal DestPath As String, _
  Optional ByVal Overwrite As Boolean = False)

        Dim SourceDir As New DirectoryInfo(SourcePath)
        Dim DestDir As New DirectoryInfo(DestPath)

        ' the source directory must exist, otherwise throw an exception
        If SourceDir.Exists Then

            ' if destination SubDir's parent SubDir does not exist throw an exception
            If Not DestDir.Parent.Exists Then
                Throw New _
                   DirectoryNotFoundException _
                   ("Destination directory does not exist: " & DestDir.Parent.FullName)

            End If

            If Not DestDir.Exists Then
                DestDir.Create()
            End If

            ' copy all the files of the current directory
            Dim ChildFile As FileInfo
            For Each ChildFile In SourceDir.GetFiles()
                If Overwrite Then
                    ChildFile.CopyTo(Path.Combine(DestDir.FullName, _
                       ChildFile.Name), True)
                    f_progBarCnt += 1
                    ' Keeps Value within Maximum, which a ProgressBar requires when the file count
                    ' exceeds the estimate.
                    If f_progBarCnt >= pBar.Maximum Then
                        pBar.Maximum = f_progBarCnt
                    End If
                    pBar.Value = f_progBarCnt
                Else
                    ' if Overwrite = false, copy the file only if it does not exist
                    ' this is done to avoid an IOException if a file already exists
                    ' this way the other files can be copied anyway...
                    If Not File.Exists(Path.Combine(DestDir.FullName, _
                       ChildFile.Name)) Then
                        ChildFile.CopyTo(Path.Combine(DestDir.FullName, _
                           ChildFile.Name), False)
                    End If
                End If
            Next

            ' copy all the sub directories using recursion
            Dim ChildDir As DirectoryInfo
            For Each ChildDir In SourceDir.GetDirectories()
                CopyDirectory(ChildDir.FullName, _
                   Path.Combine(DestDir.FullName, ChildDir.Name), _
                   Overwrite)
            Next

        Else
            ' if the source SubDir does not exist throw an exception
            Throw New _
               DirectoryNotFoundException _
               ("Source directory does not exist: " & SourceDir.FullName)
        End If

    End Sub
    ''' <summary>
    ''' Sets f_numFiles to the number of files in the whole tree, root included. On an error the
    ''' count stays partial.
    ''' </summary>
    Public Sub getFileNumInDirectories(ByVal sourcePath As String)
        Dim alDir As New ArrayList
        Dim dirArr() As Object
        Dim i As Integer
        Try
            f_numFiles = 0
            GetDirectories(sourcePath, alDir)
            dirArr = alDir.ToArray()
            For i = 0 To UBound(dirArr)
                f_numFiles += Directory.GetFiles(CType(dirArr(i), String)).Length
            Next
            ' GetDirectories lists only subdirectories, so files in the root are added here.
            f_numFiles += Directory.GetFiles(sourcePath).Length
        Catch ex As Exception
            MsgBox("Error during getFileNumInDirectories. Please contact factory.", MsgBoxStyle.Critical, "Setup")
        End Try
    End Sub
    ''' <summary>
    ''' Appends every descendant directory of StartPath to DirectoryList, each level before its
    ''' children. Errors below the top level are shown and skipped.
    ''' </summary>
    Public Sub GetDirectories(ByVal StartPath As String, ByRef DirectoryList As ArrayList)

        ' To recurse a directory you have to search one directory deep
        ' then decend into the new directory, getting one directory deep,
        ' then the next directory etc.

        ' To start, you need to get the items in the directory

        Dim SubDirectories() As String = System.IO.Directory.GetDirectories(StartPath)

        ' Then you need to check to see if the subdirectories themselves
        ' contain subdirectories.  Take care!  Make sure you cor-
        ' rectly check for termination!!

        Dim DirectoryElement As String
        Try

            ' First add the current subdirectories to the list
            DirectoryList.AddRange(SubDirectories)

            For Each DirectoryElement In SubDirectories
                ' Get teh subdirectories of the current subdirectory
                GetDirectories(DirectoryElement, DirectoryList)
            Next
        Catch ex As Exception
            MsgBox("Error during GetDirectories. Please contact factory.", MsgBoxStyle.Critical, "Setup")
        End Try

        ' Now, as you have to call this recursively, you don't need any more
        ' code, because each call of this function will get the current
        ' directory, add it to the ArrayList, and then get the subdirectories

    End Sub
    ''' <summary>
    ''' Sets AutoHide and OnTop to 0. On failure it shows a message and returns False, which stops
    ''' the update.
    ''' </summary>
    Private Function writeTaskbarReg() As Boolean

        Dim regKey As RegistryKey = Nothing

        'Set Taskbar Registry entries
        Try
            regKey = Registry.LocalMachine.CreateSubKey("SOFTWARE\Microsoft\Shell\AutoHide")
            regKey.SetValue("Default", 0)
            regKey.Close()
            regKey = Registry.LocalMachine.CreateSubKey("SOFTWARE\Microsoft\Shell\OnTop")
            regKey.SetValue("Default", 0)
            regKey.Close()
            Return True
        Catch ex As Exception
            MsgBox("Error during taskbar reg setup. Please contact factory!", MsgBoxStyle.Critical, "Setup Error")
            Return False
        End Try
    End Function


    Private Shared Function UnicodeStringToBytes(ByVal str As String) As Byte()
        Return System.Text.Encoding.ASCII.GetBytes(str)
    End Function

    ' Convert a byte array to a Unicode string
    Private Shared Function BytesToUnicodeString(ByVal bytes As Byte()) As String
        Return System.Text.Encoding.ASCII.GetString(bytes, 0, _
        Microsoft.VisualBasic.UBound(bytes))
    End Function

End Class

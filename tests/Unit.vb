''' <summary>
''' The unit's flash under /NorFlash, the sample package beside the program, and a Start press
''' whose message boxes are read and closed.
''' </summary>
Module Unit
    Public Const Flash As String = "/NorFlash/"

    Public Function Package() As String
        Return Path.Combine(Path.GetDirectoryName(GetType(Form1).Assembly.Location), "nk")
    End Function

    ''' <summary>A unit whose StartUp holds only desktop.ini and whose nk\Def is empty.</summary>
    Public Sub Reset()
        For Each name As String In {"StartUp", "Desktop", "nk", "VNC"}
            If Directory.Exists(Flash & name) Then Directory.Delete(Flash & name, True)
        Next
        File.Delete(Flash & "vncActive.txt")
        Directory.CreateDirectory(Flash & "StartUp")
        Directory.CreateDirectory(Flash & "Desktop")
        Directory.CreateDirectory(Flash & "nk/Def")
        File.WriteAllText(Flash & "StartUp/desktop.ini", "ini")
    End Sub

    ''' <summary>Presses Start and returns the texts of the message boxes it showed.</summary>
    Public Function PressStart(ByVal form As Form1) As List(Of String)
        Dim texts As New List(Of String)
        Dim timer As New Timer With {.Interval = 100}
        AddHandler timer.Tick, Sub()
                                   For Each box As Form In Application.OpenForms.Cast(Of Form)().ToList()
                                       If Not TypeOf box Is Form1 Then
                                           ' Mono's message box keeps its text in this field.
                                           texts.Add(box.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(box))
                                           box.Close()
                                       End If
                                   Next
                               End Sub
        timer.Start()
        form.btnSet.PerformClick()
        timer.Dispose()
        Return texts
    End Function

    ''' <summary>The files of a tree, relative to it, sorted.</summary>
    Public Function Names(ByVal dir As String) As String()
        Return Directory.GetFiles(dir, "*", SearchOption.AllDirectories).Select(Function(f) f.Substring(dir.Length)).OrderBy(Function(f) f, StringComparer.Ordinal).ToArray()
    End Function
End Module

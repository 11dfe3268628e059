' Example host: a stand-in for the host program, doing its part for the plug-in and no more.
' Start: LMHost.exe PROJECTFILE, with LMjQListview.dll beside LMHost.exe. It loads the project
' file when it exists, shows the object's tabs, and on closing saves the file and writes the
' exported page beside it (PROJECTFILE with the extension .html).
Public Module Host
    <STAThread>
    Public Sub Main(ByVal args As String())
        Dim file As String = args(0)
        Dim obj As KernelManageObject.CLMManageObject = JoinPlugin(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "LMjQListview.dll"), "jQListview1", New CLMKernel)
        If IO.File.Exists(file) AndAlso Not LoadProject(obj, file) Then
            Console.Error.WriteLine("Could not load " & file)
        End If
        Dim tabs As New TabControl With {.Dock = DockStyle.Fill}
        Dim hostTabs As CLMHostTab() = {New CLMHostTab, New CLMHostTab, New CLMHostTab}
        tabs.TabPages.Add("Properties")
        obj.ShowTabElement(tabs.TabPages(0))
        obj.SetTabOptions(hostTabs(0))
        obj.SetTabPosition(hostTabs(1))
        obj.SetTabActions(hostTabs(2))
        For Each name As String In {"Options", "Position", "Actions"}
            tabs.TabPages.Add(name)
            tabs.TabPages(tabs.TabPages.Count - 1).Controls.Add(hostTabs(tabs.TabPages.Count - 2))
        Next
        Dim form As New Form With {.Text = "LMjQListview - " & file, .Width = 480, .Height = 720}
        form.Controls.Add(tabs)
        Application.Run(form)
        SaveProject(obj, file)
        ExportPage(obj, IO.Path.ChangeExtension(file, ".html"))
    End Sub

    ' Loads the plug-in, creates its object, wraps it and hands it the kernel.
    Public Function JoinPlugin(ByVal dllPath As String, ByVal name As String, ByVal kernel As CLMKernel) As KernelManageObject.CLMManageObject
        Dim plugin As Reflection.Assembly = Reflection.Assembly.LoadFrom(dllPath)
        Dim objType As Type = plugin.GetTypes().First(Function(t) t.IsSubclassOf(GetType(KernelManageObject.CLMManageObject)))
        Dim obj As Object = Activator.CreateInstance(objType)
        Dim wrapper As New CLMObject(name, IO.Path.GetFileNameWithoutExtension(dllPath), obj)
        obj.GetKernel(kernel)
        Return obj
    End Function

    Public Function LoadProject(ByVal obj As KernelManageObject.CLMManageObject, ByVal file As String) As Boolean
        Dim fio As New KernFileIO.KernFileIO(file, False)
        LoadProject = obj.Load(fio)
        fio.Close()
    End Function

    Public Sub SaveProject(ByVal obj As KernelManageObject.CLMManageObject, ByVal file As String)
        Dim fio As New KernFileIO.KernFileIO(file, True)
        obj.Save(fio)
        fio.Close()
    End Sub

    ' The page: the object's CSS rule in the style sheet, then its list and its DHTML.
    Public Sub ExportPage(ByVal obj As KernelManageObject.CLMManageObject, ByVal file As String)
        Dim fio As New KernFileIO.KernFileIO(file, True)
        Dim name As String = obj.ObjectName
        Dim tab As Integer = 0
        fio.WriteString("<!DOCTYPE html>" & vbCrLf & "<html><head><meta charset=""utf-8""><style>")
        obj.ExportCSSObject(fio, "#" & name & " { position: absolute; left: 0px; top: 0px; width: 320px; height: 480px; z-index: 1; }", "", name, 1, True, 0, 0, 320, 480)
        fio.WriteString("</style></head><body>")
        obj.ExportHTMLLayoutObjectPre(fio, "", "", "", name, tab)
        obj.ExportToDHTML(fio, name, "<script>var " & name & " = document.getElementById(""" & name & """);</script>")
        fio.WriteString("</body></html>")
        fio.Close()
    End Sub
End Module

' Stand-in for the host's option, position and action tabs: each shows what the object set up.
Public Class CLMHostTab
    Inherits UserControl

    Private m_label As New Label With {.Dock = DockStyle.Fill}

    Public Sub New()
        Controls.Add(m_label)
    End Sub

    Public Sub Init(ByVal objwrp As CLMObject, ByVal presetName As String)
        m_label.Text = "Object: " & objwrp.objectname & vbCrLf & "Preset: " & presetName
    End Sub

    Public Sub InitTP(ByVal objwrp As CLMObject, ByVal ParamArray positionFlags() As Boolean)
        m_label.Text = "Object: " & objwrp.objectname & vbCrLf & "Position settings: " & String.Join(" ", positionFlags)
    End Sub
End Class

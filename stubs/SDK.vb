' Stand-in for the host program's SDK: the members that the plug-in calls, doing their work plainly.
' The real host and its SDK can't be had.

Namespace LMUtilRes10
    ' A font as the host keeps it, with the colour of its text.
    Public Class CLogFont
        Public lfFaceName As String
        Public lfHeight As Integer
        Public lfWeight As Integer
        Public lfItalic As Byte = 0
        Public lfUnderline As Byte = 0
        Public fontcolorStr As String = "#000000"

        Public Sub New(ByVal face As String, ByVal height As Integer, ByVal weight As Integer)
            lfFaceName = face
            lfHeight = height
            lfWeight = weight
        End Sub
    End Class
End Namespace

Namespace KernFileIO
    ' A text file opened for writing or for reading, one record a line.
    Public Class KernFileIO
        Private m_writer As IO.StreamWriter
        Private m_reader As IO.StreamReader

        Public Sub New(ByVal path As String, ByVal forWriting As Boolean)
            If forWriting Then
                m_writer = New IO.StreamWriter(path)
            Else
                m_reader = New IO.StreamReader(path)
            End If
        End Sub

        Public Sub WriteString(ByVal s As String)
            m_writer.WriteLine(s)
        End Sub

        ' Reads the next record into s; throws past the end of the file.
        Public Sub LoadStringW(ByRef s As String)
            Dim record As String = m_reader.ReadLine()
            If record Is Nothing Then
                Throw New IO.EndOfStreamException()
            End If
            s = record
        End Sub

        Public Sub Close()
            m_writer?.Close()
            m_reader?.Close()
        End Sub
    End Class
End Namespace

Namespace LMHypKernelWrp10
    ' The host's kernel: here only the project's colour scheme, by name.
    Public Class CLMKernel
        Public m_colors As New Dictionary(Of String, String) From {{"GlobalRollover", "#DDEEFF"}, {"GlobalSelect", "#3388CC"}}
    End Class

    ' The host's wrapper around one managed object of the page.
    Public Class CLMObject
        Public objectname As String
        Public dllname As String
        Public IsFullWidth As Integer = 0
        Public m_kernel As CLMKernel

        Public Sub New(ByVal name As String, ByVal dll As String, ByVal obj As KernelManageObject.CLMManageObject)
            objectname = name
            dllname = dll
            obj.m_privateobjectwrp = Me
        End Sub

        Public Sub GetKernel(ByVal kern As CLMKernel)
            m_kernel = kern
        End Sub
    End Class
End Namespace

Namespace KernelManageObject
    ' Base of every object that the host manages; the host calls these members.
    Public MustInherit Class CLMManageObject
        Protected Friend m_privateobjectwrp As CLMObject
        ' One property tab per dllname, shared by all objects of that plug-in.
        Protected Shared m_tabelems As New Dictionary(Of String, Control)

        Protected ReadOnly Property m_kernel As CLMKernel
            Get
                Return m_privateobjectwrp?.m_kernel
            End Get
        End Property

        Public MustOverride ReadOnly Property ObjectName As String
        Public MustOverride Function Load(ByVal fio As KernFileIO.KernFileIO) As Boolean
        Public MustOverride Function Save(ByVal fio As KernFileIO.KernFileIO) As Boolean
        Public MustOverride Function SetPageMarkerTag() As String
        Public MustOverride Function ExportCSSObject(ByVal fio As KernFileIO.KernFileIO, ByVal strCSSObj As String, ByVal strCSSFrame As String, ByVal userid As String, ByVal zindex As Integer, ByVal visible As Boolean, ByVal x As Integer, ByVal y As Integer, ByVal w As Integer, ByVal h As Integer) As Boolean
        Public MustOverride Function ExportHTMLLayoutObjectPre(ByVal fio As KernFileIO.KernFileIO, ByVal strFrameStart As String, ByVal strFrameEnd As String, ByVal alt As String, ByVal userid As String, ByRef tab As Integer) As Boolean
        Public MustOverride Function ExportToDHTML(ByVal fio As KernFileIO.KernFileIO, ByVal userid As String, ByVal strBaseParam As String) As Boolean
        Public MustOverride Function GetPresetName() As String
        Public MustOverride Function GetPropertyClass() As Object
        Public MustOverride Sub GetAnchorFlags(ByRef bMove As Boolean, ByRef bForceProportional As Boolean, ByRef bLeft As Boolean, ByRef bTop As Boolean, ByRef bRight As Boolean, ByRef bBottom As Boolean)
        Public MustOverride Sub ShowTabElement(ByVal tab As TabPage)
        Public MustOverride Sub SetTabOptions(ByVal tab As Object)
        Public MustOverride Sub SetTabActions(ByVal tab As Object)
        Public MustOverride Sub SetTabPosition(ByVal tab As Object)
        Public MustOverride Sub CopyFrom(ByVal obj As CLMManageObject)
        Public MustOverride Sub GetDefaultWH(ByRef w As Integer, ByRef h As Integer)
        Public MustOverride Function WantLink() As Integer
        Public MustOverride Function WantDefaultMouseEvents() As Boolean
        Public MustOverride Function WantDefaultVisualActions() As Boolean
        Public MustOverride Function WantDefaultControlBarActions() As Boolean
    End Class
End Namespace

Namespace LMWebCreatorKernelRes10
    ' A managed object that builds its own HTML and CSS for the exported page.
    Public MustInherit Class CLMManageObjectSnap
        Inherits KernelManageObject.CLMManageObject

        Protected MustOverride Function AutoHeightCSS() As Boolean
        Protected MustOverride Function BuildCSSString(Optional ByVal str As String = "") As String
        Protected MustOverride Function BuildHTMLString(Optional ByVal rgbString As String = "") As String

        ' Sets each named property in the CSS rule, or removes it where its value is Nothing.
        Protected Function updateStrCSSObj(ByVal strCSS As String, ByVal props As Dictionary(Of String, String), ByVal moreProps As Dictionary(Of String, String)) As String
            For Each propSet In {props, moreProps}
                If propSet Is Nothing Then Continue For
                For Each prop In propSet
                    strCSS = Text.RegularExpressions.Regex.Replace(strCSS, "(?<=[{;]\s*)" & Text.RegularExpressions.Regex.Escape(prop.Key) & "\s*:[^;}]*;?\s*", "")
                    If prop.Value IsNot Nothing Then
                        strCSS = strCSS.Insert(strCSS.LastIndexOf("}"c), prop.Key & ": " & prop.Value & "; ")
                    End If
                Next
            Next
            Return strCSS
        End Function

        ' The rule for the object's items, or for its dividers, in the colour that the kernel holds
        ' under colorName; a name the kernel does not hold is taken as a colour itself.
        Protected Function BuildCSSStringForObject(ByVal colorName As String, ByVal divider As Boolean) As String
            Dim color As String = colorName
            If m_kernel IsNot Nothing AndAlso m_kernel.m_colors.ContainsKey(colorName) Then
                color = m_kernel.m_colors(colorName)
            End If
            Return "#" & ObjectName & " li" & If(divider, "[data-role=""list-divider""]", "") & " { background-color: " & color & "; }"
        End Function

        ' The exported page refers to an image by its file name, as it is copied beside the page;
        ' the editor's preview refers to the file itself.
        Protected Function GetImageFilenameForHTML(ByVal filename As String, ByVal forExport As Boolean) As String
            If forExport Then
                Return IO.Path.GetFileName(filename)
            End If
            Return New Uri(IO.Path.GetFullPath(filename)).AbsoluteUri
        End Function
    End Class

    ' Helpers of the host for Visual Basic plug-ins; the plug-in only holds one.
    Public Class VBHelpers
    End Class

    ' A link from an element to a page or an address, with its jQuery Mobile transition.
    Public Class CLMBranch
        Public LinkTo As String = ""
        Public jQEffect As String = "fade"

        ' The real host looks the project's pages up in the kernel; this stand-in needs none.
        Public Sub New(ByVal kernel As CLMKernel)
        End Sub

        Public Function IsBranchingSomewhere() As Boolean
            Return LinkTo <> ""
        End Function

        ' An address or an anchor stays as it is; a page of the project becomes its exported file.
        Public Function GetLinkToForjQuery() As String
            If LinkTo.StartsWith("#") OrElse Uri.IsWellFormedUriString(LinkTo, UriKind.Absolute) Then
                Return LinkTo
            End If
            Return LinkTo & ".html"
        End Function
    End Class
End Namespace

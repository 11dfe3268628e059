' Keeps a list-view page object: its theme names, six display flags, search placeholder, list
' items, colors and font colors, and turns them into jQuery Mobile listview markup plus CSS. Save
' writes every field to a KernFileIO stream in a fixed order, and Load must read them back in that
' same order, with the item lines ending at a "[~]" sentinel. BuildHTMLString walks m_items in
' order, writing a divider for each CATEGORY entry and a linked row for every other entry.
' CopyFrom rebuilds the item list from another instance. The property tab is created once for each
' dll name and kept in m_tabelems, then reset when it is reused.
Imports LMUtilRes10
Imports KernelManageObject
Imports KernFileIO
Imports LMHypKernelWrp10
Imports System.Resources
Imports LMWebCreatorKernelRes10

Partial Public Class OBJjQListview
    Inherits LMWebCreatorKernelRes10.CLMManageObjectSnap

    Public m_netcomclass As LMjQListview.jQListviewPropertyClass
    Public m_vbh As New LMWebCreatorKernelRes10.VBHelpers
    Const GFL_LOCAL As Integer = &H1
    Const GFL_UNC As Integer = &H4

    ''' <summary>
    ''' A theme value of "None" means the matching data-theme style attribute is left out of the
    ''' generated markup.
    ''' </summary>
    Public m_themeCategorie As String = "None"
    Public m_themeBubbleCategorie As String = "None"
    Public m_themeItem As String = "None"
    Public m_themeBubbleItem As String = "None"
    Public m_roundedcorners As Boolean = True
    Public m_numberedItems As Boolean = False
    Public m_splitbutton As Boolean = False
    Public m_search As Boolean = False
    Public m_searchQ As String = ""
    Public m_auto_categorie As Boolean = False
    Public m_auto_bubbles As Boolean = False
    Public m_border_radius As Integer = 12
    Public m_border_thickness As Integer = 1
    Private m_bitmap As System.Drawing.Bitmap = Nothing
    Public m_Icon As System.Drawing.Bitmap
    ''' <summary>
    ''' These color names are passed to BuildCSSStringForObject and saved as plain strings.
    ''' </summary>
    Public m_ColorItem As String = "GlobalRollover"
    Public m_ColorCategory As String = "GlobalSelect"
    ''' <summary>
    ''' Save and Load persist only the fontcolorStr of these two fonts; their italic and underline
    ''' flags feed getTextFontClasses.
    ''' </summary>
    Public m_textFontItem As New LMUtilRes10.CLogFont("Arial", -16, 400)
    Public m_textFontCategory As New LMUtilRes10.CLogFont("Arial", -16, 700)
    ''' <summary>
    ''' Holds jQListItem entries in display order; each CATEGORY entry opens a group that runs until
    ''' the next CATEGORY entry, which is how CountBubblesFrom counts a group.
    ''' </summary>
    Public m_items As New System.Collections.ArrayList

    ''' <summary>
    ''' Returns "" while no object wrapper is attached; BuildHTMLString uses this value as the list
    ''' element's id.
    ''' </summary>
    Public Overrides ReadOnly Property ObjectName As String
        Get
            If m_objectwrp Is Nothing Then
                Return ""
            Else
                Return m_objectwrp.objectname
            End If
        End Get
    End Property

    Public ReadOnly Property m_objectwrp As CLMObject
        Get
            Return m_privateobjectwrp
        End Get
    End Property

    ''' <summary>
    ''' Reads fields in exactly the order Save writes them. Any exception, such as a flags line with
    ''' fewer than six words, returns False, and fields read before the failure keep their new
    ''' values.
    ''' </summary>
    Public Overrides Function Load(fio As KernFileIO.KernFileIO) As Boolean
        Dim st As String = ""
        Dim words As String()
        Try
            fio.LoadStringW(m_themeItem)
            fio.LoadStringW(m_themeCategorie)
            fio.LoadStringW(m_themeBubbleCategorie)
            fio.LoadStringW(m_themeBubbleItem)
            fio.LoadStringW(st)
            Dim item As jQListItem
            ' The flags line is six "1"/"0" tokens with a trailing space, so Split returns seven
            ' words and the last one is empty; CBool("1") gives True and CBool("0") gives False.
            words = st.Split(New Char() {" "c})
            m_roundedcorners = CBool(words(0))
            m_numberedItems = CBool(words(1))
            m_splitbutton = CBool(words(2))
            m_search = CBool(words(3))
            m_auto_categorie = CBool(words(4))
            m_auto_bubbles = CBool(words(5))
            fio.LoadStringW(m_searchQ)
            ' Reverses GetStringToSave: "NULL" becomes empty and each "~_~" becomes a space again.
            m_searchQ = GetStringFromLoad(m_searchQ)
            ' Cleared first so that loading replaces the list instead of adding to it.
            m_items.Clear()
            Do
                fio.LoadStringW(st)
                ' "[~]" ends the item lines; every other line, including its "[item " prefix and "
                ' ]" suffix, goes whole to LoadItemFromString.
                If st = "[~]" Then
                    Exit Do
                End If
                item = New jQListItem(m_kernel)
                LoadItemFromString(item, st)
                m_items.Add(item)
            Loop
            fio.LoadStringW(m_ColorItem)
            fio.LoadStringW(m_ColorCategory)
            fio.LoadStringW(m_textFontItem.fontcolorStr)
            fio.LoadStringW(m_textFontCategory.fontcolorStr)
        Catch
            Return False
        End Try
        Return True
    End Function

    Public Overrides Function SetPageMarkerTag() As String
        Return "jQListview {"
    End Function

    ''' <summary>
    ''' Encodes a string so it can share a stream with space-separated data. Nothing or "" becomes
    ''' "NULL", and spaces become "~_~", so "Find a page" is saved as "Find~_~a~_~page". A query
    ''' that really is "NULL" comes back empty on load.
    ''' </summary>
    Private Function GetStringToSave(ByVal strin As String) As String
        If strin Is Nothing Then
            Return "NULL"
        ElseIf strin = "" Then
            Return "NULL"
        Else
            Return strin.Replace(" ", "~_~")
        End If
    End Function

    Private Function GetStringFromLoad(ByVal strin As String) As String
        If strin = "NULL" Then
            Return ""
        Else
            Return strin.Replace("~_~", " ")
        End If
    End Function

    Public Overrides Function Save(fio As KernFileIO.KernFileIO) As Boolean
        fio.WriteString(m_themeItem)
        fio.WriteString(m_themeCategorie)
        fio.WriteString(m_themeBubbleCategorie)
        fio.WriteString(m_themeBubbleItem)
        Dim line As String
        ' CInt(True) is -1 in VB, so negating it writes 1 for True and 0 for False; rounded
        ' corners alone on gives "1 0 0 0 0 0 ".
        fio.WriteString(CStr(-CInt(m_roundedcorners)) & " " & CStr(-CInt(m_numberedItems)) & " " & CStr(-CInt(m_splitbutton)) & " " & CStr(-CInt(m_search)) & " " & CStr(-CInt(m_auto_categorie)) & " " & CStr(-CInt(m_auto_bubbles)) & " ")
        fio.WriteString(GetStringToSave(m_searchQ))
        ' Each item goes on its own line, as "[item " plus the text from SaveItemToString plus "
        ' ]".
        For Each item As jQListItem In m_items
            line = "[item "
            SaveItemToString(item, line)
            line &= " ]"
            fio.WriteString(line)
        Next
        ' The sentinel has to be written before the colors, because Load reads item lines until it
        ' sees it.
        fio.WriteString("[~]")
        fio.WriteString(m_ColorItem)
        fio.WriteString(m_ColorCategory)
        fio.WriteString(m_textFontItem.fontcolorStr)
        fio.WriteString(m_textFontCategory.fontcolorStr)
        Return True
    End Function

    Protected Overrides Function AutoHeightCSS() As Boolean
        Return True
    End Function

    ''' <summary>
    ''' The height property is passed with no value, which fits with AutoHeightCSS returning True.
    ''' The CSS written is the updated object CSS followed by BuildCSSString.
    ''' </summary>
    Public Overrides Function ExportCSSObject(ByVal fio As KernFileIO.KernFileIO, strCSSObj As String, strCSSFrame As String, userid As String, zindex As Integer, visible As Boolean, x As Integer, y As Integer, w As Integer, h As Integer) As Boolean
        Dim ret As Boolean
        Dim props As New Dictionary(Of String, String)
        props.Add("height", Nothing)
        strCSSObj = Me.updateStrCSSObj(strCSSObj, props, Nothing)
        fio.WriteString(strCSSObj & BuildCSSString(""))
        Return ret
    End Function

    ''' <summary>
    ''' Writes the item color rules first, then the category color rules; the True argument marks
    ''' the category set.
    ''' </summary>
    Protected Overrides Function BuildCSSString(Optional ByVal str As String = "") As String
        Return BuildCSSStringForObject(m_ColorItem, False) & vbCrLf & BuildCSSStringForObject(m_ColorCategory, True)
    End Function

    ''' <summary>
    ''' Counts the entries after index i up to the next CATEGORY entry or the end of the list,
    ''' reusing i as the loop counter. For [Cat A, x, y, Cat B, z], i=0 gives 2 and i=3 gives 1.
    ''' </summary>
    Public Function CountBubblesFrom(ByVal i As Integer) As Integer
        Dim count As Integer = 0
        Dim item As jQListItem
        For i = i + 1 To m_items.Count - 1
            item = CType(m_items(i), jQListItem)
            If item.m_itemType = UCItemEditor.ITEM_TYPE.CATEGORY Then
                Exit For
            End If
            count = count + 1
        Next
        Return count
    End Function

    ''' <summary>
    ''' Builds a class attribute from the font's italic and underline flags. With both flags set it
    ''' gives `class = " text-italic  text-underline "`, and with neither it gives `class = ""`.
    ''' </summary>
    Public Function getTextFontClasses(ByVal textFont As LMUtilRes10.CLogFont) As String
        Dim classes As String = "class = """
        If textFont.lfItalic = 1 Then
            classes &= " text-italic "
        End If
        If textFont.lfUnderline = 1 Then
            classes &= " text-underline "
        End If
        classes &= """"
        Return classes
    End Function

    ''' <summary>
    ''' A non-empty rgbString adds a closing "&lt;/div&gt;" after the list. It also makes
    ''' GetImageFilenameForHTML get False as its second argument.
    ''' </summary>
    Protected Overrides Function BuildHTMLString(Optional ByVal rgbString As String = "") As String
        Dim addedDummy As Boolean
        Dim html As String = ""
        Dim idx As Integer
        Dim item As jQListItem
        Dim line As String
        Dim listTag As String = "ul"
        ' Numbered items switch the list from an unordered to an ordered list element.
        If m_numberedItems Then
            listTag = "ol"
        End If
        Dim linkStart, linkEnd, splitLink, dataIcon, dataTheme, leftLink, rightLink As String
        line = "<" & listTag & " id=""" & ObjectName & """ data-role=""listview"""
        If m_themeItem <> "None" Then
            line = line & " data-theme=""" & m_themeItem & """"
        End If
        ' The dividers carry the divider theme too, or no theme when it is None.
        dataTheme = ""
        If m_themeCategorie <> "None" Then
            line = line & " data-dividertheme=""" & m_themeCategorie & """"
            dataTheme = " data-theme=""" & m_themeCategorie & """"
        End If
        If m_roundedcorners Then
            ' CStr(True).ToLower() produces "true", the form the data-inset attribute expects.
            line = line & " data-inset=""" & CStr(m_roundedcorners).ToLower() & """"
        End If
        If m_auto_categorie Then
            line &= " data-autodividers=""true"""
        End If
        If m_search Then
            line &= " data-filter=""true"""
            If m_searchQ <> "" Then
                line = line & " data-filter-placeholder = """ & m_searchQ & """"
            End If
        End If
        line &= ">"
        html = html & line & vbCrLf
        addedDummy = False
        ' An empty list gets one temporary non-breaking-space item so the markup still has a row;
        ' it is removed at index 0 after the loop.
        If m_items.Count = 0 Then
            addedDummy = True
            m_items.Add(New jQListItem(m_kernel, UCItemEditor.ITEM_TYPE.ITEM, "&nbsp;"))
        End If
        For idx = 0 To m_items.Count - 1
            item = CType(m_items(idx), jQListItem)
            If item.m_itemType = UCItemEditor.ITEM_TYPE.CATEGORY Then
                If item.m_caption <> "" Then
                    line = "<li" & dataTheme & " data-role=""list-divider"" " & getTextFontClasses(m_textFontCategory) & ">" & item.m_caption
                Else
                    line = "<li" & dataTheme & " data-role=""list-divider"" " & getTextFontClasses(m_textFontCategory) & ">&nbsp;"
                End If
                ' Category counts are computed only when auto bubbles are on and auto dividers are
                ' off. With auto dividers on, the dividers come from the markup itself rather than
                ' from CATEGORY entries.
                If m_auto_bubbles And Not m_auto_categorie Then
                    line &= "<span class=""ui-li-count"""
                    If m_themeBubbleCategorie <> "None" Then
                        line = line & " data-count-theme=""" & m_themeBubbleCategorie & """"
                    End If
                    line = line & ">" & CStr(CountBubblesFrom(idx)) & "</span>"
                End If
                line &= "</li>" & vbCrLf
            Else
                linkStart = ""
                linkEnd = ""
                If item.m_branchLeft.IsBranchingSomewhere() Then
                    leftLink = item.m_branchLeft.GetLinkToForjQuery()
                    linkStart = "<a href=""" & leftLink & """ data-transition=""" & item.m_branchLeft.jQEffect & """>"
                    linkEnd = "</a>"
                Else
                    ' An item with no left branch still gets an empty anchor, so every row keeps
                    ' the same link structure.
                    linkStart = "<a href=''>"
                    linkEnd = "</a>"
                End If
                splitLink = ""
                ' The split link needs both the split-button flag and a right branch that goes
                ' somewhere; otherwise splitLink stays empty.
                If m_splitbutton And item.m_branchRight.IsBranchingSomewhere() Then
                    rightLink = item.m_branchRight.GetLinkToForjQuery()
                    splitLink = "<a href=""" & rightLink & """ data-transition=""" & item.m_branchRight.jQEffect & """></a>"
                End If
                dataIcon = ""
                If item.m_data_icon <> "None" Then
                    dataIcon = " data-icon=""" & item.m_data_icon & """"
                Else
                    ' An icon of "None" is written as data-icon="false" to hide the default icon,
                    ' not just left out.
                    dataIcon = " data-icon=""false"""
                End If
                If item.m_caption <> "" Then
                    line = "<li" & dataIcon & " " & getTextFontClasses(m_textFontItem) & ">" & linkStart & item.m_caption
                Else
                    line = "<li" & dataIcon & " " & getTextFontClasses(m_textFontItem) & ">" & linkStart & "&nbsp;"
                End If
                If item.m_bubbleVisible Then
                    line &= "<span class=""ui-li-count"""
                    If m_themeBubbleItem <> "None" Then
                        line = line & " data-count-theme=""" & m_themeBubbleItem & """"
                    End If
                    line = line & ">" & CStr(item.m_bubbleCount) & "</span>"
                End If
                If item.m_imgVisible Then
                    line = line & "<img src=""" & GetImageFilenameForHTML(item.m_imgSrc, rgbString = "") & """ class=""ui-li-icon"">"
                End If
                line &= linkEnd
                If m_splitbutton Then
                    line &= splitLink
                End If
                line &= "</li>" & vbCrLf
            End If
            html &= line
        Next
        If addedDummy Then
            ' The placeholder was the only entry, so removing index 0 leaves m_items as it was
            ' before rendering.
            m_items.RemoveAt(0)
        End If
        html = html & "</" & listTag & ">" & vbCrLf
        If rgbString <> "" Then
            html &= "</div>"
        End If
        Return html
    End Function

    Public Overrides Function ExportHTMLLayoutObjectPre(ByVal fio As KernFileIO.KernFileIO, ByVal strFrameStart As String, ByVal strFrameEnd As String, alt As String, userid As String, ByRef tab As Integer) As Boolean
        ' An empty list writes nothing here, so the placeholder path in BuildHTMLString is reached
        ' only by other callers.
        If m_items.Count = 0 Then
            Return True
        Else
            fio.WriteString(BuildHTMLString(""))
            Return True
        End If
    End Function

    ''' <summary>
    ''' Writes the base parameter unchanged and adds nothing for this object.
    ''' </summary>
    Public Overrides Function ExportToDHTML(ByVal fio As KernFileIO.KernFileIO, ByVal userid As String, ByVal strBaseParam As String) As Boolean
        fio.WriteString(strBaseParam)
        Return True
    End Function

    ''' <summary>
    ''' Looks up strings in the "LMjQListview.strings" resources of this class's assembly;
    ''' GetPresetName and SetTabOptions both read RES_ABRVNAME from it.
    ''' </summary>
    Private m_ResMan As New System.Resources.ResourceManager("LMjQListview.strings", MyClass.GetType.Assembly)
    Public Overrides Function GetPresetName() As String
        Return m_ResMan.GetString("RES_ABRVNAME")
    End Function

    Public Overrides Function GetPropertyClass() As Object
        Return m_netcomclass
    End Function

    Public Overrides Sub GetAnchorFlags(ByRef bMove As Boolean, ByRef bForceProportional As Boolean, ByRef bLeft As Boolean, ByRef bTop As Boolean, ByRef bRight As Boolean, ByRef bBottom As Boolean)
        bMove = True
        bForceProportional = False
        ' Left and right anchoring are on only when the object is not full width (IsFullWidth =
        ' 0).
        bLeft = m_objectwrp.IsFullWidth = 0
        bTop = False
        bRight = m_objectwrp.IsFullWidth = 0
        bBottom = False
    End Sub

    Public Overrides Sub ShowTabElement(ByVal tab As System.Windows.Forms.TabPage)
        Dim ans As LMjQListview.TabjQListview
        ' One tab control is kept for each dll name. The first call creates and initialises it,
        ' and later calls reuse it and rebind it with Reset.
        If m_tabelems.ContainsKey(m_objectwrp.dllname) = False Then
            ans = New LMjQListview.TabjQListview(Me, m_objectwrp)
            ans.BackColor = System.Drawing.Color.FromKnownColor(System.Drawing.KnownColor.Control)
            ans.ForeColor = System.Drawing.Color.FromKnownColor(System.Drawing.KnownColor.WindowText)
            ans.Dock = System.Windows.Forms.DockStyle.Fill
            ans.Init()
            m_tabelems.Add(m_objectwrp.dllname, ans)
        Else
            ans = m_tabelems(m_objectwrp.dllname)
            ans.Reset(Me, m_objectwrp)
        End If
        tab.Controls.Add(ans)
    End Sub

    Public Overrides Sub SetTabOptions(ByVal tab As Object)
        tab.Init(m_objectwrp, m_ResMan.GetString("RES_ABRVNAME"))
        tab.Visible = True
    End Sub

    Public Overrides Sub SetTabActions(tab As Object)
        tab.Visible = False
    End Sub

    Public Overrides Sub CopyFrom(ByVal obj As CLMManageObject)
        ' CType throws if obj is not an OBJjQListview.
        Dim l_src As OBJjQListview = CType(obj, OBJjQListview)
        m_themeItem = l_src.m_themeItem
        m_themeCategorie = l_src.m_themeCategorie
        m_themeBubbleCategorie = l_src.m_themeBubbleCategorie
        m_themeBubbleItem = l_src.m_themeBubbleItem
        m_roundedcorners = l_src.m_roundedcorners
        m_numberedItems = l_src.m_numberedItems
        m_splitbutton = l_src.m_splitbutton
        m_search = l_src.m_search
        m_searchQ = l_src.m_searchQ
        m_auto_categorie = l_src.m_auto_categorie
        m_auto_bubbles = l_src.m_auto_bubbles
        ' The items are rebuilt field by field into new jQListItem instances, so this object's
        ' list does not hold the source's item objects.
        m_items.Clear()
        Dim newItem As jQListItem
        For Each srcItem As jQListItem In l_src.m_items
            newItem = New jQListItem(m_kernel)
            newItem.m_caption = srcItem.m_caption
            newItem.m_itemType = srcItem.m_itemType
            newItem.m_bubbleCount = srcItem.m_bubbleCount
            newItem.m_bubbleVisible = srcItem.m_bubbleVisible
            newItem.m_data_icon = srcItem.m_data_icon
            newItem.m_branchLeft.LinkTo = srcItem.m_branchLeft.LinkTo
            newItem.m_branchLeft.jQEffect = srcItem.m_branchLeft.jQEffect
            newItem.m_branchRight.LinkTo = srcItem.m_branchRight.LinkTo
            newItem.m_branchRight.jQEffect = srcItem.m_branchRight.jQEffect
            newItem.m_imgVisible = srcItem.m_imgVisible
            newItem.m_imgSrc = srcItem.m_imgSrc
            m_items.Add(newItem)
        Next
        m_ColorItem = l_src.m_ColorItem
        m_ColorCategory = l_src.m_ColorCategory
        m_textFontItem = l_src.m_textFontItem
        m_textFontCategory = l_src.m_textFontCategory
    End Sub

    ''' <summary>
    ''' Zero width and height are the default size.
    ''' </summary>
    Public Overrides Sub GetDefaultWH(ByRef w As Integer, ByRef h As Integer)
        w = 0
        h = 0
    End Sub

    Public Overrides Function WantLink() As Integer
        Return 0
    End Function

    Public Overrides Function WantDefaultMouseEvents() As Boolean
        Return False ' We want to decide how to handle the mouse clicks/moves etc. ourselves
    End Function

    Public Overrides Function WantDefaultVisualActions() As Boolean
        Return True
    End Function

    Public Overrides Function WantDefaultControlBarActions() As Boolean
        Return False
    End Function

    Public Overrides Sub SetTabPosition(ByVal tab As Object)
        ' Dock deprecated
        tab.InitTP(m_objectwrp, False, False, True, False,
        False, False, False, False, False)
        tab.Visible = True
    End Sub

    Sub GetKernel(ByVal kern As LMHypKernelWrp10.CLMKernel)
        m_objectwrp.GetKernel(kern)
    End Sub

    Public Function GetListItemCount() As Integer
        Return m_items.Count
    End Function

    ''' <summary>
    ''' Casts the ArrayList entry; an index outside 0 to Count-1 throws.
    ''' </summary>
    Public Function GetListItem(ByVal idx As Integer) As jQListItem
        Return CType(m_items(idx), jQListItem)
    End Function

    Public Sub RemoveListItem(ByVal idx As Integer)
        m_items.RemoveAt(idx)
    End Sub

    ''' <summary>
    ''' Whatever the caller passes is replaced through ByRef with a new item that is already added,
    ''' so the caller gets back the list entry to fill in.
    ''' </summary>
    Public Sub AppendListItem(ByRef item As jQListItem)
        item = New jQListItem(m_kernel)
        m_items.Add(item)
    End Sub

End Class

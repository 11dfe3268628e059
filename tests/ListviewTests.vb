''' <summary>
''' Drives the plug-in as the example host does: each test joins a fresh object, sets fields or
''' works the property tab, then checks the exported page, a save and load round trip, CopyFrom or
''' the tab's state. Filled builds a shared three-entry sample. Fields flattens every entry field
''' into one string, so two objects compare in one assertion. ExportedPage runs Host.ExportPage into
''' a temporary file and returns its text.
''' </summary>
Public Class ListviewTests
    ' Each test joins its own object as the example host does.
    Private Shared Function Join(ByVal name As String, Optional ByVal kernel As CLMKernel = Nothing) As OBJjQListview
        Return Host.JoinPlugin(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "LMjQListview.dll"), name, If(kernel, New CLMKernel))
    End Function

    Private Shared Function ExportedPage(ByVal obj As OBJjQListview) As String
        ' A fresh temporary file for each call, read back whole after the export has closed it.
        Dim file As String = IO.Path.GetTempFileName()
        Host.ExportPage(obj, file)
        Return IO.File.ReadAllText(file)
    End Function

    Private Shared Function AddItem(ByVal obj As OBJjQListview, ByVal caption As String, Optional ByVal itemType As UCItemEditor.ITEM_TYPE = UCItemEditor.ITEM_TYPE.ITEM) As jQListItem
        ' AppendListItem fills item with the entry it adds to obj.
        Dim item As jQListItem = Nothing
        obj.AppendListItem(item)
        item.m_caption = caption
        item.m_itemType = itemType
        Return item
    End Function

    ' A category, an item with every field set, and an entry with an empty caption.
    Private Shared Function Filled(ByVal name As String) As OBJjQListview
        Dim obj As OBJjQListview = Join(name)
        obj.m_searchQ = "Find me"
        AddItem(obj, "Fruit", UCItemEditor.ITEM_TYPE.CATEGORY)
        Dim apple As jQListItem = AddItem(obj, "Red apple")
        apple.m_bubbleVisible = True
        apple.m_bubbleCount = 7
        apple.m_data_icon = "star"
        apple.m_branchLeft.LinkTo = "apple"
        apple.m_branchLeft.jQEffect = "pop"
        apple.m_branchRight.LinkTo = "#buy"
        apple.m_branchRight.jQEffect = "flip"
        apple.m_imgVisible = True
        apple.m_imgSrc = "/pics/apple.png"
        ' An empty caption; the export test expects it as &nbsp; inside a link with an empty href.
        AddItem(obj, "")
        Return obj
    End Function

    Private Shared Function Fields(ByVal obj As OBJjQListview) As String
        Dim all As String = ""
        ' One line per entry with the fields joined by |, so a difference in any field or in entry
        ' order fails the comparison.
        For Each item As jQListItem In obj.m_items
            all &= String.Join("|", New Object() {item.m_itemType, item.m_caption, item.m_bubbleCount, item.m_bubbleVisible, item.m_data_icon, item.m_branchLeft.LinkTo,
                item.m_branchLeft.jQEffect, item.m_branchRight.LinkTo, item.m_branchRight.jQEffect, item.m_imgVisible, item.m_imgSrc}) & vbLf
        Next
        Return all
    End Function

    <Fact>
    Public Sub ExportCSSObjectWritesRuleWithoutHeightThenItemAndDividerColours()
        Dim kernel As New CLMKernel
        kernel.m_colors("Hover") = "#112233"
        kernel.m_colors("Divider") = "#445566"
        Dim obj As OBJjQListview = Join("list1", kernel)
        obj.m_ColorItem = "Hover"
        obj.m_ColorCategory = "Divider"
        ' ExportPage passes a rule with a height of 480px; the expected text has that height
        ' removed, then the item and divider colours looked up by name in the kernel: Hover gives
        ' #112233, Divider gives #445566.
        Assert.Contains("#list1 { position: absolute; left: 0px; top: 0px; width: 320px; z-index: 1; }#list1 li { background-color: #112233; }" & vbCrLf &
                        "#list1 li[data-role=""list-divider""] { background-color: #445566; }", ExportedPage(obj))
    End Sub

    <Fact>
    Public Sub SaveThenLoadBringsBackTheSameList()
        Dim saved As OBJjQListview = Filled("saved")
        Dim file As String = IO.Path.GetTempFileName()
        Host.SaveProject(saved, file)
        Dim loaded As OBJjQListview = Join("loaded")
        ' Loads into a second object that shares nothing with the first but the file.
        Assert.True(Host.LoadProject(loaded, file))
        Assert.Equal("Find me", loaded.m_searchQ)
        Assert.Equal(3, loaded.GetListItemCount())
        Assert.Equal(Fields(saved), Fields(loaded))
    End Sub

    <Fact>
    Public Sub LoadOfFileCutInTheEntriesReturnsFalse()
        Dim file As String = IO.Path.GetTempFileName()
        Host.SaveProject(Filled("cut"), file)
        Dim lines As String() = IO.File.ReadAllLines(file)
        ' Index of the line just before the "[~]" marker, the last entry line; keeping only its
        ' first eight characters leaves fewer than the twelve words LoadItemFromString reads.
        Dim lastEntry As Integer = Array.IndexOf(lines, "[~]") - 1
        IO.File.WriteAllLines(file, lines.Take(lastEntry).Concat({lines(lastEntry).Substring(0, 8)}))
        Assert.False(Host.LoadProject(Join("cut"), file))
    End Sub

    <Fact>
    Public Sub ExportedListHoldsDividerCountLinksSplitIconImageAndBlankCaption()
        Dim obj As OBJjQListview = Join("menu")
        ' With no entries the page holds no list at all.
        Assert.DoesNotContain("<ul", ExportedPage(obj))
        obj.CopyFrom(Filled("filled"))
        obj.m_auto_bubbles = True
        obj.m_splitbutton = True
        ' Expects Fruit to carry a count of 2, the number of entries after it, while the apple,
        ' its own count now off, shows none.
        obj.GetListItem(1).m_bubbleVisible = False
        Dim html As String = ExportedPage(obj)
        ' The project page apple gains .html, the #buy anchor stays as is, the image keeps only
        ' its file name, and the split link adds a second anchor.
        Assert.Contains("<ul id=""menu"" data-role=""listview"" data-inset=""true"">" & vbCrLf &
                        "<li data-role=""list-divider"" class = """">Fruit<span class=""ui-li-count"">2</span></li>" & vbCrLf &
                        "<li data-icon=""star"" class = """"><a href=""apple.html"" data-transition=""pop"">Red apple<img src=""apple.png"" class=""ui-li-icon""></a><a href=""#buy"" data-transition=""flip""></a></li>" & vbCrLf &
                        "<li data-icon=""false"" class = """"><a href=''>&nbsp;</a></li>" & vbCrLf & "</ul>", html)
    End Sub

    <Fact>
    Public Sub ListOptionsChangeTheListTag()
        Dim obj As OBJjQListview = Join("opts")
        obj.m_numberedItems = True
        obj.m_roundedcorners = False
        obj.m_auto_categorie = True
        obj.m_auto_bubbles = True
        obj.m_search = True
        obj.m_searchQ = ""
        AddItem(obj, "Fruit", UCItemEditor.ITEM_TYPE.CATEGORY)
        AddItem(obj, "Apple").m_branchLeft.LinkTo = "http://example.org/a"
        Dim html As String = ExportedPage(obj)
        ' Numbered items give ol instead of ul, rounded corners off drops data-inset, and an empty
        ' placeholder adds no placeholder attribute.
        Assert.Contains("<ol id=""opts"" data-role=""listview"" data-autodividers=""true"" data-filter=""true"">", html)
        Assert.Contains(">Fruit</li>", html)
        ' An absolute address is kept as it is, with the default fade transition.
        Assert.Contains("<a href=""http://example.org/a"" data-transition=""fade"">Apple</a></li>" & vbCrLf & "</ol>", html)
    End Sub

    <Fact>
    Public Sub ExportKeepsTheItemThemeAndGivesCountsAndDividersTheirOwnThemes()
        Dim obj As OBJjQListview = Join("themed")
        obj.m_themeItem = "b"
        obj.m_themeCategorie = "d"
        AddItem(obj, "Inbox", UCItemEditor.ITEM_TYPE.CATEGORY)
        obj.m_themeBubbleItem = "c"
        obj.m_themeBubbleCategorie = "e"
        Dim mail As jQListItem = AddItem(obj, "Mail")
        mail.m_bubbleVisible = True
        mail.m_bubbleCount = 3
        Dim html As String = ExportedPage(obj)
        Assert.Equal("b", obj.m_themeItem)
        ' The list carries the item theme b, Mail's count the item count theme c, and the divider
        ' its own theme d.
        Assert.Contains("<ul id=""themed"" data-role=""listview"" data-theme=""b""", html)
        Assert.Contains(">Mail<span class=""ui-li-count"" data-count-theme=""c"">3</span></a>", html)
        Assert.Contains("<li data-theme=""d"" data-role=""list-divider"" class = """">Inbox<", html)
    End Sub

    <Fact>
    Public Sub CopyFromGivesEqualEntriesButNotTheSameInstances()
        Dim source As OBJjQListview = Filled("source")
        Dim copy As OBJjQListview = Join("copy")
        ' Entries and their branches must be new instances with equal fields, so editing the copy
        ' leaves the source as it was.
        copy.CopyFrom(source)
        Assert.Equal(Fields(source), Fields(copy))
        Assert.Equal("Find me", copy.m_searchQ)
        For idx As Integer = 0 To 2
            Assert.NotSame(source.GetListItem(idx), copy.GetListItem(idx))
            Assert.NotSame(source.GetListItem(idx).m_branchLeft, copy.GetListItem(idx).m_branchLeft)
        Next
    End Sub

    <Fact>
    Public Sub PropertyTabEditsTheObjectAndIsReusedForAnother()
        Dim obj As OBJjQListview = Join("tabbed")
        AddItem(obj, "first")
        Dim propertyPage As New TabPage
        obj.ShowTabElement(propertyPage)
        Dim tab As TabjQListview = CType(propertyPage.Controls(0), TabjQListview)
        tab.chkSearch.Checked = True
        tab.txtSearchQ.Text = "Find"
        ' Adding selects the new entry, so the caption typed next goes to it; selecting index 0
        ' then moves the editor to first.
        tab.btnAdd.PerformClick()
        tab.ucItemEditor.txtCaption.Text = "added"
        tab.lstItems.SelectedIndex = 0
        tab.ucItemEditor.chkCategory.Checked = True
        Assert.Equal({"CATEGORY: first", "ITEM: added"}, tab.lstItems.Items.Cast(Of String)())
        Dim html As String = ExportedPage(obj)
        Assert.Contains("data-filter=""true"" data-filter-placeholder = ""Find"">", html)
        Assert.Contains("data-role=""list-divider"" class = """">first</li>", html)
        Assert.Contains("<a href=''>added</a>", html)

        Dim other As OBJjQListview = Join("other")
        other.m_searchQ = "Other"
        Dim otherPage As New TabPage
        other.ShowTabElement(otherPage)
        ' Showing the property page for another object returns the same tab control, refilled from
        ' that object.
        Assert.Same(tab, otherPage.Controls(0))
        Assert.Equal("Other", tab.txtSearchQ.Text)
        Assert.Empty(tab.lstItems.Items)
        ' After the switch, edits reach only the object shown last.
        tab.chkSplitButton.Checked = True
        Assert.True(other.m_splitbutton)
        Assert.False(obj.m_splitbutton)
    End Sub
End Class

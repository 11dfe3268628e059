''' <summary>
''' The plug-in's property tab: edits the themes, flags, filter text and entries of one
''' OBJjQListview. Each change goes straight into the object; colours and fonts are left to the
''' host.
''' </summary>
Public Class TabjQListview
    Inherits UserControl

    ''' <summary>
    ''' The theme boxes stay editable ComboBoxes, so any typed text is stored in the object, not
    ''' only these choices.
    ''' </summary>
    Private Shared ReadOnly THEMES As String() = {"None", "a", "b", "c", "d", "e"}
    Private m_obj As OBJjQListview
    ''' <summary>
    ''' True while Init fills the controls, so the change handlers neither write half-loaded values
    ''' back nor reload the entry editor.
    ''' </summary>
    Private m_filling As Boolean
    ''' <summary>
    ''' Must be declared before the rows below: field initializers run in order and each AddRow call
    ''' adds to this panel, so rows appear in declaration order, label left and control right.
    ''' </summary>
    Private m_layout As New TableLayoutPanel With {.ColumnCount = 2, .Dock = DockStyle.Fill, .AutoScroll = True}
    Friend cboThemeItem As ComboBox = AddRow("Item theme", UCItemEditor.NewChoice(THEMES))
    Friend cboThemeCategorie As ComboBox = AddRow("Divider theme", UCItemEditor.NewChoice(THEMES))
    Friend cboThemeBubbleCategorie As ComboBox = AddRow("Divider count theme", UCItemEditor.NewChoice(THEMES))
    Friend cboThemeBubbleItem As ComboBox = AddRow("Item count theme", UCItemEditor.NewChoice(THEMES))
    Friend chkRoundedCorners As CheckBox = AddRow("Rounded corners", New CheckBox)
    Friend chkNumberedItems As CheckBox = AddRow("Numbered items", New CheckBox)
    Friend chkSplitButton As CheckBox = AddRow("Split buttons", New CheckBox)
    Friend chkSearch As CheckBox = AddRow("Search filter", New CheckBox)
    Friend txtSearchQ As TextBox = AddRow("Filter placeholder", New TextBox)
    Friend chkAutoCategorie As CheckBox = AddRow("Automatic dividers", New CheckBox)
    Friend chkAutoBubbles As CheckBox = AddRow("Automatic counts", New CheckBox)
    ''' <summary>
    ''' One line per entry in the object's order, so a selected index is also the entry's index in
    ''' the object.
    ''' </summary>
    Friend WithEvents lstItems As New ListBox
    Friend WithEvents btnAdd As New Button With {.Text = "Add"}
    Friend WithEvents btnRemove As New Button With {.Text = "Remove"}
    Friend WithEvents ucItemEditor As New UCItemEditor With {.AutoSize = True}

    Public Sub New(ByVal obj As OBJjQListview, ByVal objwrp As CLMObject)
        m_obj = obj
        m_layout.Controls.Add(New Label With {.Text = "Entries", .AutoSize = True})
        m_layout.Controls.Add(lstItems)
        m_layout.Controls.Add(btnAdd)
        m_layout.Controls.Add(btnRemove)
        m_layout.Controls.Add(ucItemEditor)
        m_layout.SetColumnSpan(ucItemEditor, 2)
        Controls.Add(m_layout)
    End Sub

    ''' <summary>
    ''' Fills the controls from the object.
    ''' </summary>
    Public Sub Init()
        ' Each assignment below raises its change event; without this flag OnSettingChanged would
        ' copy all controls after the first one, overwriting later settings with what the previous
        ' object left in them.
        m_filling = True
        cboThemeItem.Text = m_obj.m_themeItem
        cboThemeCategorie.Text = m_obj.m_themeCategorie
        cboThemeBubbleCategorie.Text = m_obj.m_themeBubbleCategorie
        cboThemeBubbleItem.Text = m_obj.m_themeBubbleItem
        chkRoundedCorners.Checked = m_obj.m_roundedcorners
        chkNumberedItems.Checked = m_obj.m_numberedItems
        chkSplitButton.Checked = m_obj.m_splitbutton
        chkSearch.Checked = m_obj.m_search
        txtSearchQ.Text = m_obj.m_searchQ
        chkAutoCategorie.Checked = m_obj.m_auto_categorie
        chkAutoBubbles.Checked = m_obj.m_auto_bubbles
        lstItems.Items.Clear()
        For idx As Integer = 0 To m_obj.GetListItemCount() - 1
            lstItems.Items.Add(ItemText(m_obj.GetListItem(idx)))
        Next
        ucItemEditor.SetItem(Nothing)
        m_filling = False
    End Sub

    ''' <summary>
    ''' One tab instance serves several objects (the tests show it reused): Reset points it at the
    ''' new object and refills every control, so edits go to that object only.
    ''' </summary>
    Public Sub Reset(ByVal obj As OBJjQListview, ByVal objwrp As CLMObject)
        m_obj = obj
        Init()
    End Sub

    Private Function AddRow(ByVal caption As String, ByVal ctl As Control) As Control
        Return UCItemEditor.AddRow(m_layout, caption, ctl, AddressOf OnSettingChanged)
    End Function

    Private Sub OnSettingChanged(ByVal sender As Object, ByVal e As EventArgs)
        If m_filling Then
            Return
        End If
        m_obj.m_themeItem = cboThemeItem.Text
        m_obj.m_themeCategorie = cboThemeCategorie.Text
        m_obj.m_themeBubbleCategorie = cboThemeBubbleCategorie.Text
        m_obj.m_themeBubbleItem = cboThemeBubbleItem.Text
        m_obj.m_roundedcorners = chkRoundedCorners.Checked
        m_obj.m_numberedItems = chkNumberedItems.Checked
        m_obj.m_splitbutton = chkSplitButton.Checked
        m_obj.m_search = chkSearch.Checked
        m_obj.m_searchQ = txtSearchQ.Text
        m_obj.m_auto_categorie = chkAutoCategorie.Checked
        m_obj.m_auto_bubbles = chkAutoBubbles.Checked
    End Sub

    ''' <summary>
    ''' Gives text such as "CATEGORY: first", from the enum name and the caption.
    ''' </summary>
    Private Function ItemText(ByVal item As jQListItem) As String
        Return item.m_itemType.ToString() & ": " & item.m_caption
    End Function

    ''' <summary>
    ''' Hands the editor the entry itself, not a copy, so its edits land in the object; no selection
    ''' disables the editor.
    ''' </summary>
    Private Sub lstItems_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles lstItems.SelectedIndexChanged
        If Not m_filling Then
            ucItemEditor.SetItem(If(lstItems.SelectedIndex < 0, Nothing, m_obj.GetListItem(lstItems.SelectedIndex)))
        End If
    End Sub

    ''' <summary>
    ''' AppendListItem fills item with the new entry. Items.Add returns the new row's index, and
    ''' selecting it raises SelectedIndexChanged, which loads the entry into the editor.
    ''' </summary>
    Private Sub btnAdd_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnAdd.Click
        Dim item As jQListItem = Nothing
        m_obj.AppendListItem(item)
        lstItems.SelectedIndex = lstItems.Items.Add(ItemText(item))
    End Sub

    ''' <summary>
    ''' Deselecting first makes the editor drop the entry before it leaves the object; removing the
    ''' same index from both keeps list and object in step.
    ''' </summary>
    Private Sub btnRemove_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnRemove.Click
        Dim idx As Integer = lstItems.SelectedIndex
        If idx >= 0 Then
            lstItems.SelectedIndex = -1
            lstItems.Items.RemoveAt(idx)
            m_obj.RemoveListItem(idx)
        End If
    End Sub

    ''' <summary>
    ''' Refreshes the selected row after an edit, e.g. checking Category turns "ITEM: first" into
    ''' "CATEGORY: first". The flag keeps any selection event raised by the replacement from
    ''' resetting the editor.
    ''' </summary>
    Private Sub ucItemEditor_ItemChanged() Handles ucItemEditor.ItemChanged
        m_filling = True
        lstItems.Items(lstItems.SelectedIndex) = ItemText(m_obj.GetListItem(lstItems.SelectedIndex))
        m_filling = False
    End Sub
End Class

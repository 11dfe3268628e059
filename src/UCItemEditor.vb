''' <summary>
''' Edits one entry of the list in the property tab: its type, caption, count, icon, links and
''' image. Each change goes straight into the entry, then ItemChanged is raised.
''' </summary>
Public Class UCItemEditor
    Inherits UserControl

    ''' <summary>
    ''' Saved as its number (ITEM 0, CATEGORY 1) by SaveItemToString and read back by number, so
    ''' reordering these members changes what existing project files mean.
    ''' </summary>
    Public Enum ITEM_TYPE
        ITEM
        CATEGORY
    End Enum

    ''' <summary>
    ''' Offered for both links; the boxes stay editable, so other text passes through too.
    ''' </summary>
    Private Shared ReadOnly TRANSITIONS As String() = {"fade", "pop", "flip", "turn", "flow", "slidefade", "slide", "slideup", "slidedown", "none"}
    Public Event ItemChanged()
    Private m_item As jQListItem
    Private m_filling As Boolean
    ''' <summary>
    ''' Declared before the rows, because the field initializers that call AddRow run in declaration
    ''' order and add to this panel.
    ''' </summary>
    Private m_layout As New TableLayoutPanel With {.ColumnCount = 2, .Dock = DockStyle.Fill, .AutoSize = True}
    Friend chkCategory As CheckBox = AddRow("Category", New CheckBox)
    Friend txtCaption As TextBox = AddRow("Caption", New TextBox)
    Friend chkBubble As CheckBox = AddRow("Show count", New CheckBox)
    ''' <summary>
    ''' SetItem needs the entry's count between 0 and 99999, since NumericUpDown rejects a Value
    ''' outside its Minimum and Maximum.
    ''' </summary>
    Friend numCount As NumericUpDown = AddRow("Count", New NumericUpDown With {.Maximum = 99999})
    ''' <summary>
    ''' None is also the icon of a new jQListItem.
    ''' </summary>
    Friend cboIcon As ComboBox = AddRow("Icon", NewChoice("None", "arrow-r", "arrow-l", "arrow-u", "arrow-d", "plus", "minus", "delete", "check", "gear", "refresh", "forward", "back", "grid", "star", "alert", "info", "home", "search"))
    Friend txtLinkLeft As TextBox = AddRow("Link", New TextBox)
    Friend cboEffectLeft As ComboBox = AddRow("Transition", NewChoice(TRANSITIONS))
    Friend txtLinkRight As TextBox = AddRow("Split link", New TextBox)
    Friend cboEffectRight As ComboBox = AddRow("Split transition", NewChoice(TRANSITIONS))
    Friend chkImage As CheckBox = AddRow("Show image", New CheckBox)
    Friend txtImage As TextBox = AddRow("Image file", New TextBox)

    Public Sub New()
        Controls.Add(m_layout)
        SetItem(Nothing)
    End Sub

    ''' <summary>
    ''' Keeps the entry itself, so later edits change the object's list directly; Nothing disables
    ''' the editor and leaves the controls showing the previous entry.
    ''' </summary>
    Public Sub SetItem(ByVal item As jQListItem)
        m_item = item
        Enabled = item IsNot Nothing
        If item Is Nothing Then
            Return
        End If
        ' Each assignment raises OnChanged; the flag stops it copying half-filled controls into
        ' the new entry, such as the new caption beside the old entry's links.
        m_filling = True
        chkCategory.Checked = item.m_itemType = ITEM_TYPE.CATEGORY
        txtCaption.Text = item.m_caption
        chkBubble.Checked = item.m_bubbleVisible
        numCount.Value = item.m_bubbleCount
        cboIcon.Text = item.m_data_icon
        txtLinkLeft.Text = item.m_branchLeft.LinkTo
        cboEffectLeft.Text = item.m_branchLeft.jQEffect
        txtLinkRight.Text = item.m_branchRight.LinkTo
        cboEffectRight.Text = item.m_branchRight.jQEffect
        chkImage.Checked = item.m_imgVisible
        txtImage.Text = item.m_imgSrc
        m_filling = False
    End Sub

    ''' <summary>
    ''' Rewrites every field from the controls, whichever one changed, then raises ItemChanged so
    ''' the tab can refresh the entry's text.
    ''' </summary>
    Private Sub OnChanged(ByVal sender As Object, ByVal e As EventArgs)
        If m_filling OrElse m_item Is Nothing Then
            Return
        End If
        m_item.m_itemType = If(chkCategory.Checked, ITEM_TYPE.CATEGORY, ITEM_TYPE.ITEM)
        m_item.m_caption = txtCaption.Text
        m_item.m_bubbleVisible = chkBubble.Checked
        m_item.m_bubbleCount = CInt(numCount.Value)
        m_item.m_data_icon = cboIcon.Text
        m_item.m_branchLeft.LinkTo = txtLinkLeft.Text
        m_item.m_branchLeft.jQEffect = cboEffectLeft.Text
        m_item.m_branchRight.LinkTo = txtLinkRight.Text
        m_item.m_branchRight.jQEffect = cboEffectRight.Text
        m_item.m_imgVisible = chkImage.Checked
        m_item.m_imgSrc = txtImage.Text
        RaiseEvent ItemChanged()
    End Sub

    Private Function AddRow(ByVal caption As String, ByVal ctl As Control) As Control
        Return AddRow(m_layout, caption, ctl, AddressOf OnChanged)
    End Function

    ''' <summary>
    ''' Adds a labelled control to layout, with handler called on each change of its value.
    ''' </summary>
    Friend Shared Function AddRow(ByVal layout As TableLayoutPanel, ByVal caption As String, ByVal ctl As Control, ByVal handler As EventHandler) As Control
        ' Label then control fill one row of the two-column panel. A check box keeps its Text when
        ' toggled, so it gets CheckedChanged, and NumericUpDown reports through ValueChanged; text
        ' and combo boxes use TextChanged, which also fires when a list choice is picked.
        layout.Controls.Add(New Label With {.Text = caption, .AutoSize = True})
        layout.Controls.Add(ctl)
        If TypeOf ctl Is CheckBox Then
            AddHandler DirectCast(ctl, CheckBox).CheckedChanged, handler
        ElseIf TypeOf ctl Is NumericUpDown Then
            AddHandler DirectCast(ctl, NumericUpDown).ValueChanged, handler
        Else
            AddHandler ctl.TextChanged, handler
        End If
        Return ctl
    End Function

    ''' <summary>
    ''' ParamArray lets callers pass a shared array such as THEMES or list the choices inline.
    ''' </summary>
    Friend Shared Function NewChoice(ByVal ParamArray values() As String) As ComboBox
        Dim choice As New ComboBox
        choice.Items.AddRange(values)
        Return choice
    End Function
End Class

Partial Public Class OBJjQListview

    Public Sub New()
        m_netcomclass = New jQListviewPropertyClass(Me)
    End Sub

    ''' <summary>
    ''' Appends the entry's eleven fields, separated by single spaces: type, caption, count, count
    ''' shown, icon, left link and transition, right link and transition, image shown, image file.
    ''' Strings go through GetStringToSave and booleans are written as 1 or 0, as in Save.
    ''' </summary>
    Private Sub SaveItemToString(ByVal item As jQListItem, ByRef line As String)
        line &= String.Join(" ", {CStr(CInt(item.m_itemType)), GetStringToSave(item.m_caption), CStr(item.m_bubbleCount), CStr(-CInt(item.m_bubbleVisible)),
            GetStringToSave(item.m_data_icon), GetStringToSave(item.m_branchLeft.LinkTo), GetStringToSave(item.m_branchLeft.jQEffect),
            GetStringToSave(item.m_branchRight.LinkTo), GetStringToSave(item.m_branchRight.jQEffect), CStr(-CInt(item.m_imgVisible)), GetStringToSave(item.m_imgSrc)})
    End Sub

    ''' <summary>
    ''' Reads a line written by Save back into item: word 0 is "[item", words 1 to 11 are the
    ''' fields in SaveItemToString's order. A line cut short throws, so Load returns False.
    ''' </summary>
    Private Sub LoadItemFromString(ByVal item As jQListItem, ByVal line As String)
        Dim words As String() = line.Split(New Char() {" "c})
        item.m_itemType = CType(CInt(words(1)), UCItemEditor.ITEM_TYPE)
        item.m_caption = GetStringFromLoad(words(2))
        item.m_bubbleCount = CInt(words(3))
        item.m_bubbleVisible = CBool(words(4))
        item.m_data_icon = GetStringFromLoad(words(5))
        item.m_branchLeft.LinkTo = GetStringFromLoad(words(6))
        item.m_branchLeft.jQEffect = GetStringFromLoad(words(7))
        item.m_branchRight.LinkTo = GetStringFromLoad(words(8))
        item.m_branchRight.jQEffect = GetStringFromLoad(words(9))
        item.m_imgVisible = CBool(words(10))
        item.m_imgSrc = GetStringFromLoad(words(11))
    End Sub

End Class

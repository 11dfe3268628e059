''' <summary>
''' One entry of the list: an item, or a category shown as a divider.
''' </summary>
Public Class jQListItem
    Public m_itemType As UCItemEditor.ITEM_TYPE = UCItemEditor.ITEM_TYPE.ITEM
    Public m_caption As String = ""
    Public m_bubbleCount As Integer = 0
    Public m_bubbleVisible As Boolean = False
    Public m_data_icon As String = "None"
    Public m_branchLeft As CLMBranch
    Public m_branchRight As CLMBranch
    Public m_imgVisible As Boolean = False
    Public m_imgSrc As String = ""

    Public Sub New(ByVal kernel As CLMKernel)
        m_branchLeft = New CLMBranch(kernel)
        m_branchRight = New CLMBranch(kernel)
    End Sub

    Public Sub New(ByVal kernel As CLMKernel, ByVal itemType As UCItemEditor.ITEM_TYPE, ByVal caption As String)
        Me.New(kernel)
        m_itemType = itemType
        m_caption = caption
    End Sub
End Class

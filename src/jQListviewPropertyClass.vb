''' <summary>
''' What OBJjQListview hands the host through GetPropertyClass: the object it belongs to.
''' </summary>
Public Class jQListviewPropertyClass
    Public m_obj As OBJjQListview

    Public Sub New(ByVal obj As OBJjQListview)
        m_obj = obj
    End Sub
End Class

Partial Public Class EcuUpdateManager
    Partial Public Class GridHelper
        Private m_sort_column As Integer = -1
        Private m_sort_order As SortOrder = SortOrder.None

        ''' <summary>
        ''' Sorts the rows by the column, then Group, Hardware and Rev. A second header click on the
        ''' same column reverses the order. With color_bands the Hardware/Group pairs get alternate
        ''' colours, otherwise the colours are cleared.
        ''' </summary>
        Public Sub SortByColumn(ByVal column_index As Integer, ByVal color_bands As Boolean)
            If column_index = m_sort_column AndAlso m_sort_order = SortOrder.Ascending AndAlso Not color_bands Then
                m_sort_order = SortOrder.Descending
            Else
                m_sort_order = SortOrder.Ascending
            End If
            m_sort_column = column_index
            _g.Sort(New RowComparer(m_sort_order, New Integer() {column_index, SoftwareSectionColumns.Group, SoftwareSectionColumns.Hardware, SoftwareSectionColumns.Rev}))
            SetColorsByGroupAndHardware(color_bands)
        End Sub
    End Class
End Class

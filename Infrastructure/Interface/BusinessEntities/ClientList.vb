Namespace [Interface].BusinessEntities

    ''' <summary>
    ''' A list of business entities that can be sorted and searched by property name.
    ''' </summary>
    Public Class ClientList(Of T)
        Inherits List(Of T)

        ''' <summary>
        ''' Sorts the list in place by the named property. The sort is stable, and Nothing sorts
        ''' before any value.
        ''' </summary>
        Public Sub SortList(ByVal propertyName As String, ByVal direction As ListSortDirection)
            Dim prop As PropertyDescriptor = TypeDescriptor.GetProperties(GetType(T)).Find(propertyName, True)
            Dim sorted As List(Of T)
            If direction = ListSortDirection.Ascending Then
                sorted = Me.OrderBy(Function(item) prop.GetValue(item)).ToList()
            Else
                sorted = Me.OrderByDescending(Function(item) prop.GetValue(item)).ToList()
            End If
            Me.Clear()
            Me.AddRange(sorted)
        End Sub

        ''' <summary>
        ''' Returns the first item whose properties, named by the keys, equal every value of the
        ''' criteria, or Nothing.
        ''' </summary>
        Public Function FindFirstInTheList(ByVal criteria As Hashtable) As T
            Dim props As PropertyDescriptorCollection = TypeDescriptor.GetProperties(GetType(T))
            For Each item As T In Me
                Dim matches As Boolean = True
                For Each entry As DictionaryEntry In criteria
                    If Not Object.Equals(props.Find(CStr(entry.Key), True).GetValue(item), entry.Value) Then
                        matches = False
                        Exit For
                    End If
                Next
                If matches Then Return item
            Next
            Return Nothing
        End Function

    End Class

End Namespace

''' <summary>
''' Base of every stored entity: the key and equality by type and key.
''' </summary>
<Serializable>
Public MustInherit Class EntityBase

    Public Property ID As Integer

    ''' <summary>
    ''' An ID one above the highest in the list, so a new item is told apart from its siblings.
    ''' </summary>
    Public Shared Function GetNewId(Of T As EntityBase)(items As IEnumerable(Of T)) As Integer
        Return If(items.Any, items.Max(Function(c) c.ID), 0) + 1
    End Function

    Public Overrides Function Equals(obj As Object) As Boolean
        Return obj IsNot Nothing AndAlso obj.GetType Is Me.GetType AndAlso DirectCast(obj, EntityBase).ID = Me.ID
    End Function

    Public Overrides Function GetHashCode() As Integer
        Return Me.ID.GetHashCode
    End Function
End Class

' Reversible property change built from two actions handed to the base Operation with its target
' entity and property name: the first sets the named property back to oldValue, the second sets
' newValue, and each then runs the callback.
Public Class Operation(Of T)
    Inherits Operation

    Public Sub New(obj As Models.EntityBase, propatyName As String, oldValue As T, newValue As T, callback As Action)
        MyBase.New(obj, propatyName,
            Sub()
                ' The property is found by name through reflection each time; a name matching
                ' no public property gives Nothing here.
                obj.GetType().GetProperty(propatyName).SetValue(obj, oldValue)
                ' The callback runs only after the value is set, so it sees the updated
                ' property.
                callback()
            End Sub,
            Sub()
                obj.GetType().GetProperty(propatyName).SetValue(obj, newValue)
                callback()
            End Sub
        )
    End Sub

End Class

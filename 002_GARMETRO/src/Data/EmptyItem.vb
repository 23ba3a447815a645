' Placeholder dynamic object: reading any member through late binding succeeds and yields Nothing
' instead of failing.
Imports System.Dynamic

Namespace Data
    Partial Public Class EmptyItem
        Inherits DynamicObject

        Public Overrides Function TryGetMember(binder As GetMemberBinder, ByRef result As Object) As Boolean
            result = Nothing
            Return True
        End Function
    End Class
End Namespace

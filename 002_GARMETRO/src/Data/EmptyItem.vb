' Placeholder dynamic object: reading any member through late binding succeeds and yields Nothing
' instead of failing.
' Answers every late-bound member read with Nothing, so such reads never throw.
Imports System.Dynamic

Namespace Data
    Public Class EmptyItem
        Inherits DynamicObject

        Public Overrides Function TryGetMember(binder As GetMemberBinder, ByRef result As Object) As Boolean
            result = Nothing
            ' Returning True reports the member as found, which suppresses the missing-member error.
            Return True
        End Function
    End Class
End Namespace

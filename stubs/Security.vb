' Stand-in for the framework's security service: it grants every permission unless a handler denies it.
Namespace Security

    Public Enum PermissionAction
        Grant
        Deny
    End Enum

    Public Class PermissionInfo
        Public Property Action As PermissionAction = PermissionAction.Grant
    End Class

End Namespace

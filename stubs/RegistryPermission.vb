' Stand-in for the .NET Framework's RegistryPermission, whose constructor throws for Read Or Write on Mono.
' Compiled into the programs that use it, it is taken in place of the framework's and acts as that class does in full trust.
Namespace Global.System.Security.Permissions

    Friend Class RegistryPermission

        Public Sub New(ByVal access As RegistryPermissionAccess, ByVal pathList As String)
        End Sub

        ' In full trust every demand already succeeds, so the assert changes nothing.
        Public Sub Assert()
        End Sub

    End Class

End Namespace

' Stand-in for the framework's string helpers.
Namespace Strings

    Public NotInheritable Class StringBasics

        Private Sub New()
        End Sub

        ''' <summary>
        ''' Returns the path with a directory separator at its end, added only when missing.
        ''' </summary>
        Public Shared Function AddBS(ByVal Path As String) As String
            If Path.EndsWith(IO.Path.DirectorySeparatorChar) OrElse Path.EndsWith(IO.Path.AltDirectorySeparatorChar) Then Return Path
            Return Path & IO.Path.DirectorySeparatorChar
        End Function

    End Class

End Namespace

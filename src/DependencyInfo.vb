''' <summary>
''' One file of the application, as listed in qcDependencies.xml:
''' its name in the Quescall folder, its name on the update server and its version
''' </summary>
Public Class DependencyInfo

    Public Property FileName As String
    Public Property AliasName As String
    Public Property Version As String

    ''' <summary>
    ''' two entries are equal when they describe the same file at the same version
    ''' </summary>
    Public Overrides Function Equals(obj As Object) As Boolean
        Dim other As DependencyInfo = TryCast(obj, DependencyInfo)
        Return other IsNot Nothing AndAlso FileName = other.FileName AndAlso AliasName = other.AliasName AndAlso Version = other.Version
    End Function

    Public Overrides Function GetHashCode() As Integer
        Return (FileName & "|" & AliasName & "|" & Version).GetHashCode()
    End Function

End Class

''' <summary>
''' Resolves an extended folder value by casting it straight to Environment.SpecialFolder and asking
''' Environment.GetFolderPath for its path.
''' </summary>
Public Class SpecialFolders

    ''' <summary>
    ''' Numbered as Environment.SpecialFolder.
    ''' </summary>
    Public Enum SpecialFolderEx
        CommonDocuments = 46
    End Enum

    Public Shared Function GetFolderPath(ByVal Folder As SpecialFolderEx) As String
        Return Environment.GetFolderPath(CType(Folder, Environment.SpecialFolder))
    End Function

End Class

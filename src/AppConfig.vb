Public Class AppConfig

    ''' <summary>
    ''' The setting from the program's config, converted to oType; oDefault where the key is missing
    ''' or does not convert.
    ''' </summary>
    Public Function GetValue(ByVal sKey As String, ByVal oType As Type, ByVal oDefault As Object) As Object
        Try
            Return New System.Configuration.AppSettingsReader().GetValue(sKey, oType)
        Catch ex As Exception
            Return oDefault
        End Try
    End Function

End Class

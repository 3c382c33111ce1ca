' Stand-in for the VB6 compatibility library (Microsoft.VisualBasic.Compatibility), which is not to be
' had here: only Support.GetPath, which SPC2010 calls.

Namespace Global.Microsoft.VisualBasic.Compatibility.VB6

    Public Module Support
        ''' <summary>
        ''' The program's folder.
        ''' </summary>
        Public Function GetPath() As String
            Return AppDomain.CurrentDomain.BaseDirectory
        End Function
    End Module

End Namespace

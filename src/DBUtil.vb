Imports ADODB

Public Module DBUtil

    ''' <summary>
    ''' The field of the first row of sTable that matches sWhere; sDefault where no row matches or the
    ''' field is Null.
    ''' </summary>
    Public Function LookupStringField(ByVal sField As String, ByVal sTable As String, ByVal sWhere As String, ByVal sDefault As String, ByRef Conn As Connection) As String
        Dim rs As Recordset = Conn.Execute("SELECT " & sField & " FROM " & sTable & " WHERE " & sWhere)
        LookupStringField = sDefault
        If Not rs.EOF Then
            If Not IsDBNull(rs.Fields(sField).Value) Then LookupStringField = CStr(rs.Fields(sField).Value)
        End If
        rs.Close()
    End Function

    ''' <summary>
    ''' Sets the field in every row of sTable that matches sWhere.
    ''' </summary>
    Public Sub SetStringField(ByVal sField As String, ByVal sTable As String, ByVal sWhere As String, ByVal sValue As String, ByRef Conn As Connection)
        Dim cmd As New Command
        cmd.ActiveConnection = Conn
        cmd.CommandText = "UPDATE " & sTable & " SET " & sField & " = ? WHERE " & sWhere
        cmd.Execute(, New Object() {sValue})
    End Sub

    ''' <summary>
    ''' CInt that gives 0 where the text is not a number.
    ''' </summary>
    Public Function SafeCInt(ByVal sText As String) As Integer
        On Error Resume Next
        SafeCInt = 0
        SafeCInt = CInt(sText)
    End Function

    ''' <summary>
    ''' Adds the calculator's own project to the final database.
    ''' </summary>
    Public Sub CreateESCProject()
        Dim cmd As New Command
        cmd.ActiveConnection = FinalDatabase
        cmd.CommandText = "INSERT INTO Project (ID, Name) VALUES (?, ?)"
        cmd.Execute(, New Object() {CALC_PROJECT_ID, CALC_PROJECT_NAME})
    End Sub

End Module

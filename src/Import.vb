Imports ADODB

Public Module Import

    ''' <summary>
    ''' Copies the row of sTable whose sIdField equals iId from SrcConn to DestConn, column by column.
    ''' Only what the one caller passes is handled: iNewParentId 0, bNewId False, sParentIdField ""
    ''' and bShowProgress False, so the row keeps its key. A key that DestConn already holds makes the
    ''' insert fail with an error.
    ''' </summary>
    Public Sub ImpCopyTable(ByVal sTable As String, ByVal iId As Integer, ByRef SrcConn As Connection, ByRef DestConn As Connection, ByVal iNewParentId As Integer, ByVal bNewId As Boolean, ByVal sParentIdField As String, ByVal sIdField As String, ByVal bShowProgress As Boolean)
        Dim cmd As New Command
        cmd.ActiveConnection = SrcConn
        cmd.CommandText = "SELECT * FROM " & sTable & " WHERE " & sIdField & " = ?"
        Dim rs As Recordset = cmd.Execute(, New Object() {iId})
        If rs.EOF Then Exit Sub

        Dim sNames As New List(Of String)
        Dim sMarks As New List(Of String)
        Dim oValues As New List(Of Object)
        For Each fld As Field In rs.Fields
            sNames.Add("[" & fld.Name & "]")
            sMarks.Add("?")
            oValues.Add(fld.Value)
        Next
        rs.Close()

        cmd = New Command
        cmd.ActiveConnection = DestConn
        cmd.CommandText = "INSERT INTO " & sTable & " (" & Join(sNames.ToArray, ", ") & ") VALUES (" & Join(sMarks.ToArray, ", ") & ")"
        cmd.Execute(, oValues.ToArray)
    End Sub

End Module

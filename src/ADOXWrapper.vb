Imports ADODB
Imports ADOX

Public Module ADOXWrapper

    ''' <summary>
    ''' Brings DestConn to the layout of BlankConn: each table that the blank has and DestConn lacks is
    ''' added, and each column of a blank table that DestConn's table lacks is added to it. Existing
    ''' columns and rows stay.
    ''' </summary>
    Public Sub UpdateTables(ByRef DestConn As Connection, ByRef BlankConn As Connection)
        Dim catDest As New Catalog
        Dim catBlank As New Catalog
        catDest.ActiveConnection = DestConn
        catBlank.ActiveConnection = BlankConn

        Dim tblsDest As Tables = catDest.Tables
        For Each tblBlank As Table In catBlank.Tables
            Dim tblDest As Table = tblsDest.Find(Function(t) String.Compare(t.Name, tblBlank.Name, True) = 0)
            Dim bNewTable As Boolean = tblDest Is Nothing
            If bNewTable Then tblDest = New Table With {.Name = tblBlank.Name}

            For Each colBlank As Column In tblBlank.Columns
                If Not tblDest.Columns.Exists(Function(c) String.Compare(c.Name, colBlank.Name, True) = 0) Then
                    tblDest.Columns.Append(colBlank.Name, colBlank.Type)
                End If
            Next

            If bNewTable Then tblsDest.Append(tblDest)
        Next
    End Sub

End Module

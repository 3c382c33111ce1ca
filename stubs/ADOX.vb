' Stand-in for ADOX, ADO's COM library for tables and columns, which needs Windows: only the members
' that SPC2010 calls. It reads and changes the layout of the SQLite file behind an ADODB stand-in
' connection; a column's Type is SQLite's declared type.

Namespace Global.ADOX

    Public Class Catalog
        Public ActiveConnection As ADODB.Connection

        ''' <summary>
        ''' The tables of the file as it is now, each with its columns.
        ''' </summary>
        Public ReadOnly Property Tables() As Tables
            Get
                Tables = New Tables With {.Catalog = Me}
                Dim rs As ADODB.Recordset = ActiveConnection.Execute("SELECT name FROM sqlite_master WHERE type = 'table' AND name NOT LIKE 'sqlite%'")
                Do Until rs.EOF
                    Dim tbl As New Table With {.Name = rs.Fields("name").Value, .Catalog = Me}
                    Dim rsColumns As ADODB.Recordset = ActiveConnection.Execute("PRAGMA table_info([" & tbl.Name & "])")
                    Do Until rsColumns.EOF
                        tbl.Columns.Add(New Column With {.Name = rsColumns.Fields("name").Value, .Type = rsColumns.Fields("type").Value})
                        rsColumns.MoveNext()
                    Loop
                    Tables.Add(tbl)
                    rs.MoveNext()
                Loop
            End Get
        End Property
    End Class

    Public Class Tables
        Inherits List(Of Table)
        Friend Catalog As Catalog

        ''' <summary>
        ''' Creates the new table in the file with the columns appended to it.
        ''' </summary>
        Public Sub Append(ByVal tbl As Table)
            Dim sColumns As New List(Of String)
            For Each col As Column In tbl.Columns
                sColumns.Add("[" & col.Name & "] " & col.Type)
            Next
            Catalog.ActiveConnection.Execute("CREATE TABLE [" & tbl.Name & "] (" & String.Join(", ", sColumns) & ")")
            tbl.Catalog = Catalog
            Add(tbl)
        End Sub
    End Class

    Public Class Table
        Public Property Name As String
        Public ReadOnly Property Columns As New Columns With {.Table = Me}
        Friend Catalog As Catalog
    End Class

    Public Class Columns
        Inherits List(Of Column)
        Friend Table As Table

        ''' <summary>
        ''' On a table that is in the file, the column is added to the file as well.
        ''' </summary>
        Public Sub Append(ByVal Name As String, ByVal Type As String)
            If Table.Catalog IsNot Nothing Then
                Table.Catalog.ActiveConnection.Execute("ALTER TABLE [" & Table.Name & "] ADD COLUMN [" & Name & "] " & Type)
            End If
            Add(New Column With {.Name = Name, .Type = Type})
        End Sub
    End Class

    Public Class Column
        Public Property Name As String
        Public Property Type As String
    End Class

End Namespace

' Stand-in for ADODB, ADO's COM library, which needs Windows: only the members that SPC2010 calls.
' The work is handed to SQLite through Mono.Data.Sqlite, so an .mdb file here is an SQLite file.
Imports Mono.Data.Sqlite

Namespace Global.ADODB

    Public Enum ObjectStateEnum
        adStateClosed = 0
        adStateOpen = 1
    End Enum

    Public Class Connection
        Friend Db As SqliteConnection

        Public ReadOnly Property State() As ObjectStateEnum
            Get
                If Db IsNot Nothing AndAlso Db.State = ConnectionState.Open Then Return ObjectStateEnum.adStateOpen
                Return ObjectStateEnum.adStateClosed
            End Get
        End Property

        ''' <summary>
        ''' Takes a Jet connection string; Data Source names the file, which must exist, as with Jet. As on
        ''' Windows, the file's name is matched whatever its case.
        ''' </summary>
        Public Sub Open(ByVal ConnectionString As String)
            Dim oBuilder As New Common.DbConnectionStringBuilder()
            oBuilder.ConnectionString = ConnectionString
            Dim sName As String = CStr(oBuilder("Data Source")).Replace("\"c, IO.Path.DirectorySeparatorChar)
            Dim sFile As String = Array.Find(IO.Directory.GetFiles(IO.Path.GetDirectoryName(sName)), Function(f) String.Compare(f, sName, True) = 0)
            If sFile Is Nothing Then Throw New IO.FileNotFoundException("Could not find file '" & sName & "'.")
            Db = New SqliteConnection("Data Source=" & sFile)
            Db.Open()
        End Sub

        Public Function Execute(ByVal CommandText As String) As Recordset
            Dim cmd As New Command
            cmd.ActiveConnection = Me
            cmd.CommandText = CommandText
            Return cmd.Execute()
        End Function

        Public Sub Close()
            Db.Close()
        End Sub
    End Class

    Public Class Command
        Public ActiveConnection As Connection
        Public CommandText As String

        ''' <summary>
        ''' Parameters holds the values of the ? marks in CommandText, in order.
        ''' </summary>
        Public Function Execute(Optional ByRef RecordsAffected As Object = Nothing, Optional ByRef Parameters As Object = Nothing) As Recordset
            Using cmd As SqliteCommand = ActiveConnection.Db.CreateCommand()
                ' Jet takes DELETE * FROM, SQLite only DELETE FROM.
                cmd.CommandText = Text.RegularExpressions.Regex.Replace(CommandText, "^\s*DELETE\s+\*\s+FROM\b", "DELETE FROM", Text.RegularExpressions.RegexOptions.IgnoreCase)
                If Parameters IsNot Nothing Then
                    For Each oValue As Object In Parameters
                        cmd.Parameters.Add(New SqliteParameter With {.Value = oValue})
                    Next
                End If
                Using oReader As SqliteDataReader = cmd.ExecuteReader()
                    Return New Recordset(oReader)
                End Using
            End Using
        End Function
    End Class

    ''' <summary>
    ''' A forward-only, read-only recordset; its rows are read when it is made.
    ''' </summary>
    Public Class Recordset
        Private ReadOnly m_Names As New List(Of String)
        Private ReadOnly m_Rows As New List(Of Object())
        Private m_Row As Integer

        Friend Sub New(ByVal oReader As IDataReader)
            For i As Integer = 0 To oReader.FieldCount - 1
                m_Names.Add(oReader.GetName(i))
            Next
            Do While oReader.Read()
                Dim oValues(oReader.FieldCount - 1) As Object
                oReader.GetValues(oValues)
                m_Rows.Add(oValues)
            Loop
        End Sub

        Public ReadOnly Property EOF() As Boolean
            Get
                Return m_Row >= m_Rows.Count
            End Get
        End Property

        ''' <summary>
        ''' The fields of the current row.
        ''' </summary>
        Public ReadOnly Property Fields() As Fields
            Get
                Dim oFields As New Fields
                For i As Integer = 0 To m_Names.Count - 1
                    oFields.Add(New Field With {.Name = m_Names(i), .Value = m_Rows(m_Row)(i)})
                Next
                Return oFields
            End Get
        End Property

        Public Sub MoveNext()
            m_Row += 1
        End Sub

        Public Sub Close()
        End Sub
    End Class

    Public Class Fields
        Inherits List(Of Field)

        Default Public Overloads ReadOnly Property Item(ByVal Name As String) As Field
            Get
                Item = Find(Function(f) String.Compare(f.Name, Name, True) = 0)
                If Item Is Nothing Then Throw New IndexOutOfRangeException("Item cannot be found: " & Name)
            End Get
        End Property
    End Class

    Public Class Field
        Public Property Name As String
        Public Property Value As Object
    End Class

End Namespace

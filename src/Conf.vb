Imports System.Data
Imports Mono.Data.Sqlite

''' <summary>
''' The configuration database's typed DataSet: the Centrales table alone.
''' </summary>
Partial Public Class Conf
    Inherits DataSet
    Public ReadOnly Centrales As New CentralesDataTable

    Public Sub New()
        Tables.Add(Centrales)
    End Sub

    Public Class CentralesDataTable
        Inherits DataTable

        Public Sub New()
            MyBase.New("Centrales")
            Dim Id As DataColumn = Columns.Add("Id", GetType(Long))
            Columns.Add("Nombre", GetType(String))
            Columns.Add("Ip", GetType(String))
            Columns.Add("Puerto", GetType(Integer))
            Columns.Add("Key", GetType(String))
            Columns.Add("EnableKey", GetType(Boolean))
            Columns.Add("Grupo", GetType(Integer))
            PrimaryKey = {Id}
            ' Ids for rows added in memory count down from -1 (-1, -2, …), so they cannot clash
            ' with the positive ids that SQLite's AUTOINCREMENT gives stored rows. The insert
            ' command sends no Id, so these negatives never reach the database.
            Id.AutoIncrement = True
            Id.AutoIncrementSeed = -1
            Id.AutoIncrementStep = -1
        End Sub

        ''' <summary>
        ''' NewRow calls the NewRowFromBuilder override below, so this cast always holds. The row
        ''' joins the table only when it is passed to Rows.Add.
        ''' </summary>
        Public Function NewCentralesRow() As CentralesRow
            Return CType(NewRow(), CentralesRow)
        End Function

        Protected Overrides Function NewRowFromBuilder(builder As DataRowBuilder) As DataRow
            Return New CentralesRow(builder)
        End Function

        ''' <summary>
        ''' DataTable builds its row arrays, as in Select, from this type, so it must match the
        ''' class that NewRowFromBuilder returns.
        ''' </summary>
        Protected Overrides Function GetRowType() As Type
            Return GetType(CentralesRow)
        End Function
    End Class

    Public Class CentralesRow
        Inherits DataRow

        Friend Sub New(builder As DataRowBuilder)
            MyBase.New(builder)
        End Sub

        Public Property Nombre As String
            Get
                ' A null column holds DBNull, and CStr of DBNull throws InvalidCastException. The
                ' schema has no NOT NULL column, so every getter here fails on a null value,
                ' including on a new row not yet set.
                Return CStr(Me("Nombre"))
            End Get
            Set(value As String)
                Me("Nombre") = value
            End Set
        End Property

        Public Property Ip As String
            Get
                Return CStr(Me("Ip"))
            End Get
            Set(value As String)
                Me("Ip") = value
            End Set
        End Property

        Public Property Puerto As Integer
            Get
                Return CInt(Me("Puerto"))
            End Get
            Set(value As Integer)
                Me("Puerto") = value
            End Set
        End Property

        Public Property Key As String
            Get
                Return CStr(Me("Key"))
            End Get
            Set(value As String)
                Me("Key") = value
            End Set
        End Property

        Public Property EnableKey As Boolean
            Get
                Return CBool(Me("EnableKey"))
            End Get
            Set(value As Boolean)
                Me("EnableKey") = value
            End Set
        End Property

        Public Property Grupo As Integer
            Get
                Return CInt(Me("Grupo"))
            End Get
            Set(value As Integer)
                Me("Grupo") = value
            End Set
        End Property
    End Class
End Class

Namespace ConfTableAdapters
    ''' <summary>
    ''' Reads and writes the Centrales table of the database that My.Settings.ConfConnectionString names.
    ''' </summary>
    Public Class CentralesTableAdapter
        ''' <summary>
        ''' IF NOT EXISTS makes this a no-op once the table exists, so Fill can run it on every
        ''' call, and a new database file gets the table on its first Fill.
        ''' </summary>
        Private Const Esquema As String = "CREATE TABLE IF NOT EXISTS Centrales (Id INTEGER PRIMARY KEY AUTOINCREMENT, Nombre TEXT, Ip TEXT, Puerto INTEGER, Key TEXT, EnableKey INTEGER, Grupo INTEGER)"
        Private ReadOnly Conexion As New SqliteConnection(My.Settings.ConfConnectionString)
        Private ReadOnly Adapter As New SqliteDataAdapter("SELECT Id, Nombre, Ip, Puerto, Key, EnableKey, Grupo FROM Centrales", Conexion)

        Public Sub New()
            Adapter.InsertCommand = New SqliteCommand("INSERT INTO Centrales (Nombre, Ip, Puerto, Key, EnableKey, Grupo) VALUES (@Nombre, @Ip, @Puerto, @Key, @EnableKey, @Grupo)", Conexion)
            ' Each parameter is bound by SourceColumn, so Update reads each value from the row's
            ' current version. Id is left out so that SQLite assigns it.
            For Each Columna As String In {"Nombre", "Ip", "Puerto", "Key", "EnableKey", "Grupo"}
                Adapter.InsertCommand.Parameters.Add(New SqliteParameter("@" & Columna) With {.SourceColumn = Columna})
            Next
            Adapter.DeleteCommand = New SqliteCommand("DELETE FROM Centrales WHERE Id = @Id", Conexion)
            ' The original version is used because a deleted row's current values cannot be read,
            ' while its original version still holds the Id it was loaded with.
            Adapter.DeleteCommand.Parameters.Add(New SqliteParameter("@Id") With {.SourceColumn = "Id", .SourceVersion = DataRowVersion.Original})
        End Sub

        ''' <summary>
        ''' The connection is opened here and closed in Finally, even if the schema or the SELECT
        ''' fails. Because Id is the primary key, filling a table that already has rows refreshes
        ''' the matching rows instead of duplicating them. The result is the number of rows added or
        ''' refreshed.
        ''' </summary>
        Public Function Fill(Tabla As Conf.CentralesDataTable) As Integer
            Conexion.Open()
            Try
                Call New SqliteCommand(Esquema, Conexion).ExecuteNonQuery()
                Return Adapter.Fill(Tabla)
            Finally
                Conexion.Close()
            End Try
        End Function

        Public Function Update(Tabla As Conf.CentralesDataTable) As Integer
            ' No UpdateCommand is set, so a modified row makes Adapter.Update throw, and only
            ' added and deleted rows can be saved. The adapter opens and closes the closed
            ' connection itself.
            Return Adapter.Update(Tabla)
        End Function
    End Class
End Namespace

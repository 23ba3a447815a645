' Generate walks the migration operations in order and turns each handled kind into one SQLite
' statement. CreateTable, Column, StoreType and Literal build the column text; Name drops the
' schema prefix and Columns quotes name lists. History has the registered provider render each
' history row, then puts literals in place of its parameters, so every statement is plain text.
Imports System.Data.Entity
Imports System.Data.Entity.Core.Common
Imports System.Data.Entity.Core.Metadata.Edm
Imports System.Data.Entity.Migrations.Model
Imports System.Data.Entity.Migrations.Sql
Imports System.Globalization

Namespace Migrations
    ''' <summary>
    ''' Writes the migrations as SQLite statements. SQLite keeps foreign keys only in CREATE TABLE,
    ''' so a foreign key is written with the table that the same migration creates; changes to
    ''' keys and column types of existing tables have nothing to alter and are passed over.
    ''' </summary>
    Public Class SQLiteMigrationSqlGenerator
        Inherits MigrationSqlGenerator

        Public Overrides Function Generate(migrationOperations As IEnumerable(Of MigrationOperation), providerManifestToken As String) As IEnumerable(Of MigrationStatement)
            ' Gathered before the loop, so a foreign key listed after its table's
            ' CreateTableOperation still lands in that table; AddForeignKeyOperation has no Case
            ' of its own.
            Dim foreignKeys = migrationOperations.OfType(Of AddForeignKeyOperation).ToList
            Dim statements As New List(Of String)
            ' Typed Object so each Case reads members such as Table or Columns by late binding;
            ' the first matching TypeOf wins, and any other kind of operation yields no statement.
            For Each operation As Object In migrationOperations
                Select Case True
                    Case TypeOf operation Is CreateTableOperation
                        ' Tables are matched without schema, so dependent table "dbo.ViewParts"
                        ' matches a created "dbo.ViewParts" and also a plain "ViewParts".
                        statements.Add(CreateTable(operation, foreignKeys.Where(Function(c) Name(c.DependentTable) = Name(operation.Name))))
                    Case TypeOf operation Is AddColumnOperation
                        statements.Add($"ALTER TABLE ""{Name(operation.Table)}"" ADD COLUMN {Column(operation.Column)}")
                    Case TypeOf operation Is DropColumnOperation
                        statements.Add($"ALTER TABLE ""{Name(operation.Table)}"" DROP COLUMN ""{operation.Name}""")
                    Case TypeOf operation Is RenameTableOperation
                        statements.Add($"ALTER TABLE ""{Name(operation.Name)}"" RENAME TO ""{Name(operation.NewName)}""")
                    Case TypeOf operation Is DropTableOperation
                        statements.Add($"DROP TABLE ""{Name(operation.Name)}""")
                    Case TypeOf operation Is CreateIndexOperation
                        ' Index names get the table as prefix, since a SQLite database has one
                        ' namespace for all indexes; index IX_A on dbo.Contents becomes
                        ' "Contents_IX_A", the same name that DropIndex builds.
                        statements.Add($"CREATE {If(operation.IsUnique, "UNIQUE ", "")}INDEX IF NOT EXISTS ""{Name(operation.Table)}_{operation.Name}"" ON ""{Name(operation.Table)}"" ({Columns(operation.Columns)})")
                    Case TypeOf operation Is DropIndexOperation
                        statements.Add($"DROP INDEX IF EXISTS ""{Name(operation.Table)}_{operation.Name}""")
                    Case TypeOf operation Is SqlOperation
                        ' Passed on as written, so raw SQL in a migration must already be valid
                        ' SQLite.
                        statements.Add(operation.Sql)
                    Case TypeOf operation Is HistoryOperation
                        statements.AddRange(DirectCast(operation, HistoryOperation).CommandTrees.Select(Function(c) History(c)))
                End Select
            Next
            Return statements.Select(Function(c) New MigrationStatement With {.Sql = c}).ToList
        End Function

        Private Function CreateTable(operation As CreateTableOperation, foreignKeys As IEnumerable(Of AddForeignKeyOperation)) As String
            Dim key = operation.PrimaryKey.Columns
            ' A single identity key column is declared inline, since SQLite autoincrements only an
            ' INTEGER PRIMARY KEY column. Any other key, such as one over A and B, gets PRIMARY
            ' KEY ("A", "B") after the columns.
            Dim lines = operation.Columns.Select(Function(c) Column(c, key.Count = 1 AndAlso key(0) = c.Name AndAlso c.IsIdentity)).ToList
            If Not (key.Count = 1 AndAlso operation.Columns.First(Function(c) c.Name = key(0)).IsIdentity) Then
                lines.Add($"PRIMARY KEY ({Columns(key)})")
            End If
            For Each foreignKey In foreignKeys
                ' Dependent column "X" referencing dbo.Y ("ID") with cascade gives FOREIGN KEY
                ' ("X") REFERENCES "Y" ("ID") ON DELETE CASCADE.
                lines.Add($"FOREIGN KEY ({Columns(foreignKey.DependentColumns)}) REFERENCES ""{Name(foreignKey.PrincipalTable)}"" ({Columns(foreignKey.PrincipalColumns)}){If(foreignKey.CascadeDelete, " ON DELETE CASCADE", "")}")
            Next
            Return $"CREATE TABLE ""{Name(operation.Name)}"" ({String.Join(", ", lines)})"
        End Function

        Private Function Column(model As ColumnModel, Optional isIdentityKey As Boolean = False) As String
            If isIdentityKey Then Return $"""{model.Name}"" INTEGER PRIMARY KEY AUTOINCREMENT"
            ' An explicit store type wins; otherwise the primitive kind picks one of the names in
            ' StoreType.
            Dim text = $"""{model.Name}"" {If(model.StoreType, StoreType(model.Type))}"
            If model.IsNullable = False Then text &= " NOT NULL"
            If model.DefaultValue IsNot Nothing Then
                text &= " DEFAULT " & Literal(model.DefaultValue)
            ElseIf model.DefaultValueSql IsNot Nothing Then
                text &= " DEFAULT " & model.DefaultValueSql
            ElseIf model.IsNullable = False Then
                ' SQLite adds a NOT NULL column only with a default, as the rows it has need one.
                text &= " DEFAULT " & Literal(model.ClrDefaultValue)
            End If
            Return text
        End Function

        Private Shared Function StoreType(type As PrimitiveTypeKind) As String
            Select Case type
                ' SQLite gives each column an affinity from its declared type name: int and
                ' integer become INTEGER, float becomes REAL, nvarchar TEXT and blob BLOB, while
                ' bit, decimal and datetime become NUMERIC.
                Case PrimitiveTypeKind.Int32, PrimitiveTypeKind.Int16, PrimitiveTypeKind.Byte : Return "int"
                Case PrimitiveTypeKind.Int64 : Return "integer"
                Case PrimitiveTypeKind.Boolean : Return "bit"
                Case PrimitiveTypeKind.Double, PrimitiveTypeKind.Single : Return "float"
                Case PrimitiveTypeKind.Decimal : Return "decimal"
                Case PrimitiveTypeKind.DateTime : Return "datetime"
                Case PrimitiveTypeKind.Binary : Return "blob"
                Case Else : Return "nvarchar"
            End Select
        End Function

        Private Shared Function Literal(value As Object) As String
            Select Case True
                Case value Is Nothing, TypeOf value Is DBNull : Return "NULL"
                Case TypeOf value Is Boolean : Return If(CBool(value), "1", "0")
                ' Bytes 1 and 171 become X'01AB', SQLite's hex blob literal.
                Case TypeOf value Is Byte() : Return "X'" & BitConverter.ToString(DirectCast(value, Byte())).Replace("-", "") & "'"
                ' The F digits drop trailing zeros of the fraction, and a zero fraction drops the
                ' point as well.
                Case TypeOf value Is DateTime : Return "'" & DirectCast(value, DateTime).ToString("yyyy-MM-dd HH:mm:ss.FFFFFFF", CultureInfo.InvariantCulture) & "'"
                ' A quote is doubled, so it's becomes 'it''s'.
                Case TypeOf value Is String : Return "'" & value.ToString.Replace("'", "''") & "'"
                ' The invariant culture keeps 1.5 as 1.5 where a local culture could write 1,5.
                Case Else : Return Convert.ToString(value, CultureInfo.InvariantCulture)
            End Select
        End Function

        ''' <summary>
        ''' The migration history rows, written by the provider with their values in place.
        ''' </summary>
        Private Function History(commandTree As Core.Common.CommandTrees.DbModificationCommandTree) As String
            ' Resolved under the same invariant name that SQLiteConfiguration registers.
            Dim services = DirectCast(DbConfiguration.DependencyResolver.GetService(GetType(DbProviderServices), "System.Data.SQLite"), DbProviderServices)
            Using command = services.CreateCommandDefinition(commandTree).CreateCommand()
                Dim text = command.CommandText
                ' Longest names first, so if p1 and p10 both occur, p10 is not hit by p1 and left
                ' as p1's value followed by 0.
                For Each parameter In command.Parameters.Cast(Of Common.DbParameter).OrderByDescending(Function(c) c.ParameterName.Length)
                    text = text.Replace(parameter.ParameterName, Literal(parameter.Value))
                Next
                Return text
            End Using
        End Function

        Private Shared Function Name(table As String) As String
            ' "dbo.ViewParts" gives "ViewParts"; with no dot, IndexOf returns -1 and the whole
            ' name is kept.
            Return table.Substring(table.IndexOf("."c) + 1)
        End Function

        Private Shared Function Columns(names As IEnumerable(Of String)) As String
            Return String.Join(", ", names.Select(Function(c) $"""{c}"""))
        End Function
    End Class
End Namespace

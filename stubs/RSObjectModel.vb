' Stand-in for the recruitment host program's object model, RSObjectModel.Application, which the
' host hands its plug-in forms. The host can't be had here, so this holds only the members Form1
' calls, doing their work against MariaDB through MySqlConnector. The connection string comes from
' the OFFERS_DB environment variable and defaults to the database on this machine.

Namespace RSObjectModel

    Public Class Application
        Public Shared ReadOnly Property Factory As New ObjectFactory
        Public Shared ReadOnly Property ActiveDocument As New Document
        Public Shared ReadOnly Property CustomTables As New CustomTableList
        Public Shared ReadOnly Property DataService As New DataServices

        ''' <summary>User variables are allowed, so a script such as stubs/sample-data.sql runs through SQLNonQuery.</summary>
        Friend Shared ReadOnly Property ConnectionString As String = New MySqlConnectionStringBuilder(
            If(Environment.GetEnvironmentVariable("OFFERS_DB"), "Server=localhost;Database=offers;User ID=offers;Password=offers")) With {.AllowUserVariables = True}.ConnectionString

        ''' <summary>Fills a table named tableName from sql, with the server's schema and primary key.</summary>
        Friend Shared Function Query(sql As String, Optional tableName As String = "Table") As DataTable
            Dim table As New DataTable(tableName)
            Using adapter As New MySqlDataAdapter(sql, ConnectionString)
                adapter.MissingSchemaAction = MissingSchemaAction.AddWithKey
                adapter.Fill(table)
            End Using
            Return table
        End Function
    End Class

    Public Class ObjectFactory
        Public Function GetDataObject() As DataObject
            Return New DataObject
        End Function

        ''' <summary>The host's offer form: the shortlist's Offers rows of the active document, editable.</summary>
        Public Function GetOfferForm(shortlistId As String) As Form
            Dim offers As New DataView(Application.ActiveDocument.DataObject.GetDataSet().Tables("Offers"))
            offers.RowFilter = String.Format("ShortlistId = '{0}'", shortlistId.Replace("'", "''"))
            Dim grid As New DataGridView With {.Dock = DockStyle.Fill, .AllowUserToAddRows = False, .DataSource = offers}
            Dim form As New Form With {.Text = "Offer", .Width = 800, .Height = 250}
            form.Controls.Add(grid)
            AddHandler form.FormClosing, Sub()
                                             grid.EndEdit()
                                             form.BindingContext(offers).EndCurrentEdit()
                                         End Sub
            Return form
        End Function
    End Class

    ''' <summary>The host's data object: one data set holding the Offers and CandidatesList2 schemas, empty at first.</summary>
    Public Class DataObject
        Private ReadOnly data As New DataSet

        Public Sub New()
            For Each name In {"Offers", "CandidatesList2"}
                Using adapter As New MySqlDataAdapter("SELECT * FROM " & name, Application.ConnectionString)
                    adapter.FillSchema(data, SchemaType.Source, name)
                End Using
            Next
        End Sub

        Public Function GetDataSet() As DataSet
            Return data
        End Function
    End Class

    Public Class Document
        Public Property DataObject As DataObject
    End Class

    Public Class CustomTableList
        Public Function Tables(name As String) As DataTable
            Return Application.Query("SELECT * FROM " & name, name)
        End Function
    End Class

    Public Class DataServices
        Public ReadOnly Property DataServer As New DataServer
        Public ReadOnly Property Datasave As New Datasave
    End Class

    Public Class DataServer
        Public Function SQLQuery(sql As String) As DataTable
            Return Application.Query(sql)
        End Function

        Public Function SelectFromTable(tableName As String, filter As String) As DataTable
            Return Application.Query("SELECT * FROM " & tableName & " WHERE " & filter, tableName)
        End Function
    End Class

    Public Class Datasave
        Public Sub SQLNonQuery(sql As String)
            Using connection As New MySqlConnection(Application.ConnectionString), command As New MySqlCommand(sql, connection)
                connection.Open()
                command.ExecuteNonQuery()
            End Using
        End Sub

        ''' <summary>Writes each table's added, changed and deleted rows back to the server.</summary>
        Public Sub SaveData(changes As DataSet)
            For Each table As DataTable In changes.Tables
                Using adapter As New MySqlDataAdapter("SELECT * FROM " & table.TableName, Application.ConnectionString), builder As New MySqlCommandBuilder(adapter)
                    adapter.Update(table)
                End Using
            Next
        End Sub
    End Class

End Namespace

' Stand-in for the Access database engine: the database file named by the connection string's
' Data Source keeps its tables as a DataSet written in XML with its schema, its plainest form.
Public Class AccessConnection
    Public ReadOnly DataSource As String

    Public Sub New(connectionString As String)
        Dim builder As New Common.DbConnectionStringBuilder With {.ConnectionString = connectionString}
        DataSource = CStr(builder("Data Source"))
    End Sub

    Private Function Load() As DataSet
        Dim db As New DataSet
        db.ReadXml(DataSource, XmlReadMode.ReadSchema)
        Return db
    End Function

    ''' <summary>Fills the table with the rows of the table of the same name; returns their count.</summary>
    Public Function Fill(table As DataTable) As Integer
        table.Clear()
        Dim stored As DataTable = Load().Tables(table.TableName)
        For Each row As DataRow In stored.Rows
            table.Rows.Add(CopyOf(row, table))
        Next
        table.AcceptChanges()
        Return table.Rows.Count
    End Function

    ''' <summary>Writes the table's current rows in place of the stored ones; returns the rows changed.</summary>
    Public Function Update(table As DataTable) As Integer
        Dim changes As DataTable = table.GetChanges()
        If changes Is Nothing Then Return 0
        Dim db As DataSet = Load()
        Dim stored As DataTable = db.Tables(table.TableName)
        stored.Rows.Clear()
        For Each row As DataRow In table.Rows
            If row.RowState = DataRowState.Deleted Then Continue For
            stored.Rows.Add(CopyOf(row, stored))
        Next
        db.WriteXml(DataSource, XmlWriteMode.WriteSchema)
        table.AcceptChanges()
        Return changes.Rows.Count
    End Function

    ''' <summary>A new row of the table holding the row's values in the columns both tables have.</summary>
    Private Shared Function CopyOf(row As DataRow, into As DataTable) As DataRow
        Dim copy As DataRow = into.NewRow()
        For Each column As DataColumn In into.Columns
            If row.Table.Columns.Contains(column.ColumnName) Then copy(column.ColumnName) = row(column.ColumnName)
        Next
        Return copy
    End Function
End Class

''' <summary>
''' The typed data set of Conf.accdb: table Users, one row a user with Nombre and Contraseña.
''' </summary>
<System.ComponentModel.DesignerCategory("code")>
Partial Public Class ConfDataSet
    Inherits DataSet

    ''' <summary>
    ''' Set only in the constructor, so the Users table stays the same object for the data set's
    ''' whole life.
    ''' </summary>
    Public ReadOnly Property Users As UsersDataTable

    Public Sub New()
        DataSetName = "ConfDataSet"
        ' The table is added to Tables so the data set owns it; the adapter's Fill and Update work
        ' on this same instance.
        Users = New UsersDataTable()
        Tables.Add(Users)
    End Sub

    Public Class UsersDataTable
        Inherits TypedTableBase(Of UsersRow)

        Public Sub New()
            TableName = "Users"
            ' These column names are the keys the UsersRow properties index by, including the ñ in
            ' Contraseña, so a rename must change both places.
            Columns.Add("Nombre", GetType(String))
            Columns.Add("Contraseña", GetType(String))
        End Sub

        ''' <summary>
        ''' Returning UsersRow here and its type from GetRowType makes every row the table creates a
        ''' typed UsersRow.
        ''' </summary>
        Protected Overrides Function NewRowFromBuilder(builder As DataRowBuilder) As DataRow
            Return New UsersRow(builder)
        End Function

        Protected Overrides Function GetRowType() As Type
            Return GetType(UsersRow)
        End Function
    End Class

    Public Class UsersRow
        Inherits DataRow

        Friend Sub New(builder As DataRowBuilder)
            MyBase.New(builder)
        End Sub

        Public Property Nombre As String
            Get
                ' CStr throws when the cell holds DBNull, so an empty Nombre or Contraseña cell
                ' fails on read.
                Return CStr(Me("Nombre"))
            End Get
            Set(value As String)
                Me("Nombre") = value
            End Set
        End Property

        Public Property Contraseña As String
            Get
                Return CStr(Me("Contraseña"))
            End Get
            Set(value As String)
                Me("Contraseña") = value
            End Set
        End Property
    End Class
End Class

Namespace ConfDataSetTableAdapters
    ''' <summary>Reads and writes the Users table of Conf.accdb (My.Settings.ConfConnectionString1).</summary>
    Public Class UsersTableAdapter
        Private ReadOnly Connection As New AccessDb.AccessConnection(My.Settings.ConfConnectionString1)

        ''' <summary>
        ''' Fill and Update hand the table to the connection built from the settings string and
        ''' return whatever integer it gives back.
        ''' </summary>
        Public Function Fill(table As ConfDataSet.UsersDataTable) As Integer
            Return Connection.Fill(table)
        End Function

        Public Function Update(table As ConfDataSet.UsersDataTable) As Integer
            Return Connection.Update(table)
        End Function
    End Class
End Namespace

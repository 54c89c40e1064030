' The table adapters of DataSet1, the licence workbook. The workbook's Excel driver can't be had
' here, so they talk ODBC to the data source AppliDEXT, which stubs/odbc.ini defines.
Namespace DataSet1TableAdapters

    Public MustInherit Class TableAdapterBase
        Inherits System.ComponentModel.Component

        Protected Const ConnectionString As String = "DSN=AppliDEXT"

        Public Property ClearBeforeFill As Boolean

        ' Runs one statement with its ? parameters in order and returns the rows affected.
        Protected Shared Function Execute(sql As String, ParamArray values() As Object) As Integer
            Using connection As New OdbcConnection(ConnectionString), command As New OdbcCommand(sql, connection)
                For Each value In values
                    command.Parameters.AddWithValue("?", value)
                Next
                connection.Open()
                Return command.ExecuteNonQuery()
            End Using
        End Function
    End Class

    Public Class LoginTableAdapter
        Inherits TableAdapterBase

        ' Free seats (Statut False) first: Form1 only uses row 0.
        Public Function GETDATAtrielicence() As DataTable
            Dim table As New DataTable("Licence")
            Using adapter As New OdbcDataAdapter("SELECT ID, Poste, NomUser, Mdp, Statut FROM Licence ORDER BY Statut, ID", ConnectionString)
                adapter.Fill(table)
            End Using
            Return table
        End Function

        Public Function UPDATEStatut(Statut As Boolean, ID As Integer, Original_ID As Integer) As Integer
            Return Execute("UPDATE Licence SET Statut = ?, ID = ? WHERE ID = ?", Statut, ID, Original_ID)
        End Function
    End Class

    Public Class ConnexionsTableAdapter
        Inherits TableAdapterBase

        Public Function InsertConnexion([Date] As String, Heure As String, Utilisateur As String, Type As String, ID As Integer, Poste As String) As Integer
            Return Execute("INSERT INTO Connexions (Date, Heure, Utilisateur, Type, ID, Poste) VALUES (?, ?, ?, ?, ?, ?)", [Date], Heure, Utilisateur, Type, ID, Poste)
        End Function
    End Class

    Public Class SessionsTableAdapter
        Inherits TableAdapterBase

        ' Deconnexion is True when the session ended by timeout.
        Public Function InsertSession([Date] As String, Heure As String, Duree As String, Utilisateur As String, ID As Integer, Deconnexion As Boolean) As Integer
            Return Execute("INSERT INTO Sessions (Date, Heure, Duree, Utilisateur, ID, Deconnexion) VALUES (?, ?, ?, ?, ?, ?)", [Date], Heure, Duree, Utilisateur, ID, Deconnexion)
        End Function
    End Class

End Namespace

Imports System.Configuration
Imports Npgsql

''' <summary>
''' Data access for the BLL classes: runs a query on the site's PostgreSQL database, named by the
''' ConnectionString setting in web.config, with every value bound as a parameter.
''' </summary>
Public Class ClassDbFunctions

    ''' <summary>
    ''' Runs sSql with the parameters given as name, value pairs and returns its rows.
    ''' </summary>
    Public Function GetDataTable(ByVal sSql As String, ByVal ParamArray NamesAndValues() As Object) As DataTable
        Dim dt As New DataTable
        Using objCon As New NpgsqlConnection(ConfigurationManager.ConnectionStrings("ConnectionString").ConnectionString)
            Using objCmd As New NpgsqlCommand(sSql, objCon)
                For i As Integer = 0 To NamesAndValues.Length - 1 Step 2
                    objCmd.Parameters.AddWithValue(CStr(NamesAndValues(i)), If(NamesAndValues(i + 1), DBNull.Value))
                Next
                Using objAdapter As New NpgsqlDataAdapter(objCmd)
                    objAdapter.Fill(dt)
                End Using
            End Using
        End Using
        Return dt
    End Function
End Class

Imports System.Configuration
Imports System.IO
Imports System.Web.Hosting
Imports Npgsql

Namespace Cylaza.Mediware.CAS.Core

    ' Conditions joined into a WHERE clause whose values travel as parameters @p0, @p1, ...
    Public Class Criteria
        Public Where As String = ""
        Public ReadOnly Values As New List(Of Object)

        Public Sub Add(field As String, op As String, value As Object, conjunction As String)
            Where &= " " & conjunction & " " & field & " " & op & " @p" & Values.Count
            Values.Add(value)
        End Sub
    End Class

    Public Class GenFunction
        Public Sub AddToLogFile(message As String, ex As Exception, moduleName As String, userName As String)
            File.AppendAllText(HostingEnvironment.MapPath("~/App_Data/error.log"), Now & " " & message & " " & moduleName & " " & userName & vbLf & ex.ToString() & vbLf)
        End Sub
    End Class

    Friend Module Database
        ' Runs sql on the CAS database with values as @p0, @p1, ... and returns the rows it gives.
        Function Query(sql As String, ParamArray values() As Object) As DataTable
            Using conn As New NpgsqlConnection(ConfigurationManager.ConnectionStrings("CAS").ConnectionString), cmd As New NpgsqlCommand(sql, conn)
                For i = 0 To values.Length - 1
                    cmd.Parameters.AddWithValue("p" & i, values(i))
                Next
                conn.Open()
                Dim table As New DataTable
                table.Load(cmd.ExecuteReader())
                Return table
            End Using
        End Function
    End Module

End Namespace

Imports System.Text.RegularExpressions
Imports MySql.Data.MySqlClient

''' <summary>
''' Database access for the forms, on MariaDB through MySql.Data. Each call opens its own pooled
''' connection. Values in new SQL go in as @p0, @p1, ... in the order they are passed.
''' </summary>
Public Module DBFunctions
    ' Server type and connection string, set by the main program. Only MariaDB is served here.
    Public dsnCompType As String = ""
    Public dsnCompStr As String = ""

    ''' <summary>Rows of a query; on an error the message is shown and the table is empty.</summary>
    Public Function getdata(ByVal sType As String, ByVal sConn As String, ByVal sSql As String, ByVal ParamArray values() As Object) As DataTable
        Dim dt As New DataTable()
        Try
            Using cn As New MySqlConnection(sConn), cmd As MySqlCommand = NewCommand(cn, sSql, values)
                cn.Open()
                Using da As New MySqlDataAdapter(cmd)
                    da.Fill(dt)
                End Using
            End Using
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.OkOnly, "Database")
        End Try
        Return dt
    End Function

    ''' <summary>Runs one or more ;-separated statements; returns "" or the error message.</summary>
    Public Function exec_sql(ByVal sType As String, ByVal sConn As String, ByVal sSql As String, ByVal ParamArray values() As Object) As String
        Try
            Using cn As New MySqlConnection(sConn), cmd As MySqlCommand = NewCommand(cn, sSql, values)
                cn.Open()
                cmd.ExecuteNonQuery()
            End Using
            Return ""
        Catch ex As Exception
            Return ex.Message
        End Try
    End Function

    ''' <summary>The first column of the first row as text; "" when there is none.</summary>
    Public Function getitem(ByVal sType As String, ByVal sConn As String, ByVal sSql As String, ByVal ParamArray values() As Object) As String
        Dim dt As DataTable = getdata(sType, sConn, sSql, values)
        If dt.Rows.Count <= 0 OrElse IsDBNull(dt.Rows(0)(0)) Then Return ""
        Return dt.Rows(0)(0).ToString()
    End Function

    ''' <summary>Whether any row of the table matches the condition.</summary>
    Public Function check_tranexist(ByVal sType As String, ByVal sConn As String, ByVal sTable As String, ByVal sWhere As String) As Boolean
        Return Val(getitem(sType, sConn, "select count(*) from " & sTable & " where " & sWhere)) > 0
    End Function

    Private Function NewCommand(ByVal cn As MySqlConnection, ByVal sSql As String, ByVal values() As Object) As MySqlCommand
        Dim cmd As New MySqlCommand(ToMariaDB(sSql), cn)
        For i As Integer = 0 To values.Length - 1
            cmd.Parameters.AddWithValue("@p" & i, values(i))
        Next
        Return cmd
    End Function

    ''' <summary>
    ''' The given SQL is written for SQL Server. Outside quoted text, "isnull(" becomes "ifnull(",
    ''' and "select top N" becomes "select" with " limit N" at the end of that statement.
    ''' </summary>
    Private Function ToMariaDB(ByVal sSql As String) As String
        ' Quoted text lands at the odd indexes and stays as it is.
        Dim parts() As String = Regex.Split(sSql, "('(?:[^'\\]|\\.|'')*')")
        Dim sLimit As String = ""
        For i As Integer = 0 To parts.Length - 1 Step 2
            parts(i) = Regex.Replace(parts(i), "\bisnull\s*\(", "ifnull(", RegexOptions.IgnoreCase)
            parts(i) = Regex.Replace(parts(i), ";|\bselect\s+top\s+(\d+)\s+",
                Function(m As Match) As String
                    Dim sRepl As String = "select "
                    If m.Value = ";" Then
                        sRepl = IIf(sLimit = "", ";", " limit " & sLimit & ";")
                    End If
                    sLimit = m.Groups(1).Value
                    Return sRepl
                End Function, RegexOptions.IgnoreCase)
        Next
        Dim sOut As String = String.Join("", parts)
        If sLimit <> "" Then sOut = sOut.TrimEnd() & " limit " & sLimit
        Return sOut
    End Function
End Module

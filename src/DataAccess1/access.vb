' Wraps one shared SqlConnection, SqlCommand and SqlDataAdapter in a helper that runs ad-hoc SQL
' text against a SQL Server instance, selecting the database for each call through the connection
' string. The constructor loads the server name and password once from files in the application
' folder. Every public method then follows the same order: set the connection string, open, run,
' close. Errors are usually caught and shown in a message box, and a failure value is returned.
' Restore, backup and multi-statement transaction helpers are built on the same command methods.
Imports System.Data
Imports System.Data.SqlClient
Namespace DataAccess1
Public Class access
    ''' <summary>
    ''' Every method reuses this one connection, so it must be closed before the next call assigns a
    ''' new ConnectionString. ADO.NET refuses that change while the connection is open.
    ''' </summary>
    Dim conec As New SqlConnection
    Dim com As New SqlCommand
    Dim dataadap As New SqlDataAdapter
    Dim tab As DataTable

    Public Sub New()
        ' The adapter's SelectCommand is this same command object, so Fill always runs whatever
        ' CommandText was set just before it.
        com.Connection = conec
        dataadap.SelectCommand = com
        ' The server name is read only while it is still empty. OpenOrCreate makes an empty
        ' data.dat if the file is missing, and ReadLine then yields Nothing, which VB treats as
        ' equal to "".
        If servername = "" Then
            Dim fs01 As New IO.FileStream(Application.StartupPath & "\data.dat", IO.FileMode.OpenOrCreate)
            Dim sr01 As New System.IO.StreamReader(fs01)
            sr01.BaseStream.Seek(0, IO.SeekOrigin.Begin)
            servername = sr01.ReadLine()
            sr01.Close()
            fs01.Close()
        End If
        ' Without a server name, the constructor skips the password lookup and leaves it empty.
        If servername = "" Then Return
        If sapass = "" Then
            Dim fs As New IO.FileStream(Application.StartupPath & "\pass.dat", IO.FileMode.OpenOrCreate)
            Dim sr As New System.IO.StreamReader(fs)
            sr.BaseStream.Seek(0, IO.SeekOrigin.Begin)
            sapass = sr.ReadLine()
            ' A missing or blank first line of pass.dat falls back to a built-in password, so
            ' sapass is never left empty after this block.
            If sapass = Nothing Then sapass = "1234"
            If sapass = "" Then sapass = "1234"
            sr.Close()
            fs.Close()
        End If
    End Sub
    Protected Sub connect()
        conec.ConnectionString = "Data Source=" & servername & ";Initial Catalog=harasy;User ID=sa;Password=" & sapass & " ;Connection Timeout=600"
        conec.Open()
    End Sub
    Protected Sub connect_master()
        conec.ConnectionString = "Data Source=" & servername & ";User ID=sa;Password=" & sapass & " ;Connection Timeout=600"
        conec.Open()
    End Sub
    Protected Sub disconect()
        conec.Close()
    End Sub

    ''' <summary>
    ''' Queries the harasy database. The table is assigned before the Try, so on a query error the
    ''' caller still gets a DataTable object (possibly empty) instead of Nothing. Open sits outside
    ''' the Try, so connection failures are thrown to the caller rather than shown.
    ''' </summary>
    Public Function filldatatable(ByVal strsql As String) As DataTable

        conec.ConnectionString = "Data Source=" & servername & ";Initial Catalog=harasy;User ID=sa;Password=" & sapass & " ;Connection Timeout=600"
        conec.Open()
        tab = New DataTable
        filldatatable = tab
        Try
            ' The command gets 600 seconds to run, separate from the connection timeout in the
            ' string above.
            com.CommandTimeout = 600
            com.CommandText = strsql
            dataadap.Fill(tab)
            filldatatable = tab

        Catch ex As Exception
            MsgBox(" دریافت اطلاعات با مشکل مواجه شد مجدد امتحان نمایید" & vbCrLf & ex.Message)
        End Try
        disconect()
    End Function
    ''' <summary>
    ''' Runs a non-query on harasy. It returns False and shows the exception text when execution
    ''' fails.
    ''' </summary>
    Public Function dastorbank(ByVal strsql As String) As Boolean
        Dim b As Boolean = True
        conec.ConnectionString = "Data Source=" & servername & ";Initial Catalog=harasy;User ID=sa;Password=" & sapass & " ;Connection Timeout=120"

        conec.Open()

        Try
            com.CommandTimeout = 600
            com.CommandText = strsql
            com.ExecuteNonQuery()

        Catch ex As Exception
            MsgBox("سیستم با مشکل مواجه شد لطفا مجدد تلاش کنید" & vbCrLf & ex.Message)

            b = False
        End Try
        disconect()
        Return b
    End Function
    ''' <summary>
    ''' Same as dastorbank, but execution errors are swallowed silently and only reported through
    ''' the False result.
    ''' </summary>
    Public Function dastorbank_no_err(ByVal strsql As String) As Boolean
        Dim b As Boolean = True
        conec.ConnectionString = "Data Source=" & servername & ";Initial Catalog=harasy;User ID=sa;Password=" & sapass & " ;Connection Timeout=120"

        conec.Open()

        Try
            com.CommandTimeout = 600
            com.CommandText = strsql
            com.ExecuteNonQuery()

        Catch ex As Exception

            b = False
        End Try
        disconect()
        Return b
    End Function
    ''' <summary>
    ''' Behaves the same as dastorbank: it shows a message box and returns False on an execution
    ''' error.
    ''' </summary>
    Public Function dastorbank_with_error(ByVal strsql As String) As Boolean
        Dim b As Boolean = True
        conec.ConnectionString = "Data Source=" & servername & ";Initial Catalog=harasy;User ID=sa;Password=" & sapass & " ;Connection Timeout=120"

        conec.Open()

        Try
            com.CommandTimeout = 600
            com.CommandText = strsql
            com.ExecuteNonQuery()

        Catch ex As Exception
            MsgBox("سیستم با مشکل مواجه شد لطفا مجدد تلاش کنید" & vbCrLf & ex.Message)

            b = False
        End Try
        disconect()
        Return b
    End Function
    ''' <summary>
    ''' Same pattern as filldatatable, but runs against the master database.
    ''' </summary>
    Public Function filldatatable_master(ByVal strsql As String) As DataTable

        conec.ConnectionString = "Data Source=" & servername & ";Initial Catalog=master;User ID=sa;Password=" & sapass & " ;Connection Timeout=120"
        conec.Open()
        tab = New DataTable
        filldatatable_master = tab
        Try
            com.CommandTimeout = 600
            com.CommandText = strsql
            dataadap.Fill(tab)
            filldatatable_master = tab

        Catch ex As Exception
            MsgBox(" دریافت اطلاعات با مشکل مواجه شد مجدد امتحان نمایید" & vbCrLf & ex.Message)
        End Try
        disconect()
    End Function
    Public Function filldatatable_sal(ByVal strsql As String) As DataTable

        conec.ConnectionString = "Data Source=" & servername & ";Initial Catalog=sal;User ID=sa;Password=" & sapass & " ;Connection Timeout=120"
        conec.Open()
        tab = New DataTable
        filldatatable_sal = tab
        Try
            com.CommandTimeout = 600
            com.CommandText = strsql
            dataadap.Fill(tab)
            filldatatable_sal = tab

        Catch ex As Exception
            MsgBox(" دریافت اطلاعات با مشکل مواجه شد مجدد امتحان نمایید" & vbCrLf & ex.Message)
        End Try
        disconect()
    End Function
    ''' <summary>
    ''' The name is escaped two ways: doubled quotes for use inside string literals, and doubled
    ''' closing brackets for use as a bracketed identifier. The backup path gets the same quote
    ''' escaping.
    ''' </summary>
    Public Function restor(ByVal adres As String, ByVal namebank As String) As Boolean
        Dim nameSql As String = Replace(namebank, "'", "''")
        Dim nameId As String = "[" & Replace(namebank, "]", "]]") & "]"
        Dim adresSql As String = Replace(adres, "'", "''")

        ' The existing database's primary file path is read here, and the restore puts the data
        ' file back at that path.
        Dim tb As DataTable = filldatatable_master("SELECT name,filename FROM master.dbo.sysdatabases where name='" & nameSql & "'")
        If tb.Rows.Count = 0 Then
            MsgBox("مشکل در بارگزاري با پشتيبان تماس بگيريد")
            End
        End If
        ' Single-user mode with immediate rollback disconnects other sessions so that RESTORE can
        ' replace the database.
        dastor_master("ALTER DATABASE " & nameId & " SET SINGLE_USER WITH ROLLBACK IMMEDIATE")
        Dim file As String = tb.Rows(0)("filename").ToString
        Dim dir As String = IO.Path.GetDirectoryName(file)
        ' The log file goes beside the data file, named after the unescaped namebank. For example,
        ' C:\Data\x.mdf with name x gives C:\Data\x_log.log.
        dir = dir & "\" & namebank & "_log.log"
        Dim fileSql As String = Replace(file, "'", "''")
        Dim dirSql As String = Replace(dir, "'", "''")
        Dim a As Boolean
        ' The logical file names inside the backup are unknown, so the code tries several pairs in
        ' turn. For namebank harasy1 it tries harasy1_data, harasy11_data, harasy12_data,
        ' sal_data, then harasy_data. Each failed attempt shows its own message box through
        ' dastor_master.
        a = dastor_master("RESTORE DATABASE " & nameId & " From disk='" & adresSql & "' with Move '" & nameSql & "_data' TO " & vbCrLf & "'" & fileSql & "',Move '" & nameSql & "_log' TO '" & dirSql & "', REPLACE")

        If a = False Then
            a = dastor_master("RESTORE DATABASE " & nameId & " From disk='" & adresSql & "' with Move '" & nameSql & "1_data' " & vbCrLf & "TO '" & fileSql & "',Move '" & nameSql & "1_log' TO '" & dirSql & "', REPLACE")
        End If
        If a = False Then
            a = dastor_master("RESTORE DATABASE " & nameId & " From disk='" & adresSql & "' with Move '" & nameSql & "2_data' " & vbCrLf & "TO '" & fileSql & "',Move '" & nameSql & "2_log' TO '" & dirSql & "', REPLACE")
        End If
        If a = False Then
            a = dastor_master("RESTORE DATABASE " & nameId & " From disk='" & adresSql & "' with Move 'sal_data' TO '" & fileSql & "'," & vbCrLf & "Move 'sal_log' TO '" & dirSql & "', REPLACE")
        End If
        If a = False And namebank = "harasy1" Then
            a = dastor_master("RESTORE DATABASE " & nameId & " From disk='" & adresSql & "' with Move 'harasy_data' TO '" & fileSql & "'," & vbCrLf & "Move 'harasy_log' TO '" & dirSql & "', REPLACE")
        End If
        ' This runs only when every attempt failed. It puts the database back into multi-user mode
        ' before reporting the failure.
        If a = False Then
            dastor_master("ALTER DATABASE " & nameId & " SET MULTI_USER WITH ROLLBACK IMMEDIATE")
            MsgBox("مشکل در بارگزای با پشتیبان تماس بگیرید")
        End If
        Return a


    End Function
    Public Function backup(ByVal masir As String) As Boolean
        ' The BACKUP statement names harasy2 explicitly, so it works even though dastorbank
        ' connects with the harasy catalog.
        Return dastorbank("backup DATABASE harasy2 TO DISK = '" & Replace(masir, "'", "''") & "'")
    End Function
    Public Function dastor_master(ByVal strsql As String) As Boolean
        Dim b As Boolean = True
        conec.ConnectionString = "Data Source=" & servername & ";Initial Catalog=master;User ID=sa;Password=" & sapass & " ;Connection Timeout=120"
        conec.Open()

        Try
            com.CommandTimeout = 600
            com.CommandText = strsql
            com.ExecuteNonQuery()

        Catch ex As Exception
            MsgBox("سیستم با مشکل مواجه شد لطفا مجدد تلاش کنید" & vbCrLf & ex.Message)

            b = False
        End Try
        disconect()
        Return b
    End Function
    ''' <summary>
    ''' Checks that the server and credentials work by opening and closing a master connection. It
    ''' returns True, or throws, because Open is not wrapped in a Try.
    ''' </summary>
    Public Function conect_master() As Boolean

        conec.ConnectionString = "Server=" & servername & ";Initial Catalog=master;User ID=sa;Password=" & sapass & " ;Connection Timeout=120"
        conec.Open()
        disconect()
        Return True
    End Function
    ''' <summary>
    ''' Silent master-database variant: execution errors only turn the result to False.
    ''' </summary>
    Public Function dastor_masternoerror(ByVal strsql As String) As Boolean

        conec.ConnectionString = "Data Source=" & servername & ";Initial Catalog=master;User ID=sa;Password=" & sapass & " ;Connection Timeout=120"
        conec.Open()
        dastor_masternoerror = True
        Try
            com.CommandTimeout = 600
            com.CommandText = strsql
            com.ExecuteNonQuery()
        Catch ex As Exception
            dastor_masternoerror = False
        End Try
        disconect()

    End Function
    Public Function transactionprocces(ByVal strsql() As String, ByVal no As Int16) As Integer
        Dim tbstr As String = "DECLARE @te bigint" & vbCrLf
        For i = 0 To strsql.Length - 1
            If IsNothing(strsql(i)) Then
                Exit For
            End If
            tbstr = tbstr & strsql(i) & vbCrLf
        Next
        tbstr = tbstr & "select @te"
        transactionprocces = -1
        ' With no = 0 the batch runs on harasy. Otherwise it runs with no Initial Catalog, which
        ' means the login's default database.
        If no = 0 Then
            connect()
        Else
            connect_master()
        End If
        Try

            com.Transaction = conec.BeginTransaction()
            com.CommandTimeout = 600
            com.CommandText = tbstr

            ' If @te is never set, ExecuteScalar returns DBNull, whose text is "", and Val("")
            ' gives 0. A bigint above the Int32 range, such as 3000000000, makes CInt overflow,
            ' and the catch then returns -1 and rolls back.
            transactionprocces = CInt(Val(com.ExecuteScalar.ToString))
            com.Transaction.Commit()
        Catch ex As Exception
            MsgBox("سیستم با مشکل مواجه شد لطفا مجدد تلاش کنید" & vbCrLf & ex.Message)

            transactionprocces = -1
            ' Rollback is wrapped because it can itself throw, for example when the connection has
            ' already broken, and that must not hide the -1 result.
            Try
                com.Transaction.Rollback()
            Catch ex1 As Exception
            End Try
        End Try
        disconect()
    End Function
    ''' <summary>
    ''' Same pattern as filldatatable, against harasy2.
    ''' </summary>
    Public Function filldatatable_harasy2(ByVal strsql As String) As DataTable

        conec.ConnectionString = "Data Source=" & servername & ";Initial Catalog=harasy2;User ID=sa;Password=" & sapass & " ;Connection Timeout=120"
        conec.Open()
        tab = New DataTable
        filldatatable_harasy2 = tab
        Try
            com.CommandTimeout = 600
            com.CommandText = strsql
            dataadap.Fill(tab)
            filldatatable_harasy2 = tab

        Catch ex As Exception
            MsgBox(" دریافت اطلاعات با مشکل مواجه شد مجدد امتحان نمایید" & vbCrLf & ex.Message)
        End Try
        disconect()
    End Function
    ''' <summary>
    ''' Same pattern as filldatatable, against harasy1.
    ''' </summary>
    Public Function filldatatable_harasy1(ByVal strsql As String) As DataTable

        conec.ConnectionString = "Data Source=" & servername & ";Initial Catalog=harasy1;User ID=sa;Password=" & sapass & " ;Connection Timeout=120"
        conec.Open()
        tab = New DataTable
        filldatatable_harasy1 = tab
        Try
            com.CommandTimeout = 600
            com.CommandText = strsql
            dataadap.Fill(tab)
            filldatatable_harasy1 = tab

        Catch ex As Exception
            MsgBox(" دریافت اطلاعات با مشکل مواجه شد مجدد امتحان نمایید" & vbCrLf & ex.Message)
        End Try
        disconect()
    End Function
    Public Function transactionprocces_harasy2(ByVal strsql() As String) As Integer
        Dim tbstr As String = "DECLARE @te bigint" & vbCrLf
        For i = 0 To strsql.Length - 1
            If IsNothing(strsql(i)) Then
                Exit For
            End If
            tbstr = tbstr & strsql(i) & vbCrLf
        Next
        tbstr = tbstr & "select @te"
        transactionprocces_harasy2 = -1
        conec.ConnectionString = "Data Source=" & servername & ";Initial Catalog=harasy2;User ID=sa;Password=" & sapass & " ;Connection Timeout=120"
        conec.Open()
        Try

            com.Transaction = conec.BeginTransaction()
            com.CommandTimeout = 600
            com.CommandText = tbstr

            transactionprocces_harasy2 = CInt(Val(com.ExecuteScalar.ToString))
            com.Transaction.Commit()
        Catch ex As Exception
            MsgBox("سیستم با مشکل مواجه شد لطفا مجدد تلاش کنید" & vbCrLf & ex.Message)

            transactionprocces_harasy2 = -1
            Try
                com.Transaction.Rollback()
            Catch ex1 As Exception
            End Try
        End Try
        disconect()
    End Function

End Class
End Namespace

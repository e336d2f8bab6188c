Imports System.IO

''' <summary>The jobs of the program, one test each, through date_up and DataAccess1.access.</summary>
Public Class JobTests
    Implements IClassFixture(Of StandIn)
    ReadOnly stand As StandIn
    ReadOnly a As DataAccess1.access

    Public Sub New(stand As StandIn)
        Me.stand = stand
        a = New DataAccess1.access
    End Sub

    <Fact>
    Public Sub StartOpensWindowAndReadsSettingsInItsFolder()
        Dim dir = Path.Combine(stand.Folder, "program")
        Directory.CreateDirectory(dir)
        File.Copy(GetType(date_up).Assembly.Location, Path.Combine(dir, "creat.exe"))
        File.WriteAllText(Path.Combine(dir, "data.dat"), servername)
        Using program = Process.Start(New ProcessStartInfo("mono", Path.Combine(dir, "creat.exe")) With {.UseShellExecute = False})
            Dim until = Now.AddSeconds(30)
            While Not File.Exists(Path.Combine(dir, "pass.dat")) AndAlso Now < until
                Threading.Thread.Sleep(100)
            End While
            Threading.Thread.Sleep(1000)
            Assert.True(File.Exists(Path.Combine(dir, "pass.dat")))
            Assert.False(program.HasExited)
            program.Kill()
        End Using
    End Sub

    <Fact>
    Public Sub ViewListsRecordsInRange()
        a.dastorbank("insert into daro values (1, 'aspirin'); insert into daro values (2, 'novafen')")
        a.dastorbank("insert into sabeghe values (1, 500, '1403/01/15'); insert into sabeghe values (2, 700, '1403/02/10'); insert into sabeghe values (1, 900, '1403/06/01')")
        Using form As New date_up
            form.Show()
            form.Controls("MaskedTextBox1").Text = "1403/01/01"
            form.Controls("MaskedTextBox2").Text = "1403/03/01"
            CType(form.Controls("bu_viwe"), Button).PerformClick()
            Dim grid = CType(form.Controls("griddrug"), DataGridView)
            Assert.Equal(2, grid.Rows.Count)
            Assert.Equal({"1", "aspirin-1", "500", "1403/01/15"}, grid.Rows(0).Cells.Cast(Of DataGridViewCell).Select(Function(c) c.Value.ToString()))
            Assert.Equal({"2", "novafen-2", "700", "1403/02/10"}, grid.Rows(1).Cells.Cast(Of DataGridViewCell).Select(Function(c) c.Value.ToString()))
        End Using
    End Sub

    <Fact>
    Public Sub FilldatatableGivesRowsAMessageOrThrows()
        a.dastorbank("insert into daro values (30, 'c')")
        Assert.Equal("c", a.filldatatable("select name from daro where id = 30").Rows(0)("name"))
        Dim table As DataTable = Nothing
        Assert.Equal(1, StandIn.Boxes(Sub() table = a.filldatatable("select * from nothere")))
        Assert.Equal(0, table.Rows.Count)
        sapass = "wrong"
        Try
            Assert.Throws(Of SqlClient.SqlException)(Function() New DataAccess1.access().filldatatable("select 1"))
        Finally
            sapass = "1234"
        End Try
    End Sub

    <Fact>
    Public Sub StatementsOnHarasyGiveTrueOrFalse()
        Assert.True(a.dastorbank("insert into daro values (40, 'd')"))
        Assert.Equal(1, a.filldatatable("select * from daro where id = 40").Rows.Count)
        Assert.Equal(1, StandIn.Boxes(Sub() Assert.False(a.dastorbank("insert into nothere values (1)"))))
        Assert.Equal(1, StandIn.Boxes(Sub() Assert.False(a.dastorbank_with_error("insert into nothere values (1)"))))
        Assert.Equal(0, StandIn.Boxes(Sub() Assert.False(a.dastorbank_no_err("insert into nothere values (1)"))))
    End Sub

    <Fact>
    Public Sub OtherDatabasesGiveTheirRows()
        Assert.Equal("master_data", a.filldatatable_master("select name from sysfiles").Rows(0)("name"))
        Assert.Equal("sal_data", a.filldatatable_sal("select name from sysfiles").Rows(0)("name"))
        Assert.Equal("harasy2_data", a.filldatatable_harasy2("select name from sysfiles").Rows(0)("name"))
    End Sub

    <Fact>
    Public Sub StatementsOnMasterRun()
        a.conect_master()
        Assert.True(a.dastor_master("CREATE DATABASE made"))
        a.dastor_masternoerror("CREATE DATABASE made2")
        Assert.Equal(2, a.filldatatable_master("SELECT name FROM master.dbo.sysdatabases where name like 'made%'").Rows.Count)
        Assert.Equal(1, StandIn.Boxes(Sub() Assert.False(a.dastor_master("CREATE DATABASE made"))))
        Assert.Equal(0, StandIn.Boxes(Sub() a.dastor_masternoerror("CREATE DATABASE made")))
    End Sub

    <Fact>
    Public Sub RestoreBringsBackTheBackup()
        Dim file = Path.Combine(stand.Folder, "harasy2.bak")
        a.transactionprocces_harasy2({"insert into daro values (50, 'kept')"})
        Assert.True(a.backup(file))
        a.transactionprocces_harasy2({"insert into daro values (51, 'gone')"})
        Assert.Equal(0, StandIn.Boxes(Sub() Assert.True(a.restor(file, "harasy2"))))
        Assert.Equal(1, a.filldatatable_harasy2("select * from daro where id >= 50").Rows.Count)
    End Sub

    <Fact>
    Public Sub RestoreTriesTheLogicalNamesInTurn()
        Dim file = Path.Combine(stand.Folder, "harasy.bak")
        a.dastorbank("insert into daro values (60, 'from harasy')")
        Assert.True(a.dastorbank("BACKUP DATABASE harasy TO DISK = '" & file & "'"))
        Dim restored As Boolean
        Assert.Equal(4, StandIn.Boxes(Sub() restored = a.restor(file, "harasy1")))
        Assert.True(restored)
        Assert.Equal("from harasy", a.filldatatable_harasy1("select name from daro where id = 60").Rows(0)("name"))
        Assert.Equal(5, StandIn.Boxes(Sub() restored = a.restor(file, "sal")))
        Assert.False(restored)
    End Sub

    <Fact>
    Public Sub TransactionCommitsOrRollsBack()
        Assert.Equal(70, a.transactionprocces({"insert into daro values (70, 'x')", "SET @te = (select id from daro where name = 'x')", Nothing, "not run"}, 0))
        Assert.Equal(1, a.transactionprocces({"SET @te = (select count(*) from sysfiles where name = 'master_data')"}, 1))
        Assert.Equal(5, a.transactionprocces_harasy2({"SET @te = 5"}))
        Assert.Equal(1, StandIn.Boxes(Sub() Assert.Equal(-1, a.transactionprocces({"insert into daro values (71, 'y')", "insert into nothere values (1)"}, 0))))
        Assert.Equal(1, StandIn.Boxes(Sub() Assert.Equal(-1, a.transactionprocces({"insert into daro values (72, 'z')", "SET @te = 3000000000"}, 0))))
        Assert.Equal(1, a.filldatatable("select * from daro where id >= 70").Rows.Count)
    End Sub
End Class

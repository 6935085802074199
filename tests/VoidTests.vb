' Runs clsVoid on a fresh SQLite file made from schema.sql with one registration's rows.
Public Class VoidTests

    ''' <summary>
    ''' GetTempFileName creates an empty file, which SQLite opens as a new database, so each test
    ''' class instance starts from schema.sql alone.
    ''' </summary>
    Private msConnStr As String = "Data Source=" & IO.Path.GetTempFileName()
    Private clsV As clsVoid

    Public Sub New()

        ' clsDB reads DB_CONNECTION in its field initializer, so this must be set before any clsDB
        ' is built.
        Environment.SetEnvironmentVariable("DB_CONNECTION", msConnStr)
        ' Seeds one row per table, so the cross join in sState yields exactly one row:
        ' ",,00,,5,10,1" before any void.
        sRun(IO.File.ReadAllText(IO.Path.Combine(AppContext.BaseDirectory, "schema.sql")) & "INSERT INTO registration VALUES ('R1',1,NULL);" _
            & "INSERT INTO patient VALUES ('P1',5); INSERT INTO consultation VALUES ('C1','R1',NULL,NULL); INSERT INTO item VALUES ('Panadol',10);" _
            & "INSERT INTO payment (pay_id,reg_id) VALUES ('Y1','R1'); INSERT INTO payment_detail VALUES ('D1','Y1',0);" _
            & "INSERT INTO voucher VALUES ('V1','R1',0); INSERT INTO dispense (dispense_id,dispense_no,reg_id) VALUES (7,'N7','R1');")
        clsV = New clsVoid("tc", 0)

    End Sub

    Private Function sRun(ByVal psSQL As String) As String

        Using conn As New SqliteConnection(msConnStr)
            conn.Open()
            Dim cmd As SqliteCommand = conn.CreateCommand()
            cmd.CommandText = psSQL
            Return Convert.ToString(cmd.ExecuteScalar())
        End Using

    End Function

    ' consultation, payment, detail + voucher voided, dispense, packs, stock, status
    Private Function sState() As String

        ' Worked example for a full void: packs 5 + 2 = 7, stock 10 + 3 = 13, status 10, and both
        ' voided flags 1 give "11".
        Return sRun("SELECT ifnull(c.void_by,'')||','||ifnull(y.void_by_tc,'')||','||d.voided||v.voided||','||ifnull(s.void_by_tc,'')" _
            & "||','||pack_left||','||stock||','||status" _
            & " FROM consultation c, payment y, payment_detail d, voucher v, dispense s, patient, item, registration")

    End Function

    Private Function bVoid(ByVal psJob As String, ByVal psPayID As String, ByVal pbDispense As Boolean) As Boolean

        ' One view serves as the payment detail view and the dispense view.
        Dim dt As New DataTable
        dt.Columns.Add("pay_dtl_id")
        dt.Columns.Add("dispense_id")
        dt.Columns.Add("dispense_no")
        ' Without this row, both views are empty, so no detail line or dispense is touched.
        If pbDispense Then dt.Rows.Add("D1", 7, "N7")
        ' The 2 and 3 are the packs and units given back, producing the 7 and 13 expected below.
        Return CallByName(clsV, psJob, CallType.Method, "C1", "R1", "tc", "sc", "en", "reason", psPayID, "P1", dt.DefaultView, 2, dt.DefaultView, 3, "Panadol")

    End Function

    <Fact>
    Public Sub voidConsult_VoidsEveryPartOnceAndSetsStatus10()

        Assert.True(bVoid("voidConsult", "Y1", True))
        Assert.Equal("tc,tc,11,tc,7,13,10", sState())
        ' The second call finds nothing left to void and is expected to fail.
        Assert.False(bVoid("voidConsult", "Y1", True))

    End Sub

    <Fact>
    Public Sub voidPayment_LeavesConsultationAndVouchers()

        Assert.True(bVoid("voidPayment", "Y1", True))
        Assert.Equal(",tc,10,tc,7,13,10", sState())

    End Sub

    <Fact>
    Public Sub BlankPaymentIDWithoutDispense_OnlySetsStatus()

        ' A blank payment ID is expected to skip the payment and pack steps yet still set status
        ' 10.
        Assert.True(bVoid("voidPayment", " ", False))
        Assert.Equal(",,00,,5,10,10", sState())

    End Sub

    <Fact>
    Public Sub FailedStep_CommitsNothing_AndReleasesTheDB()

        ' "Y9" matches no payment; the state check expects status to stay 1.
        Assert.False(bVoid("voidConsult", "Y9", True))
        sRun("UPDATE item SET stock=10")
        Assert.Equal(",,00,,5,10,1", sState())
        ' A later void succeeding shows the failed one left the database usable.
        Assert.True(bVoid("voidConsult", "Y1", True))
        Assert.Equal("tc,tc,11,tc,7,13,10", sState())

    End Sub

    <Fact>
    Public Sub NothingPaymentID_LogsAndReturnsFalse()

        Dim psLog As String = IO.Path.Combine(AppContext.BaseDirectory, "ErrorLog.txt")
        ' File.Delete does not throw when the file is absent, so the assertion sees only this
        ' run's log.
        IO.File.Delete(psLog)
        Assert.False(bVoid("voidPayment", Nothing, False))
        Assert.Contains("NullReferenceException", IO.File.ReadAllText(psLog))

    End Sub

End Class

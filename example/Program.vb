'----------------------------------
'   Description: Void a consultation or a payment from the command line
'----------------------------------
Module Program

    Function dvLoad(ByVal psSQL As String, ByVal psValue As String) As DataView

        Using conn As New SqliteConnection(Environment.GetEnvironmentVariable("DB_CONNECTION"))
            conn.Open()
            Dim cmd As SqliteCommand = conn.CreateCommand()
            cmd.CommandText = psSQL
            cmd.Parameters.AddWithValue("@p0", psValue)
            Dim dt As New DataTable
            dt.Load(cmd.ExecuteReader())
            Return dt.DefaultView
        End Using

    End Function

    Sub Main(ByVal a() As String)

        ' a(7) feeds the payment detail view and a(2) the dispense view, which keeps only
        ' dispenses not yet voided.
        Dim pdvPayDtl As DataView = dvLoad("SELECT pay_dtl_id FROM payment_detail WHERE pay_id = @p0", a(7))
        Dim pdvDisp As DataView = dvLoad("SELECT dispense_id, dispense_no FROM dispense WHERE reg_id = @p0 AND void_by_tc IS NULL", a(2))
        ' Any first argument other than "consult" picks voidPayment; a(9) and a(10) must parse as
        ' integers.
        Console.WriteLine(CallByName(New clsVoid("tc", 0), If(a(0) = "consult", "voidConsult", "voidPayment"), CallType.Method _
            , a(1), a(2), a(3), a(4), a(5), a(6), a(7), a(8), pdvPayDtl, CInt(a(9)), pdvDisp, CInt(a(10)), a(11)))

    End Sub

End Module

' The payment and voucher steps of a void.
Public Class clsPayment

    Private clsErr As New clsErrorLog
    Private msLang As String
    Private miGuard As Integer

    Public Sub New(ByVal psLang As String, ByVal piGuard As Integer, ByVal piDecimal As Integer, ByVal pbRound As Boolean, ByVal psFormat As String)

        msLang = psLang
        miGuard = piGuard

    End Sub
    '----------------------------------
    '   Description: Void a payment of the registration and its detail lines (pay_dtl_id of the
    '                view), and give the patient the packs used back
    '   Return: True/False (False when the payment is not left to void)
    '----------------------------------
    Public Function voidPayment(ByVal db As clsDB, ByVal psRegID As String, ByVal psPayID As String _
            , ByVal psStaff_tc As String, ByVal psStaff_sc As String, ByVal psStaff_en As String, ByVal psReason As String _
            , ByVal psPatID As String, ByVal pdvPayDtl As DataView, ByVal piPackUsed As Integer) As Boolean

        If db.iExecute("UPDATE payment SET void_by_tc = @p0, void_by_sc = @p1, void_by_en = @p2, void_reason = @p3" _
            & " WHERE pay_id = @p4 AND reg_id = @p5 AND void_by_tc IS NULL" _
            , psStaff_tc, psStaff_sc, psStaff_en, psReason, psPayID, psRegID) = 0 Then
            Return False
        End If

        For Each pdrv As DataRowView In pdvPayDtl
            db.iExecute("UPDATE payment_detail SET voided = 1 WHERE pay_dtl_id = @p0", pdrv("pay_dtl_id"))
        Next
        db.iExecute("UPDATE patient SET pack_left = pack_left + @p0 WHERE pat_id = @p1", piPackUsed, psPatID)
        Return True

    End Function
    '----------------------------------
    '   Description: Void the registration's vouchers
    '   Return: True/False
    '----------------------------------
    Public Function bVoidVoucher(ByVal db As clsDB, ByVal psRegID As String) As Boolean

        Try
            db.iExecute("UPDATE voucher SET voided = 1 WHERE reg_id = @p0", psRegID)
            Return True

        Catch ex As Exception
            clsErr.errLog(ex, "")
            Return False
        End Try

    End Function

End Class

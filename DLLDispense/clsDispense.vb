' The dispense and registration status steps of a void.
Public Class clsDispense

    Private msLang As String
    Private miGuard As Integer

    Public Sub New(ByVal psLang As String, ByVal piGuard As Integer, ByVal piStore As Integer, ByVal piMode As Integer)

        msLang = psLang
        miGuard = piGuard

    End Sub
    '----------------------------------
    '   Description: Void a dispense of the registration and put the dispensed units back in stock
    '   Return: True/False (False when the dispense is not left to void)
    '----------------------------------
    Public Function voidDispense(ByVal db As clsDB, ByVal psRegID As String, ByVal piDispenseID As Integer _
            , ByVal psDispenseNo As String, ByVal psReason As String, ByVal piDispensed As Integer _
            , ByVal psStaff_tc As String, ByVal psStaff_sc As String, ByVal psStaff_en As String, ByVal psItemEngName As String) As Boolean

        If db.iExecute("UPDATE dispense SET void_by_tc = @p0, void_by_sc = @p1, void_by_en = @p2, void_reason = @p3" _
            & " WHERE dispense_id = @p4 AND dispense_no = @p5 AND reg_id = @p6 AND void_by_tc IS NULL" _
            , psStaff_tc, psStaff_sc, psStaff_en, psReason, piDispenseID, psDispenseNo, psRegID) = 0 Then
            Return False
        End If

        db.iExecute("UPDATE item SET stock = stock + @p0 WHERE eng_name = @p1", piDispensed, psItemEngName)
        Return True

    End Function
    '----------------------------------
    '   Description: Set the registration's status
    '   Return: True/False (False when there is no such registration)
    '----------------------------------
    Public Function updateStatus(ByVal db As clsDB, ByVal psRegID As String, ByVal piStatus As Integer, ByVal psStaff As String) As Boolean

        Return db.iExecute("UPDATE registration SET status = @p0, update_by = @p1 WHERE reg_id = @p2", piStatus, psStaff, psRegID) > 0

    End Function

End Class

' The consultation step of a void.
Public Class clsConsultation

    Private msLang As String
    Private miGuard As Integer

    Public Sub New(ByVal psLang As String, ByVal piGuard As Integer)

        msLang = psLang
        miGuard = piGuard

    End Sub
    '----------------------------------
    '   Description: Void the registration's consultation
    '   Return: True/False (False when none is left to void)
    '----------------------------------
    Public Function voidConsult(ByVal db As clsDB, ByVal psRegID As String, ByVal psStaff As String, ByVal psReason As String) As Boolean

        Return db.iExecute("UPDATE consultation SET void_by = @p0, void_reason = @p1 WHERE reg_id = @p2 AND void_by IS NULL" _
            , psStaff, psReason, psRegID) > 0

    End Function

End Class

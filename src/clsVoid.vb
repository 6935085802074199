' Voids a visit's consultation, payment, voucher and dispense records, or only the payment and
' dispense side, as one database transaction. A single clsDB object is passed into the
' consultation, payment and dispense helpers, so all their writes go through the transaction that
' each public function begins first. The steps run in a fixed order and end with the registration
' status update and the commit. The first step that reports False makes the function return False
' before the commit is reached. Exceptions are logged and turned into False, and the connection is
' closed in Finally on every path.
Imports DLL_Connection
Imports DLL_Error_Log
Imports DLL_Consultation
Imports DLL_Payment
Imports DLL_Dispense

Public Class clsVoid

    Private clsConsult As clsConsultation
    Private clsPay As clsPayment
    Private clsDispense As clsDispense
    Private clsErr As New clsErrorLog
    ''' <summary>
    ''' Created once per instance and shared by both public functions, which each begin a
    ''' transaction on it and close its connection when they finish.
    ''' </summary>
    Private db As New clsDB
    ''' <summary>
    ''' Default values that the constructor always overwrites.
    ''' </summary>
    Private msLang As String = "tc"
    Private miGuard As Integer = 0

    ''' <summary>
    ''' Passes the same language and guard values to each helper. The extra constant arguments for
    ''' clsPayment and clsDispense are fixed here, not taken from callers.
    ''' </summary>
    Public Sub New(ByVal psLang As String, ByVal piGuard As Integer)

        msLang = psLang
        miGuard = piGuard
        clsConsult = New clsConsultation(psLang, piGuard)
        clsPay = New clsPayment(psLang, piGuard, 1, False, "####0.0\0")
        clsDispense = New clsDispense(psLang, piGuard, 1, 0)

    End Sub
    '----------------------------------
    '   Description: Void consultation
    '   Parameter:  
    '       in: consult ID
    '           registration ID
    '           staff tc
    '           staff sc
    '           staff en
    '           reason
    '           payment ID
    '           patient ID
    '           payment detail data view
    '           pack used
    '           dispense data view
    '           dispensed
    '           item English name
    '   Return: True/False
    '   Remark:
    '----------------------------------
    Public Function voidConsult( _
                            ByVal psConsultID As String, _
                            ByVal psRegID As String, _
                            ByVal psStaff_tc As String, _
                            ByVal psStaff_sc As String, _
                            ByVal psStaff_en As String, _
                            ByVal psReason As String, _
                            ByVal psPayID As String, _
                            ByVal psPatID As String, _
                            ByVal pdvPayDtl As DataView, _
                            ByVal piPackUsed As Integer, _
                            ByVal pdvDisp As DataView, _
                            ByVal piDispensed As Integer, _
                            ByVal psItemEngName As String _
                              ) As Boolean

        ' Every helper call below gets the same db, so their work belongs to the transaction begun
        ' on the next line. A False from any helper skips every later step and the commit.
        Try
            db.beginTransaction(True, "")

            ' The consultation is voided by registration ID with the staff tc name and reason. The
            ' consultation ID parameter is not passed.
            If clsConsult.voidConsult(db _
                            , psRegID _
                            , psStaff_tc _
                            , psReason _
                            ) = False Then
                Return False
            End If

            ' A payment ID that is empty or only spaces means nothing was paid, so this step and
            ' the voucher step are both skipped.
            If psPayID.Trim <> "" Then
                If clsPay.voidPayment(db _
                            , psRegID _
                            , psPayID _
                            , psStaff_tc _
                            , psStaff_sc _
                            , psStaff_en _
                            , psReason _
                            , psPatID _
                            , pdvPayDtl _
                            , piPackUsed _
                            ) = False Then
                    Return False
                End If
            End If

            ' handling voucher
            If psPayID.Trim <> "" Then
                ' Runs only after the payment void has succeeded, and is keyed on the registration
                ' ID rather than the payment ID.
                If clsPay.bVoidVoucher(db, psRegID) = False Then
                    Return False
                End If
            End If

            ' handling dispense
            If pdvDisp.Count > 0 Then
                ' Only the first row of the dispense view is read, for its dispense_id and
                ' dispense_no. An empty view skips dispensing entirely.
                If clsDispense.voidDispense(db _
                                            , psRegID _
                                            , pdvDisp(0).Item("dispense_id") _
                                            , pdvDisp(0).Item("dispense_no") _
                                            , psReason _
                                            , piDispensed _
                                            , psStaff_tc _
                                            , psStaff_sc _
                                            , psStaff_en _
                                            , psItemEngName) = False Then
                    Return False
                End If
            End If

            ' handling reg status
            If clsDispense.updateStatus(db, psRegID, 10, psStaff_tc) = False Then
                Return False
            End If

            ' The commit can itself report failure, and that is returned as False like any other
            ' failed step.
            If db.bCommitTransaction(True) = False Then
                Return False
            End If

            Return True

        Catch ex As Exception
            ' The exception is logged with an empty context string, so callers only see False.
            clsErr.errLog(ex, "")
            Return False
        Finally
            ' Runs after every Return above as well as after an exception, so each call leaves the
            ' shared connection closed.
            db.closeConnection()
        End Try

    End Function
    '----------------------------------
    '   Description: Void payment
    '   Parameter:  
    '       in: consult ID
    '           registration ID
    '           staff tc
    '           staff sc
    '           staff en
    '           reason
    '           payment ID
    '           patient ID
    '           payment detail data view
    '           pack used
    '           dispense data view
    '           dispensed
    '           item English name
    '   Return: True/False
    '   Remark:
    '----------------------------------
    Public Function voidPayment( _
                            ByVal psConsultID As String, _
                            ByVal psRegID As String, _
                            ByVal psStaff_tc As String, _
                            ByVal psStaff_sc As String, _
                            ByVal psStaff_en As String, _
                            ByVal psReason As String, _
                            ByVal psPayID As String, _
                            ByVal psPatID As String, _
                            ByVal pdvPayDtl As DataView, _
                            ByVal piPackUsed As Integer, _
                            ByVal pdvDisp As DataView, _
                            ByVal piDispensed As Integer, _
                            ByVal psItemEngName As String _
                              ) As Boolean

        ' Follows the same sequence as voidConsult but leaves out the consultation void and the
        ' voucher step. The consultation record is therefore not touched here, while the
        ' registration status is still set.
        Try
            db.beginTransaction(True, "")

            ' A blank payment ID skips the payment void, so a call with no payment and an empty
            ' dispense view only updates the status.
            If psPayID.Trim <> "" Then
                If clsPay.voidPayment(db _
                            , psRegID _
                            , psPayID _
                            , psStaff_tc _
                            , psStaff_sc _
                            , psStaff_en _
                            , psReason _
                            , psPatID _
                            , pdvPayDtl _
                            , piPackUsed _
                            ) = False Then
                    Return False
                End If
            End If

            ' handling dispense
            If pdvDisp.Count > 0 Then
                ' As in voidConsult, only the first dispense row's ID and number are used,
                ' together with the dispensed flag passed in by the caller.
                If clsDispense.voidDispense(db _
                                            , psRegID _
                                            , pdvDisp(0).Item("dispense_id") _
                                            , pdvDisp(0).Item("dispense_no") _
                                            , psReason _
                                            , piDispensed _
                                            , psStaff_tc _
                                            , psStaff_sc _
                                            , psStaff_en _
                                            , psItemEngName) = False Then
                    Return False
                End If
            End If

            ' handling reg status
            If clsDispense.updateStatus(db, psRegID, 10, psStaff_tc) = False Then
                Return False
            End If

            If db.bCommitTransaction(True) = False Then
                Return False
            End If

            Return True

        Catch ex As Exception
            ' The exception is logged with an empty context string and the caller gets False.
            clsErr.errLog(ex, "")
            Return False
        Finally
            db.closeConnection()
        End Try

    End Function
    
End Class

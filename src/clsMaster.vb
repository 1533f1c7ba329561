Imports Oracle.DataAccess.Client

''' <summary>
''' システムマスター（SYSTM）：会社別の端数処理・期首・締日
''' </summary>
Public Class clsSystm
    ''' <summary>
    ''' One SYSTM row: mintKAISYA is the key that fncシステム_get reads by, and the other three fields
    ''' are filled from HASU, HAJIME and SIME.
    ''' </summary>
    Public Structure udtSYSTM
        Public mintKAISYA As Integer
        Public mintHASU As Integer
        Public mintHAJIME As Integer
        Public mintSIME As Integer
    End Structure
    Public mcnnMate As OracleConnection
    ''' <summary>
    ''' A one-element array with bound 0. Callers put the company into element 0 before calling
    ''' fncシステム_get, which reads and writes that same element.
    ''' </summary>
    Public mudtSYSTM(0) As udtSYSTM
    Public Sub subシステム_Clear_All()
        ' Replaces element 0 with a default structure, so the key mintKAISYA also becomes 0 and
        ' must be set again before the next read.
        mudtSYSTM(0) = New udtSYSTM
    End Sub
    ' mudtSYSTM(0).mintKAISYA の行を読み込む。無い場合は False
    Public Function fncシステム_get() As Boolean
        Dim dtbSystm As New DataTable
        With mudtSYSTM(0)
            ' The key is bound as a Long array in placeholder order. A failed query and an empty
            ' result both return False before any field is written, so the earlier values stay.
            If clsCommDB.FncSQL_Read(mcnnMate, "SELECT HASU, HAJIME, SIME FROM SYSTM WHERE KAISYA = :KAISYA", New Long() { .mintKAISYA}, dtbSystm) = False OrElse dtbSystm.Rows.Count = 0 Then
                Return False
            End If
            ' Only the first row is used, and each column value is converted implicitly from
            ' Object to the field's Integer type.
            .mintHASU = dtbSystm.Rows(0)("HASU")
            .mintHAJIME = dtbSystm.Rows(0)("HAJIME")
            .mintSIME = dtbSystm.Rows(0)("SIME")
        End With
        Return True
    End Function
End Class
''' <summary>
''' その他名称マスター（SNAME）：会社・メイン・サブ別の設定値
''' </summary>
Public Class clsSname
    Public Structure udtSNAME
        Public mintKAISYA As Integer
        Public mintMAIN As Integer
        Public mlngSUB As Long
        Public mdecVALUE1 As Decimal
    End Structure
    Public mcnnMate As OracleConnection
    Public mobjcommDB As clsCommDB
    Public mudtSNAME(0) As udtSNAME
    ' mudtSNAME(0) の会社・メイン・サブの行を読み込む。無い場合は False
    Public Function fncその他名_get() As Boolean
        Dim dtbSname As New DataTable
        With mudtSNAME(0)
            ' The three keys are bound by position, KAISYA, MAIN then SUB, to match the
            ' placeholders. On failure or no row, mdecVALUE1 keeps its old value.
            If clsCommDB.FncSQL_Read(mcnnMate, "SELECT VALUE1 FROM SNAME WHERE KAISYA = :KAISYA AND MAIN = :MAIN AND SUB = :SUB", New Long() { .mintKAISYA, .mintMAIN, .mlngSUB}, dtbSname) = False OrElse dtbSname.Rows.Count = 0 Then
                Return False
            End If
            .mdecVALUE1 = dtbSname.Rows(0)("VALUE1")
        End With
        Return True
    End Function
End Class
'以下のマスタークラスは、この処理では接続と共通クラスを受け取るのみ
Public Class clsTenpo
    Public mcnnMate As OracleConnection
    Public mobjcommDB As clsCommDB
End Class
Public Class clsBumon
    Public mcnnMate As OracleConnection
    Public mobjcommDB As clsCommDB
End Class
Public Class clsTanto
    Public mcnnMate As OracleConnection
    Public mobjcommDB As clsCommDB
End Class
Public Class clsSyohn
    Public mcnnMate As OracleConnection
    Public mobjcommDB As clsCommDB
End Class
Public Class clsEigyo
    Public mcnnMate As OracleConnection
    Public mobjcommDB As clsCommDB
End Class
Public Class clsTaxMF
    Public mcnnMate As OracleConnection
    Public mobjcommDB As clsCommDB
End Class
Public Class clsKAKUDOUP
    Public mcnnMate As OracleConnection
    Public mobjcommDB As clsCommDB
End Class
Public Class FrmMs_Get
    Public mcnnMate As OracleConnection
End Class
Public Class cls日付管理
    Public mint週開始 As Integer
    Public mint期首 As Integer
    Public mint締日 As Integer
End Class

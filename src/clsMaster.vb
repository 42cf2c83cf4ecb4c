Option Strict Off
Option Explicit On

'//マスタークラス

'システムマスター
Public Class clsSystm

    Public Structure udtSYSTM
        Public mintKAISYA As Integer
        Public mstrNM As String
        Public mstrADDR1 As String
        Public mstrADDR2 As String
        Public mstrTEL As String
        Public mintHAJIME As Integer
        Public mintSIME As Integer
    End Structure

    Public mcnnMate As NpgsqlConnection
    Public mudtSYSTM(0) As udtSYSTM

    Public Sub subシステム_Clear_All()
        mudtSYSTM(0) = New udtSYSTM With {.mstrNM = "", .mstrADDR1 = "", .mstrADDR2 = "", .mstrTEL = ""}
    End Sub

    'mudtSYSTM(0).mintKAISYA の会社を読込みます
    Public Function fncシステム_get() As Boolean
        ' The key is bound as @P0 through gfncSQL_Table, so mcnnMate must be assigned and open
        ' before this call.
        Dim dtb As DataTable = gfncSQL_Table(mcnnMate, "SELECT NM, ADDR1, ADDR2, TEL, HAJIME, SIME FROM SYSTM WHERE KAISYA = @P0", mudtSYSTM(0).mintKAISYA)

        ' With no matching row, every field except the key keeps the value it had before, so call
        ' subシステム_Clear_All first if stale data matters.
        If dtb.Rows.Count = 0 Then
            Return False
        End If
        ' Only the first row is used. Assignments are late-bound under Option Strict Off, so a
        ' NULL in any column throws here instead of giving an empty value.
        With mudtSYSTM(0)
            .mstrNM = dtb.Rows(0)("NM")
            .mstrADDR1 = dtb.Rows(0)("ADDR1")
            .mstrADDR2 = dtb.Rows(0)("ADDR2")
            .mstrTEL = dtb.Rows(0)("TEL")
            .mintHAJIME = dtb.Rows(0)("HAJIME")
            .mintSIME = dtb.Rows(0)("SIME")
        End With
        Return True
    End Function

End Class

'その他名マスター（MAIN 999 は会社ごとの設定）
Public Class clsSNAME

    Public Structure udtSNAME
        Public mintKAISYA As Integer
        Public mintMAIN As Integer
        Public mlngSUB As Long
        Public mstrNM As String
        Public mdecVALUE1 As Decimal
        Public mdecVALUE2 As Decimal
    End Structure

    Public mcnnMate As NpgsqlConnection
    Public mobjcommDB As clsCommDB.clsCommDB
    Public mudtSNAME(0) As udtSNAME

    'mudtSNAME(0) の会社・MAIN・SUB を読込みます
    Public Function fncその他名_get() As Boolean
        ' Same pattern as fncシステム_get: element 0 is both the input key and the output record.
        Dim dtb As DataTable

        With mudtSNAME(0)
            ' The three key parts are bound positionally: mintKAISYA to @P0, mintMAIN to @P1 and
            ' mlngSUB to @P2. With no row, the output fields keep their previous values.
            dtb = gfncSQL_Table(mcnnMate, "SELECT NM, VALUE1, VALUE2 FROM SNAME WHERE KAISYA = @P0 AND MAIN = @P1 AND SUB = @P2", .mintKAISYA, .mintMAIN, .mlngSUB)
            If dtb.Rows.Count = 0 Then
                Return False
            End If
            .mstrNM = dtb.Rows(0)("NM")
            .mdecVALUE1 = dtb.Rows(0)("VALUE1")
            .mdecVALUE2 = dtb.Rows(0)("VALUE2")
        End With
        Return True
    End Function

End Class

'店舗マスター
Public Class clsTenpo

    Public mcnnMate As NpgsqlConnection
    Public mobjcommDB As clsCommDB.clsCommDB
    Public mintKAISYA As Integer

    '店舗 intFrom～intTo の業態を dtb（CD, GYOUTAICD）へ
    Public Function FncGYOUTAI_DataTable_Get(ByVal dtb As DataTable, ByVal intFrom As Integer, ByVal intTo As Integer) As Boolean
        ' Rows are appended to dtb and never cleared, so rows from earlier calls remain. dtb needs
        ' at least two columns that accept CD and GYOUTAICD, in that order.
        Dim drw As DataRow

        ' BETWEEN includes both ends, so (1, 3) covers stores 1, 2 and 3. If intFrom > intTo,
        ' nothing is added and True is still returned.
        For Each drw In gfncSQL_Table(mcnnMate, "SELECT CD, GYOUTAICD FROM TENPO WHERE KAISYA = @P0 AND CD BETWEEN @P1 AND @P2", mintKAISYA, intFrom, intTo).Rows
            dtb.Rows.Add(drw("CD"), drw("GYOUTAICD"))
        Next
        Return True
    End Function

End Class

'部門マスター
Public Class clsBumon
    Public mcnnMate As NpgsqlConnection
    Public mobjcommDB As clsCommDB.clsCommDB
End Class

'担当者マスター
Public Class clsTanto
    Public mcnnMate As NpgsqlConnection
    Public mobjcommDB As clsCommDB.clsCommDB
End Class

'得意先マスター
Public Class clsKyaku
    Public mcnnMate As NpgsqlConnection
    Public mobjcommDB As clsCommDB.clsCommDB
End Class

'商品マスター（mintSyohnTenpoLock <> 0 のとき店舗別）
Public Class clsSyohn
    Public mcnnMate As NpgsqlConnection
    Public mobjcommDB As clsCommDB.clsCommDB
    ''' <summary>
    ''' gFnc商品名称取得 reads this field. When it is 0, every product lookup goes to store 0 whatever
    ''' store it is given.
    ''' </summary>
    Public mintSyohnTenpoLock As Integer
End Class

'日付管理
Public Class cls日付管理
    Public mint週開始 As Integer
    Public mint期首 As Integer
    Public mint締日 As Integer
End Class

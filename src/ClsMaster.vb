Imports System.Data.OracleClient

''' <summary>マスター共通: 接続と共通クラスを持ち、一行を読む。</summary>
Public Class ClsMaster
    ''' <summary>
    ''' Must be set before any get method runs, since fncRow_get builds its command on it directly.
    ''' </summary>
    Public mcnnMate As OracleConnection
    Public mobjcommDB As ClsCommDB

    ''' <summary>SQL を :P0, :P1 ... の値で実行し、最初の行を返す。無ければ Nothing。</summary>
    Protected Function fncRow_get(ByVal strSQL As String, ByVal ParamArray objPara() As Object) As DataRow
        ' Parameters are named P0, P1, … in the order of objPara, matching :P0, :P1, … in the SQL.
        ' Passing no values runs the SQL without binds.
        Dim cmd As New OracleCommand(strSQL, mcnnMate)
        For intI As Integer = 0 To objPara.Length - 1
            cmd.Parameters.AddWithValue("P" & intI, objPara(intI))
        Next
        Dim dtb As New DataTable
        ' A DataAdapter opens a closed connection for the Fill and closes it again; an open
        ' connection is left open.
        Call New OracleDataAdapter(cmd).Fill(dtb)
        ' Only the first row is used; further rows are ignored.
        If dtb.Rows.Count = 0 Then Return Nothing
        Return dtb.Rows(0)
    End Function
End Class

''' <summary>その他名称テーブル</summary>
Public Class Clsその他名
    Inherits ClsMaster

    Public Structure SNAME
        Dim mintKAISYA As Integer
        Dim mintMAIN As Integer
        Dim mlngSUB As Long
        Dim mstrNAME As String
        Dim mdecVALUE1 As Decimal
    End Structure
    ''' <summary>
    ''' A single-element array. Callers set the key fields of element 0, then call fncその他名_get,
    ''' which fills name and value1 in the same element.
    ''' </summary>
    Public mudtSNAME(0) As SNAME

    Public Sub subその他名_Clear_All()
        ' Resets both the key fields and the results.
        mudtSNAME(0) = New SNAME
    End Sub

    Public Function fncその他名_get() As Boolean
        With mudtSNAME(0)
            Dim dRow As DataRow = fncRow_get("SELECT name, value1 FROM sname WHERE kaisya = :P0 AND main = :P1 AND sub = :P2", .mintKAISYA, .mintMAIN, .mlngSUB)
            ' When no row is found, mstrNAME and mdecVALUE1 keep whatever they held before.
            If dRow Is Nothing Then Return False
            .mstrNAME = CStr(dRow("name"))
            .mdecVALUE1 = CDec(dRow("value1"))
        End With
        Return True
    End Function
End Class

''' <summary>システムテーブル</summary>
Public Class Clsシステム
    Inherits ClsMaster

    Public Structure SYSTM
        Dim mintKAISYA As Integer
        Dim mintHAJIME As Integer
        Dim mintSIME As Integer
    End Structure
    ''' <summary>
    ''' Used like mudtSNAME: set mintKAISYA in element 0, then call fncシステム_get.
    ''' </summary>
    Public mudtSYSTM(0) As SYSTM

    Public Sub subシステム_Clear_All()
        mudtSYSTM(0) = New SYSTM
    End Sub

    Public Function fncシステム_get() As Boolean
        With mudtSYSTM(0)
            Dim dRow As DataRow = fncRow_get("SELECT hajime, sime FROM systm WHERE kaisya = :P0", .mintKAISYA)
            If dRow Is Nothing Then Return False
            .mintHAJIME = CInt(dRow("hajime"))
            .mintSIME = CInt(dRow("sime"))
        End With
        Return True
    End Function
End Class

''' <summary>名称マスター（店舗マスター・会員マスター）: コードの名称を返す。無ければ空文字。</summary>
Public Class Cls名称Master
    Inherits ClsMaster

    ReadOnly mstrSQL As String

    Public Sub New(ByVal strTable As String, ByVal strKey As String)
        ' The table and key names become part of the SQL text; only the code is bound. New
        ' Cls名称Master("T", "K") gives "SELECT name FROM T WHERE K = :P0".
        mstrSQL = "SELECT name FROM " & strTable & " WHERE " & strKey & " = :P0"
    End Sub

    Public Function fnc名称_get(ByVal objCode As Object) As String
        Dim dRow As DataRow = fncRow_get(mstrSQL, objCode)
        ' A missing code and an empty name both give "".
        If dRow Is Nothing Then Return ""
        Return CStr(dRow("name"))
    End Function
End Class

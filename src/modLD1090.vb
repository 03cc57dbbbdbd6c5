Imports System.Data.OracleClient

''' <summary>
''' The globals of LD1090 that mFrmLD1090 and RptLD1090_Out read. Each object is created here at
''' its declaration, so mFrmLD1090's Load finds it.
''' </summary>
Public Module modLD1090

    Public gobjCommDB As New ClsCommDB                      '共通クラス
    Public gobjTenpo As New Cls名称Master("tenpo", "tenpo") '店舗マスター
    Public gobjKmf As New Cls名称Master("kmf", "kyaku")     '会員マスター
    Public gobjSname As New Clsその他名                      'その他名称
    Public gobjSystm As New Clsシステム                      'システムテーブル
    ''' <summary>
    ''' Each master below gets its own ClsMaster instance, and none of these fields shares an object
    ''' with another.
    ''' </summary>
    Public gobjDbnri As New ClsMaster
    Public gobjBunri As New ClsMaster
    Public gobjBumon As New ClsMaster
    Public gobjTanto As New ClsMaster
    Public gobjSiire As New ClsMaster
    Public gobjMaker As New ClsMaster
    Public gobjSyohn As New ClsMaster
    Public gobjClass As New ClsMaster
    Public gobjEigyo As New ClsMaster
    Public gobjRegmf As New ClsMaster
    Public gFrmMs_Get As New ClsMaster
    Public gFrm集計合計 As New Frm集計合計
    ''' <summary>
    ''' Module fields are initialised in the order they are written, when the module is first used,
    ''' so this form is built before gcntFP below reads from it.
    ''' </summary>
    Public gFrmプリント範囲 As New Frmプリント範囲.mFrmプリント範囲
    ''' <summary>
    ''' It is created with no connection string and is not opened. ConnectionString must be set and
    ''' Open called before any command uses it.
    ''' </summary>
    Public mcnnMate As New OracleConnection
    ''' <summary>
    ''' This reads the form's CntFP only once, at initialisation. If the line moved above
    ''' gFrmプリント範囲, that field would still be Nothing and module initialisation would fail. If the
    ''' form later replaced its CntFP, gcntFP would keep pointing at the old one.
    ''' </summary>
    Public gcntFP As CntFP = gFrmプリント範囲.CntFP        'レポートの進捗を出すファンクションパネル

    Public gstrPGMID As String = "LD1090"
    Public gstrVER As String
    Public gstrAPL_PATH As String
    Public gHeaderTitle As String
    ''' <summary>
    ''' mFrmRptPrint prints to this name, or to gstrIniプリンター when this is Nothing or empty.
    ''' </summary>
    Public gstrPrinterNm As String
    ''' <summary>
    ''' mFrmRptPrint reads this when it is shown. A value of 2 prints at once and 3 exports to the
    ''' file named in gobjCommDB.mstrCSV_Write_File_Name. Every other value, 1 included, opens the
    ''' preview.
    ''' </summary>
    Public gintPrintType As Integer
    Public gintRbnFlag1 As Integer
    Public gintRbnFlag2 As Integer
    Public gintRbnFlag3 As Integer
    Public gintRbnFlag4 As Integer
    Public gintDateHani As Integer
    Public gint期首 As Integer
    Public gint締日 As Integer
    Public gintSTART_Date As Integer
    Public gintSTART_Time As Integer

    ''' <summary>
    ''' gFncSNAME puts this company key into every name lookup, so it must be set before that
    ''' function is called. If it is left at 0, the lookup searches under company 0.
    ''' </summary>
    Public gintIni会社 As Integer
    Public gintIni店舗 As Integer
    Public gstrIni名称 As String
    Public gintIni端末 As Integer
    Public gstrIni端末名称 As String
    Public glngIni担当者 As Long
    Public gintInt複数起動 As Integer
    Public gstrIniオラクル As String
    Public gstrIniCSV_READ_PATH As String
    Public gstrIniCSV_READ_PATHLast As String
    Public gintIniCSV_READ_Last As Integer
    Public gstrIniCSV_WRITE_PATH As String
    Public gstrIniCSV_WRITE_PATHLast As String
    Public gintIniCSV_WRITE_Last As Integer
    Public gstrIniEXCEL_PATH As String
    Public gstrIniPDF_PATH As String
    Public gstrIniLOG_PATH As String
    Public gstrIniLOG As String
    Public gintIni端末Level As Integer
    Public gintIni担当Level As Integer
    Public gintIniメンテMode As Integer
    Public gblnIni実行chk As Boolean
    Public gintIniSuperPassWord As Integer
    Public gintIniPrintNo As Integer
    Public gintIni検索 As Integer
    Public gintIni処理店舗 As Integer
    Public gstrIniプリンター As String
    Public gintIni週開始曜日 As Integer
    Public gintIniTotalPage As Integer

    'ファンクションキーの色
    Public gcolB表示 As Color = Color.LightSkyBlue
    Public gcolF表示 As Color = Color.Black
    Public gcolB即印字 As Color = Color.LightGreen
    Public gcolF即印字 As Color = Color.Black
    Public gcolBＰＤＦ As Color = Color.Khaki
    Public gcolFＰＤＦ As Color = Color.Black
    Public gcolBＣＳＶ As Color = Color.Plum
    Public gcolFＣＳＶ As Color = Color.Black

    ''' <summary>
    ''' This is filled by the aggregation before mFrmRptPrint is shown. The tests read it after an
    ''' F5 run as one row per slip, keyed by the DENP column.
    ''' </summary>
    Public gdtbMain As New DataTable
    Public gdtbKyaku As New DataTable

    ''' <summary>
    ''' A Structure is a value type, so assigning gItemData to a local copies it, and changes made
    ''' to that copy never reach the shared gItemData.
    ''' </summary>
    Structure ItemData
        Dim lngKYAKU As Long
        Dim intDATE As Integer
        Dim intUTIME As Integer
        Dim intTENPO As Integer
        Dim intREG As Integer
        Dim intDENP As Integer
        Dim intDKubn As Integer
        Dim intData1 As Integer
        Dim intData2 As Integer
        Dim intData4 As Integer
        Dim intData5 As Integer
        Dim intData7 As Integer
        Dim intData8 As Integer
        Dim intData9 As Integer
        Dim intData10 As Integer
    End Structure
    Public gItemData As ItemData

    '項目定義（画面定義ファイルの一行）
    Structure 項目Data
        Dim mstrName As String
        Dim mintFlag As Integer
        Dim mintKey As Integer
        Dim mintPosX As Integer
        Dim mintPosY As Integer
        Dim mintIndex As Integer
        Dim mintTabStop As Integer
        Dim mintHome As Integer
        Dim mintOrder As Integer
        Dim mintNoteFlag As Integer
        Dim mstrNoteContents As String
        Dim mintToTxtFlag As Integer
        Dim mlngInitFrom As Long
        Dim mlngInitTo As Long
        Dim mintNnsMaxByte As Integer
        Dim mintCopyFlag As Integer
        Dim mstrMemo1 As String
        Dim mstrMemo2 As String
    End Structure

    ''' <summary>
    ''' Each entry is a single string, and gudtCommandData holds six of them.
    ''' </summary>
    Structure CommandData
        Dim mstrCommand As String
    End Structure

    'チェックボックス・ラジオボタンのグループ定義
    Structure ボックス項目Data
        ''' <summary>
        ''' Six check slots follow, each with a flag, an X,Y position, a name and a checked state,
        ''' so one group describes at most six boxes.
        ''' </summary>
        Dim mintFlag As Integer
        Dim mstrGbxNm As String
        Dim mintLocationX As Integer
        Dim mintLocationY As Integer
        Dim mintSizeWidth As Integer
        Dim mintSizeHeight As Integer
        Dim mblnchkNm1Flag As Boolean
        Dim mintchkNm1_X As Integer
        Dim mintchkNm1_Y As Integer
        Dim mstrchkNm1 As String
        Dim mblnchkNm1_Chk As Boolean
        Dim mblnchkNm2Flag As Boolean
        Dim mintchkNm2_X As Integer
        Dim mintchkNm2_Y As Integer
        Dim mstrchkNm2 As String
        Dim mblnchkNm2_Chk As Boolean
        Dim mblnchkNm3Flag As Boolean
        Dim mintchkNm3_X As Integer
        Dim mintchkNm3_Y As Integer
        Dim mstrchkNm3 As String
        Dim mblnchkNm3_Chk As Boolean
        Dim mblnchkNm4Flag As Boolean
        Dim mintchkNm4_X As Integer
        Dim mintchkNm4_Y As Integer
        Dim mstrchkNm4 As String
        Dim mblnchkNm4_Chk As Boolean
        Dim mblnchkNm5Flag As Boolean
        Dim mintchkNm5_X As Integer
        Dim mintchkNm5_Y As Integer
        Dim mstrchkNm5 As String
        Dim mblnchkNm5_Chk As Boolean
        Dim mblnchkNm6Flag As Boolean
        Dim mintchkNm6_X As Integer
        Dim mintchkNm6_Y As Integer
        Dim mstrchkNm6 As String
        Dim mblnchkNm6_Chk As Boolean
    End Structure

    ''' <summary>
    ''' Each entry holds thirty header names, and gudt帳票ヘッダー項目Data holds five entries.
    ''' </summary>
    Structure 帳票ヘッダー項目Data
        Dim mstrHeaderNm1 As String
        Dim mstrHeaderNm2 As String
        Dim mstrHeaderNm3 As String
        Dim mstrHeaderNm4 As String
        Dim mstrHeaderNm5 As String
        Dim mstrHeaderNm6 As String
        Dim mstrHeaderNm7 As String
        Dim mstrHeaderNm8 As String
        Dim mstrHeaderNm9 As String
        Dim mstrHeaderNm10 As String
        Dim mstrHeaderNm11 As String
        Dim mstrHeaderNm12 As String
        Dim mstrHeaderNm13 As String
        Dim mstrHeaderNm14 As String
        Dim mstrHeaderNm15 As String
        Dim mstrHeaderNm16 As String
        Dim mstrHeaderNm17 As String
        Dim mstrHeaderNm18 As String
        Dim mstrHeaderNm19 As String
        Dim mstrHeaderNm20 As String
        Dim mstrHeaderNm21 As String
        Dim mstrHeaderNm22 As String
        Dim mstrHeaderNm23 As String
        Dim mstrHeaderNm24 As String
        Dim mstrHeaderNm25 As String
        Dim mstrHeaderNm26 As String
        Dim mstrHeaderNm27 As String
        Dim mstrHeaderNm28 As String
        Dim mstrHeaderNm29 As String
        Dim mstrHeaderNm30 As String
    End Structure

    ''' <summary>
    ''' A VB array bound is the top index, not the length: (15) gives 16 elements, 0 through 15.
    ''' Likewise (5) gives 6, (2) gives 3 and (4) gives 5.
    ''' </summary>
    Public gudt項目Data(15) As 項目Data
    Public gudtCommandData(5) As CommandData
    Public gudtチェックボックス項目Data(2) As ボックス項目Data
    Public gudtラジオボックス項目Data(2) As ボックス項目Data
    Public gudt帳票ヘッダー項目Data(4) As 帳票ヘッダー項目Data

    ''' <summary>店舗マスターから店舗名称を返す。無ければ空文字。</summary>
    Public Function gFnc店舗名称取得(ByVal intTenpo As Integer) As String
        Return gobjTenpo.fnc名称_get(intTenpo)
    End Function

    ''' <summary>会員マスターから顧客名称を返す。無ければ空文字。</summary>
    Public Function gFnc顧客名称取得(ByVal lngKyaku As Long) As String
        Return gobjKmf.fnc名称_get(lngKyaku)
    End Function

    ''' <summary>その他名称（メイン・サブ）の名称を返す。無ければ空文字。</summary>
    Public Function gFncSNAME(ByVal intMain As Integer, ByVal lngSub As Long) As String
        ' The lookup goes through the shared gobjSname and its slot 0, so each call overwrites
        ' what the previous call left there. A caller must copy the name before calling again.
        With gobjSname
            ' Clearing first stops fields left from an earlier lookup from being read as part of
            ' this key.
            .subその他名_Clear_All()
            .mudtSNAME(0).mintKAISYA = gintIni会社
            .mudtSNAME(0).mintMAIN = intMain
            .mudtSNAME(0).mlngSUB = lngSub
            ' The name is read back from slot 0 only when fncその他名_get reports True. On False the
            ' function falls through to the empty string.
            If .fncその他名_get() Then
                Return .mudtSNAME(0).mstrNAME
            End If
        End With
        Return ""
    End Function

End Module

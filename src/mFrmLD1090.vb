' Runs a point-history report screen. Load opens or borrows the database connection, hands it and
' the common object gobjCommDB to the helper objects, copies start-up settings into globals, and
' reads (or first writes) the screen-definition XML into the global definition arrays. Shown
' configures the range dialog gFrmプリント範囲 and waits on it; the dialog raises Frmプリント範囲_Out with a
' function-key number for each command. Each output command checks the dialog, runs gFrm集計合計 with
' the dialog's filters, folds its rows per slip into gdtbMain, classifies them, and then displays,
' prints, saves a PDF or writes a CSV. FormClosed saves some settings back and closes the
' connection only if Load opened it.
Option Strict Off
Option Explicit On

Imports System.Data.OracleClient
Imports Microsoft.VisualBasic

Public Class mFrmLD1090
    ''******************************************************************************
    ''　処理概要　データベースオープンしていなかったらオープンする
    ''******************************************************************************
    Dim mblnDBOpen As Boolean                            'DBオープンステイタス
    ''' <summary>
    ''' Writes the staff number and staff level back into the start-up settings as text, e.g. staff
    ''' 42 becomes "00042" and level 3 becomes "3", together with the last CSV folder remembered by
    ''' subＣＳＶ書出処理. It then calls psb共通終了, closes the connection only if mblnDBOpen says Load opened
    ''' it, and drops the shared objects.
    ''' </summary>
    Private Sub mFrmLD1090_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles MyBase.FormClosed

        'Xml初期設定
        gobjCommDB.Xml初期設定.Xml担当者 = Format(glngIni担当者, "00000")
        gobjCommDB.Xml初期設定.Xml担当Level = Format(gintIni担当Level, "0")

        'XmlCSV_WRITE_PATHLast
        gobjCommDB.Xml初期設定.XmlCSV_WRITE_PATHLast = gstrIniCSV_WRITE_PATHLast

        '共通処理終了
        gobjCommDB.psb共通終了()

        'DBオープンしていたらクローズする
        If mblnDBOpen Then
            gobjCommDB.mcnnMate.Close()
        End If

        'メモリー開放
        gobjCommDB = Nothing

        ' Releases the references that Load wired up; nothing in this form may touch these objects
        ' after this point.
        gobjTenpo = Nothing
        gobjDbnri = Nothing
        gobjBunri = Nothing
        gobjBumon = Nothing
        gobjTanto = Nothing
        gobjSiire = Nothing
        gobjMaker = Nothing
        gobjRegmf = Nothing
        gobjSystm = Nothing
        gobjClass = Nothing
        gobjSname = Nothing
        gFrmMs_Get = Nothing
        gFrm集計合計 = Nothing
        gFrmプリント範囲 = Nothing
    End Sub
    ''******************************************************************************
    ''　処理概要　設定クラス
    ''******************************************************************************
    Private mTxtBox As NnsTextBox.NnsTextBox        'NNSテキストボックス
    Private mintTag As Integer
    ''' <summary>
    ''' Function-key numbers: they index the footer panel arrays and Fkey in Shown, and they are the
    ''' values the dialog passes to gFrmプリント範囲_Out, so changing one moves both the key and the
    ''' command it runs.
    ''' </summary>
    Const C_F終了 As Integer = 1
    Const C_F中止 As Integer = 3
    Const C_F印刷 As Integer = 5
    Const C_F即印刷 As Integer = 6
    Const C_FＰＤＦ As Integer = 7
    Const C_FＣＳＶ As Integer = 8
    Const C_F実行 As Integer = 12
    Const C_F担当 As Integer = 13
    Const C_F設定 As Integer = 17
    '
    Const C_店舗 As Integer = 1
    ''' <summary>
    ''' These row constants, from C_店舗 (1) to C_レジ (15), index gudt項目Data: subXml_to_項目Data stores
    ''' each definition record at its constant, and sub集計合計_共通項目作成 reads the same rows back by these
    ''' numbers.
    ''' </summary>
    Const C_年月 As Integer = 2
    Const C_日付 As Integer = 3
    Const C_大分 As Integer = 4
    Const C_分類 As Integer = 5
    Const C_部門 As Integer = 6
    Const C_仕入先 As Integer = 7
    Const C_メーカー As Integer = 8
    Const C_商品 As Integer = 9
    Const C_得意先 As Integer = 10
    Const C_担当者 As Integer = 11
    Const C_担当者変更 As Integer = 91
    Const C_クラス As Integer = 12
    Const C_委託 As Integer = 13
    Const C_レポート As Integer = 14
    Const C_レジ As Integer = 15
    ''
    Const C_チェック1 As Integer = 1
    ''' <summary>
    ''' Slot numbers for the check-box, radio and report-header arrays; subXml_to_項目Data fills only
    ''' these slots, starting at 1.
    ''' </summary>
    Const C_チェック2 As Integer = 2
    ''
    Const C_ラジオ1 As Integer = 1
    Const C_ラジオ2 As Integer = 2
    ''
    Const C_ヘッダー1 As Integer = 1
    Const C_ヘッダー2 As Integer = 2
    Const C_ヘッダー3 As Integer = 3
    Const C_ヘッダー4 As Integer = 4
    ''
    Const C_基本 As Integer = 0
    Const C_バラ As Integer = 1
    ''
    Dim mstr画面定義_File As String = "\INI\LD1090_ポイント履歴.xml"
    ''' <summary>
    ''' Full path built in subXml_画面定義_Read by prefixing gstrAPL_PATH to the relative name above;
    ''' Shown hands only the relative name to the dialog.
    ''' </summary>
    Dim mstrXml画面定義_File As String
    ''' <summary>
    ''' Used both to read and to write the definition file, so the Japanese defaults written by
    ''' subXML_NoFile come back unchanged when read.
    ''' </summary>
    Dim Shift_JIS As System.Text.Encoding = System.Text.Encoding.GetEncoding("Shift_JIS")
    ''' <summary>
    ''' Serialised screen definition. Every member except Xmlプリンター is one comma-separated record
    ''' whose field 0 is a placeholder that the converters skip, so real values start at index 1.
    ''' </summary>
    Structure XmlData
        ''' <summary>
        ''' Only a column legend for the item records below; subXml_to_項目Data never converts it.
        ''' </summary>
        Dim Xml名称 As String       '('FORMコントロール初期属性←正規化すべきだが)
        Dim Xmlタイトル As String       'Row.01 複数タイトル記入
        Dim Xml店舗 As String       'Row.02 店舗
        Dim Xml年月 As String       'Row.03 年月
        Dim Xml日付 As String       'Row.04 日付
        Dim Xml大分類 As String        '     大分類
        Dim Xml分類 As String       '     分類
        Dim Xml部門 As String       '     部門
        Dim Xml仕入先 As String       '     仕入先
        Dim Xmlメーカー As String       '     メーカー
        Dim Xml商品 As String       '     商品
        Dim Xml得意先 As String '     得意先
        Dim Xml担当者 As String '     担当者
        Dim Xmlクラス As String '     クラス
        Dim Xml委託 As String '     委託
        Dim Xmlレポート As String '     レポート
        Dim Xmlレジ As String '     レジ番号
        Dim Xmlチェック1 As String       'チェックボックス
        Dim Xmlチェック2 As String       'チェックボックス
        Dim Xmlラジオ1 As String      'ラジオボタン
        Dim Xmlラジオ2 As String      'ラジオボタン
        Dim Xml帳票ヘッダーA As String       '帳票タイトル
        Dim Xml帳票ヘッダーB As String       '帳票タイトル
        Dim Xml帳票ヘッダーC As String       '帳票タイトル
        Dim Xml帳票ヘッダーD As String       '帳票タイトル
        Dim Xmlプリンター As String       'Xmlプリンタ
    End Structure
    Public mXml画面定義 As XmlData = New XmlData
    ''' <summary>
    ''' One serializer for XmlData serves both the read in subXml_画面定義_Read and the first-time write
    ''' in subXML_NoFile.
    ''' </summary>
    Dim serializer As New System.Xml.Serialization.XmlSerializer(GetType(XmlData))
    ''' <summary>
    ''' Row count left in gdtbMain after subプリント実行処理; every output branch of gFrmプリント範囲_Out goes on
    ''' only when it is above zero.
    ''' </summary>
    Dim mdecRec_Cnt As Decimal = 0
    Dim mdecRec_Cnt_M As Decimal = 0
    Dim mdecRec_Cnt_T As Decimal = 0
    ''' <summary>
    ''' Raw command line, set in Load before the definition file is read, because subXml_to_項目Data
    ''' splits it into gudtCommandData as its last step.
    ''' </summary>
    Dim mstrCommand As String

    ''' <summary>
    ''' Fills mXml画面定義 from the definition file when it exists, otherwise writes the built-in
    ''' defaults to that path first; in both cases the records are then converted into the global
    ''' arrays.
    ''' </summary>
    Private Sub subXml_画面定義_Read()
        'XmlファイルからXML Serializeを使って読み込む
        'Namespace追加 System.Xml.Serialization
        mstrXml画面定義_File = gstrAPL_PATH & mstr画面定義_File
        If System.IO.File.Exists(mstrXml画面定義_File) Then
            Dim sr As New System.IO.StreamReader(mstrXml画面定義_File, Shift_JIS)
            Try
                ' Any exception from deserialising or from the conversions that follow (for
                ' example a non-numeric field reaching CInt) lands in the Catch, which shows the
                ' read-error message and closes the form; the no-file branch below has no such
                ' handler.
                Me.mXml画面定義 = CType(serializer.Deserialize(sr), XmlData)
                sr.Close()
                subXml_to_項目Data()
            Catch ex As Exception
                With gobjCommDB
                    If .FncGET_MSG(90, 90) Then    'ファイルの読み込みエラー
                        MsgBox(.mstrMsg_1)
                    End If
                End With
                sr.Close()
                Me.Close()
                Exit Sub
            End Try
        Else
            subXML_NoFile()
            subXml_to_項目Data()
        End If
    End Sub

    ''' <summary>
    ''' Builds the built-in definition and saves it, so later starts read the file instead. Item
    ''' records follow the legend in Xml名称; the store record, for example, yields Flag 1, Key 3,
    ''' position 220,110, range 0 to 99999, 5 bytes and CopyFlag 1 once its zero-padded fields pass
    ''' through CInt and CLng.
    ''' </summary>
    Private Sub subXML_NoFile()
        '
        '初回ファイル書き込み
        '[Form] Dummy必須　読み込み時にDummyをのけて項目定義する
        With mXml画面定義
            '
            .Xml名称 = _
 "Dummy,Name           ,Flag,Key,PosX,PosY,Inde,Tabs,Home,Order,Note,NoteContents          ,ToTxtFlag,InitFrom,     InitTo       ,NnsMaxByte,CopyFlag,Memo1                                                      ,Meno2             ,"
            ' Field 17 (Memo1) of this record is the report title: Shown trims it into
            ' gHeaderTitle, which also names the CSV and PDF files and heads the CSV.
            .Xmlタイトル = _
 "Dummy,           ,0000,000,0000,0000,0000,0000,0999,00000,0000,                      ,000000000,0000000000000,0000000000000,0000000000,00000000,ポイント履歴                                    ,                  ,"
            ' Field 2 is the item's flag; sub集計合計_共通項目作成 adds a filter for an item only when this
            ' flag is 1, as it is here and for 得意先, but not for 担当者 or レジ.
            .Xml店舗 = _
 "Dummy,店舗コード*:   ,0001,003,0220,0110,0001,0001,0003,00001,0000,店舗                  ,000000001,0000000000000,0000000099999,0000000005,00000001,店舗を設定してください。　０－９９９９９                   ,                  ,"
            .Xml年月 = _
 "Dummy,基準年月*:     ,0000,000,0220,0176,0000,0001,0900,00000,0002,年月                  ,000000001,0000000000000,0000000999999,0000000008,00000000,年月を設定してください。                                   ,                  ,"
            .Xml日付 = _
 "Dummy,基準日付*:     ,0001,001,0220,0160,0002,0001,0900,00000,0002,日付                  ,000000001,0000000000000,0000099999999,0000000010,00000000,日付を設定してください。                                   ,                  ,"
            .Xml大分類 = _
 "Dummy,大分類*:     ,0000,004,0220,0234,0000,0000,0007,00000,0000,大分類                ,000000001,0000000000000,0000000009999,0000000004,00000001,大分類を設定してください。　０－９９９９                   ,                  ,"
            .Xml分類 = _
 "Dummy,分類*:         ,0000,005,0220,0286,0000,0000,0006,00000,0000,分類                  ,000000001,0000000000000,0000000009999,0000000004,00000001,分類を設定してください。　０－９９９９                     ,                  ,"
            .Xml部門 = _
 "Dummy,部門*:         ,0000,006,0220,0336,0000,0000,0005,00001,0000,部門                  ,000000001,0000000000000,0000000009999,0000000004,00000001,部門を設定してください。　０－９９９９                     ,                  ,"
            .Xml仕入先 = _
 "Dummy,仕入先*:     ,0000,007,0220,0386,0000,0001,0008,00001,0000,仕入先                ,000000001,0000000000000,0000000999999,0000000006,00000001,仕入先を設定してください。　０－９９９９９９               ,                  ,"
            .Xmlメーカー = _
 "Dummy,メーカー*: ,0000,008,0220,0442,0000,0001,0009,00001,0000,メーカー              ,000000001,0000000000000,0000999999999,0000000009,00000001,メーカーを設定してください。　０－９９９９９９９９９       ,                  ,"
            .Xml商品 = _
 "Dummy,商品*:         ,0000,010,0220,0498,0000,0001,0101,00001,0000,商品　　              ,000000001,0000000000000,0999999999999,0000000013,00000001,商品を設定してください。　０－９９９９９９９９９           ,                  ,"
            .Xml得意先 = _
 "Dummy,得意先*:     ,0001,012,0220,0210,0003,0001,0022,00001,0000,得意先　              ,000000001,0000000000000,0999999999999,0000000013,00000001,得意先を設定してください。　０－９９９９９９９９９         ,                  ,"
            .Xml担当者 = _
 "Dummy,担当者*:   　,0000,011,0220,0234,0000,0001,0014,00001,0000,担当者　　            ,000000001,0000000000000,0000000099999,0000000005,00000001,担当者を設定してください。　０－９９９９９９９９９         ,                  ,"
            .Xmlクラス = _
 "Dummy,クラス*:   　,0000,009,0220,0498,0000,0001,0023,00001,0000,クラス　　            ,000000001,0000000000000,0000000009999,0000000004,00000001,クラスを設定してください。　０－９９９９                   ,                  ,"
            .Xml委託 = _
 "Dummy,委託   :     　,0000,019,0220,0554,0000,0001,0999,00001,0000,委託　　　            ,000000001,0000000000000,0000000000009,0000000001,00000001,委託を設定してください。　０－９  　　               　　　,                  ,"
            .Xmlレポート = _
 "Dummy,レポート : ,0000,015,0220,0582,0000,0001,0999,00001,0000,レポート　            ,000000001,0000000000000,0000000009999,0000000004,00000001,レポート番号を設定してください。　０－９９９９  　　       ,                  ,"
            .Xmlレジ = _
 "Dummy,レジ番号 :     ,0000,020,0220,0480,0000,0001,0999,00001,0000,レジ番号　            ,000000001,0000000000000,0000000009999,0000000004,00000001,レジ番号を設定してください。　０－９９９９  　　      　　 ,                  ,"
            ' Check-box and radio records hold group flag, group caption, X, Y, width and height
            ' at fields 1 to 6, then six boxes of flag, X, Y and caption at fields 7 to 30, so 31
            ' fields in all. Group 1 here carries box flags 1 for 個別店舗 and 店舗合計 and 0 for the
            ' rest.
            .Xmlチェック1 = _
 "Dummy,0,プリント店舗,220,410,590,062,1,152,024,個別店舗,1,388,024,店舗合計,0,588,024,box3    ,0,788,024,box4    ,0,588,024,box5    ,0,588,024,box6    ,"
            .Xmlチェック2 = _
 "Dummy,0,プリント店舗,222,400,590,062,1,152,024,個別店舗,1,388,024,店舗合計,0,588,024,box3    ,0,788,024,box4    ,0,588,024,box5    ,0,588,024,box6    ,"
            .Xmlラジオ1 = _
 "　Dummy,0,プリント明細,220,480,590,062,1,152,024,部門別  ,1,388,024,分類別  ,0,588,024,box3    ,0,788,024,box4    ,0,588,024,box5    ,0,588,024,box6    ,"
            ' The group flag of this record is 0, so subCommand_処理 leaves the period options alone
            ' unless the saved file sets it to 1; its six captions end with 期間指定 as option 6.
            .Xmlラジオ2 = _
 "　Dummy,0,期間指定    ,220,114,220,300,1,060,040,日 次   ,1,060,080,週      ,1,060,120,月　次  ,1,060,160,４半期  ,1,060,200,年　次  ,1,060,240,期間指定,"
            '
            .Xml帳票ヘッダーA = _
                "Dummy,日売上,週売上,月売上,9999/99/99,9999/99/99-9999/99/99,9999/99/99-9999/99/99,部門,部門名称,売上点数,売上金額,構成比,前年比,売上点数,売上金額,構成比,前年比,売上点数,売上金額,構成比,前年比,,,,,,,,,,,,"
            ' Header records are read at fields 1 to 30, so each must split into at least 31
            ' pieces; the trailing empty fields keep every record long enough.
            .Xml帳票ヘッダーB = _
                "Dummy,    ,        ,         ,        ,        ,      ,      ,        ,        ,      ,      ,        ,        ,      ,      ,,,,,,,,,,,,,,,,,"
            .Xml帳票ヘッダーC = _
                "Dummy,部門,部門名称,売上点数,売上金額,構成比,前年比,売上点数,売上金額,構成比,前年比,売上点数,売上金額,構成比,前年比,,,,,,,,,,,,,,,,,,"
            .Xml帳票ヘッダーD = _
                "Dummy,,,,,,,,,,,,,,,,,,,,,,,,,,,,,,,,,,,"
            ' Empty by default; Shown puts a printer name into header slot 11 only when this is
            ' non-blank.
            .Xmlプリンター = _
            ""

        End With

        'Xmlファイルに書き出し
        Dim objStreamWriter As New System.IO.StreamWriter(mstrXml画面定義_File, False, Shift_JIS)
        serializer.Serialize(objStreamWriter, mXml画面定義)
        objStreamWriter.Close()
    End Sub
    ''' <summary>
    ''' Splits each record on commas and stores it at its slot, with the title record going to item
    ''' row 0. Split keeps empty fields, so every position stays fixed even when a value is blank.
    ''' </summary>
    Private Sub subXml_to_項目Data()

        '各項目定義変換処理
        '
        gudt項目Data(0).mintHome = C_レポート
        Dim strData_Head() As String
        strData_Head = Split(Me.mXml画面定義.Xmlタイトル, ",")             'タイトル
        sub各項目定義変換処理(strData_Head, 0)
        strData_Head = Split(Me.mXml画面定義.Xml店舗, ",")            '店舗
        sub各項目定義変換処理(strData_Head, C_店舗)
        strData_Head = Split(Me.mXml画面定義.Xml年月, ",")            '年月
        sub各項目定義変換処理(strData_Head, C_年月)
        strData_Head = Split(Me.mXml画面定義.Xml日付, ",")            '日付
        sub各項目定義変換処理(strData_Head, C_日付)

        strData_Head = Split(Me.mXml画面定義.Xml大分類, ",")          '大分類
        sub各項目定義変換処理(strData_Head, C_大分)
        strData_Head = Split(Me.mXml画面定義.Xml分類, ",")            '分類
        sub各項目定義変換処理(strData_Head, C_分類)
        strData_Head = Split(Me.mXml画面定義.Xml部門, ",")            '部門
        sub各項目定義変換処理(strData_Head, C_部門)
        strData_Head = Split(Me.mXml画面定義.Xml仕入先, ",")         '仕入先
        sub各項目定義変換処理(strData_Head, C_仕入先)
        strData_Head = Split(Me.mXml画面定義.Xmlメーカー, ",")       'メーカー
        sub各項目定義変換処理(strData_Head, C_メーカー)
        strData_Head = Split(Me.mXml画面定義.Xml商品, ",")           '商品
        sub各項目定義変換処理(strData_Head, C_商品)
        strData_Head = Split(Me.mXml画面定義.Xml得意先, ",")            '得意先
        sub各項目定義変換処理(strData_Head, C_得意先)
        strData_Head = Split(Me.mXml画面定義.Xml担当者, ",")            '担当者
        sub各項目定義変換処理(strData_Head, C_担当者)
        strData_Head = Split(Me.mXml画面定義.Xmlクラス, ",")            'クラス
        sub各項目定義変換処理(strData_Head, C_クラス)
        strData_Head = Split(Me.mXml画面定義.Xml委託, ",")            '委託
        sub各項目定義変換処理(strData_Head, C_委託)
        strData_Head = Split(Me.mXml画面定義.Xmlレポート, ",")         'レポート
        sub各項目定義変換処理(strData_Head, C_レポート)
        strData_Head = Split(Me.mXml画面定義.Xmlレジ, ",")         'レジ
        sub各項目定義変換処理(strData_Head, C_レジ)
        '
        strData_Head = Split(Me.mXml画面定義.Xmlチェック1, ",")  'チェックボックス
        subチェックボックス定義変換処理(strData_Head, C_チェック1)
        strData_Head = Split(Me.mXml画面定義.Xmlチェック2, ",")  'チェックボックス
        subチェックボックス定義変換処理(strData_Head, C_チェック2)
        '
        strData_Head = Split(Me.mXml画面定義.Xmlラジオ1, ",")  'Xmlラジオ1
        subラジオボックス定義変換処理(strData_Head, C_ラジオ1)
        strData_Head = Split(Me.mXml画面定義.Xmlラジオ2, ",")  'Xmlラジオ2
        subラジオボックス定義変換処理(strData_Head, C_ラジオ2)
        '
        strData_Head = Split(Me.mXml画面定義.Xml帳票ヘッダーA, ",")  'Xml帳票ヘッダーA
        sub帳票ヘッダー項目定義変換処理(strData_Head, C_ヘッダー1)
        strData_Head = Split(Me.mXml画面定義.Xml帳票ヘッダーB, ",")  'Xml帳票ヘッダーB
        sub帳票ヘッダー項目定義変換処理(strData_Head, C_ヘッダー2)
        strData_Head = Split(Me.mXml画面定義.Xml帳票ヘッダーC, ",")  'Xml帳票ヘッダーC
        sub帳票ヘッダー項目定義変換処理(strData_Head, C_ヘッダー3)
        strData_Head = Split(Me.mXml画面定義.Xml帳票ヘッダーD, ",")  'Xml帳票ヘッダーD
        sub帳票ヘッダー項目定義変換処理(strData_Head, C_ヘッダー4)
        ' The printer name is taken as one value, without splitting.
        gstrPrinterNm = Me.mXml画面定義.Xmlプリンター        'Xmlプリンタ

        ' Command-line fields are mapped by position into gudtCommandData, see the method below.
        strData_Head = Split(mstrCommand, ",")                       'Ｃｏｍｍｏｎ
        subＣｏｍｍａｎｄ項目定義変換処理(strData_Head)
    End Sub
    ''******************************************************************************
    ''　処理概要　コマンド項目定義処理
    ''******************************************************************************
    Private Sub subＣｏｍｍａｎｄ項目定義変換処理(ByVal strData() As String)
        ' Stores up to five command-line fields in gudtCommandData(1) to (5) by position; fields
        ' beyond the fifth are ignored and slots past the last field given keep what they held.
        ' The first field drives subCommand_処理, e.g. a leading "3" selects period option 3.
        Dim intI As Integer
        For intI = 0 To strData.GetUpperBound(0)
            Select Case intI
                Case 0
                    gudtCommandData(1).mstrCommand = strData(0)       'プロセスID
                Case 1
                    gudtCommandData(2).mstrCommand = strData(1)          ' 担当者
                Case 2
                    gudtCommandData(3).mstrCommand = strData(2)          '得意先
                Case 3
                    gudtCommandData(4).mstrCommand = strData(3)          '機能№
                Case 4                                                   '
                    gudtCommandData(5).mstrCommand = strData(4)             '
            End Select
        Next
    End Sub
    ''******************************************************************************
    ''　処理概要　各項目定義変換処理
    ''******************************************************************************
    Private Sub sub帳票ヘッダー項目定義変換処理(ByVal strData() As String, ByVal intI As Integer)

        ' Copies fields 1 to 30 into the thirty header names of slot intI; a record shorter than
        ' 31 fields throws IndexOutOfRangeException here.
        With gudt帳票ヘッダー項目Data(intI)
            .mstrHeaderNm1 = strData(1)
            .mstrHeaderNm2 = strData(2)
            .mstrHeaderNm3 = strData(3)
            .mstrHeaderNm4 = strData(4)
            .mstrHeaderNm5 = strData(5)
            .mstrHeaderNm6 = strData(6)
            .mstrHeaderNm7 = strData(7)
            .mstrHeaderNm8 = strData(8)
            .mstrHeaderNm9 = strData(9)
            .mstrHeaderNm10 = strData(10)
            .mstrHeaderNm11 = strData(11)
            .mstrHeaderNm12 = strData(12)
            .mstrHeaderNm13 = strData(13)
            .mstrHeaderNm14 = strData(14)
            .mstrHeaderNm15 = strData(15)
            .mstrHeaderNm16 = strData(16)
            .mstrHeaderNm17 = strData(17)
            .mstrHeaderNm18 = strData(18)
            .mstrHeaderNm19 = strData(19)
            .mstrHeaderNm20 = strData(20)
            .mstrHeaderNm21 = strData(21)
            .mstrHeaderNm22 = strData(22)
            .mstrHeaderNm23 = strData(23)
            .mstrHeaderNm24 = strData(24)
            .mstrHeaderNm25 = strData(25)
            .mstrHeaderNm26 = strData(26)
            .mstrHeaderNm27 = strData(27)
            .mstrHeaderNm28 = strData(28)
            .mstrHeaderNm29 = strData(29)
            .mstrHeaderNm30 = strData(30)
        End With

    End Sub
    ''' <summary>
    ''' Loads one check-box group: flag, caption, position and size, then flag, X, Y and caption for
    ''' each of six boxes. CInt reads zero-padded text such as "062" as 62, CBool reads "1" as True
    ''' and "0" as False, and a non-numeric field throws InvalidCastException.
    ''' </summary>
    Private Sub subチェックボックス定義変換処理(ByVal strData() As String, ByVal intI As Integer)

        With gudtチェックボックス項目Data(intI)
            .mintFlag = CInt(strData(1))
            .mstrGbxNm = strData(2)
            .mintLocationX = CInt(strData(3))
            .mintLocationY = CInt(strData(4))
            .mintSizeWidth = CInt(strData(5))
            .mintSizeHeight = CInt(strData(6))
            .mblnchkNm1Flag = CBool(strData(7))
            .mintchkNm1_X = CInt(strData(8))
            .mintchkNm1_Y = CInt(strData(9))
            .mstrchkNm1 = strData(10)
            .mblnchkNm2Flag = CBool(strData(11))
            .mintchkNm2_X = CInt(strData(12))
            .mintchkNm2_Y = CInt(strData(13))
            .mstrchkNm2 = strData(14)
            .mblnchkNm3Flag = CBool(strData(15))
            .mintchkNm3_X = CInt(strData(16))
            .mintchkNm3_Y = CInt(strData(17))
            .mstrchkNm3 = strData(18)
            .mblnchkNm4Flag = CBool(strData(19))
            .mintchkNm4_X = CInt(strData(20))
            .mintchkNm4_Y = CInt(strData(21))
            .mstrchkNm4 = strData(22)
            .mblnchkNm5Flag = CBool(strData(23))
            .mintchkNm5_X = CInt(strData(24))
            .mintchkNm5_Y = CInt(strData(25))
            .mstrchkNm5 = strData(26)
            .mblnchkNm6Flag = CBool(strData(27))
            .mintchkNm6_X = CInt(strData(28))
            .mintchkNm6_Y = CInt(strData(29))
            .mstrchkNm6 = strData(30)
        End With

    End Sub
    ''' <summary>
    ''' Same field layout as the check-box records, stored in gudtラジオボックス項目Data; subCommand_処理 later
    ''' reads group 2's flag and sets one of its six check marks.
    ''' </summary>
    Private Sub subラジオボックス定義変換処理(ByVal strData() As String, ByVal intI As Integer)

        With gudtラジオボックス項目Data(intI)
            .mintFlag = CInt(strData(1))
            .mstrGbxNm = strData(2)
            .mintLocationX = CInt(strData(3))
            .mintLocationY = CInt(strData(4))
            .mintSizeWidth = CInt(strData(5))
            .mintSizeHeight = CInt(strData(6))
            .mblnchkNm1Flag = CBool(strData(7))
            .mintchkNm1_X = CInt(strData(8))
            .mintchkNm1_Y = CInt(strData(9))
            .mstrchkNm1 = strData(10)
            .mblnchkNm2Flag = CBool(strData(11))
            .mintchkNm2_X = CInt(strData(12))
            .mintchkNm2_Y = CInt(strData(13))
            .mstrchkNm2 = strData(14)
            .mblnchkNm3Flag = CBool(strData(15))
            .mintchkNm3_X = CInt(strData(16))
            .mintchkNm3_Y = CInt(strData(17))
            .mstrchkNm3 = strData(18)
            .mblnchkNm4Flag = CBool(strData(19))
            .mintchkNm4_X = CInt(strData(20))
            .mintchkNm4_Y = CInt(strData(21))
            .mstrchkNm4 = strData(22)
            .mblnchkNm5Flag = CBool(strData(23))
            .mintchkNm5_X = CInt(strData(24))
            .mintchkNm5_Y = CInt(strData(25))
            .mstrchkNm5 = strData(26)
            .mblnchkNm6Flag = CBool(strData(27))
            .mintchkNm6_X = CInt(strData(28))
            .mintchkNm6_Y = CInt(strData(29))
            .mstrchkNm6 = strData(30)
        End With

    End Sub

    ''' <summary>
    ''' Converts one item record in the legend's order, Name at field 1 through Meno2 at field 18.
    ''' InitFrom and InitTo go through CLng because ranges such as 0999999999999 exceed Integer.
    ''' </summary>
    Private Sub sub各項目定義変換処理(ByVal strData() As String, ByVal intI As Integer)

        With gudt項目Data(intI)
            .mstrName = strData(1)
            .mintFlag = CInt(strData(2))
            .mintKey = CInt(strData(3))
            .mintPosX = CInt(strData(4))
            .mintPosY = CInt(strData(5))
            .mintIndex = CInt(strData(6))
            .mintTabStop = CInt(strData(7))
            .mintHome = CInt(strData(8))
            .mintOrder = CInt(strData(9))
            .mintNoteFlag = CInt(strData(10))
            .mstrNoteContents = strData(11)
            .mintToTxtFlag = CInt(strData(12))
            .mlngInitFrom = CLng(strData(13))
            .mlngInitTo = CLng(strData(14))
            .mintNnsMaxByte = CInt(strData(15))
            .mintCopyFlag = CInt(strData(16))
            .mstrMemo1 = strData(17)
            .mstrMemo2 = strData(18)
        End With

    End Sub

    ''' <summary>
    ''' Raised by the dialog after its own start-up. Sets the date range to end today and start
    ''' gintDateHani days earlier, e.g. 7 gives today minus 7 days to today and 0 gives today for
    ''' both. For a single-store setup (gintIni処理店舗 not 99999) it also clears ToTxtFlag on the store
    ''' row and selects the From date text.
    ''' </summary>
    Private Sub gFrmプリント範囲_ShownGo()
        'この処理はFormの初期処理終了後にＣａｌｌされる
        'Form属性を使ってのプログラミングはこの中に入れる。

        With gFrmプリント範囲

            If gintIni処理店舗 <> 99999 Then    '自店舗
                .gudt項目Data(1).mintToTxtFlag = 0
                .txt日付From.SelectAll()
            End If
            .txt日付To.Text = Format(Now, "yyyy/MM/dd")
            .txt日付From.Text = Format(Now.AddDays(gintDateHani * -1), "yyyy/MM/dd")

        End With

    End Sub

    ''' <summary>
    ''' Order matters: common start-up and the connection first, then every helper gets the
    ''' connection and gobjCommDB, then settings are copied into globals, the day-range default is
    ''' read, the command line and definition file are loaded, the accounting start and closing
    ''' values are read, and finally the in-memory tables are defined.
    ''' </summary>
    Private Sub mFrmLD1090_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Version and start-up folder are set before pfc共通開始, so gobjCommDB already knows its path
        ' when common start-up runs.
        gstrVER = "Ver " & Me.ProductVersion
        gstrAPL_PATH = Application.StartupPath()
        gobjCommDB.mstrPATH = gstrAPL_PATH
        ' Failure in common start-up or in opening the database ends the whole program with End
        ' rather than just closing this form.
        If gobjCommDB.pfc共通開始(Nothing) = False Then
            MsgBox("プログラム開始できませんでした。強制終了いたします。")
            End
        Else
            ' If mcnnMate is already open it is reused and handed to gobjCommDB, and mblnDBOpen is
            ' False so FormClosed will not close it.
            If mcnnMate.State = ConnectionState.Closed Then
                If gobjCommDB.pfcDBOpen = False Then
                    MsgBox("データベースに接続できませんでした。強制終了いたします。")
                    End
                Else
                    mcnnMate = gobjCommDB.mcnnMate
                    mblnDBOpen = True
                End If
            Else
                gobjCommDB.mcnnMate = mcnnMate
                mblnDBOpen = False
            End If
        End If

        ' Every helper object and both work forms share the one connection; a helper added here
        ' also needs its mobjcommDB set below.
        gobjTenpo.mcnnMate = gobjCommDB.mcnnMate
        gobjDbnri.mcnnMate = gobjCommDB.mcnnMate
        gobjBunri.mcnnMate = gobjCommDB.mcnnMate
        gobjBumon.mcnnMate = gobjCommDB.mcnnMate
        gobjTanto.mcnnMate = gobjCommDB.mcnnMate
        gobjSiire.mcnnMate = gobjCommDB.mcnnMate
        gobjMaker.mcnnMate = gobjCommDB.mcnnMate
        gobjSyohn.mcnnMate = gobjCommDB.mcnnMate
        gobjKmf.mcnnMate = gobjCommDB.mcnnMate
        gobjClass.mcnnMate = gobjCommDB.mcnnMate
        gobjEigyo.mcnnMate = gobjCommDB.mcnnMate
        gobjSname.mcnnMate = gobjCommDB.mcnnMate
        gobjRegmf.mcnnMate = gobjCommDB.mcnnMate
        gobjSystm.mcnnMate = gobjCommDB.mcnnMate
        gFrmMs_Get.mcnnMate = gobjCommDB.mcnnMate
        gFrm集計合計.gcnnMate = gobjCommDB.mcnnMate
        gFrmプリント範囲.mcnnMate = gobjCommDB.mcnnMate

        gobjTenpo.mobjcommDB = gobjCommDB
        gobjDbnri.mobjcommDB = gobjCommDB
        gobjBunri.mobjcommDB = gobjCommDB
        gobjBumon.mobjcommDB = gobjCommDB
        gobjTanto.mobjcommDB = gobjCommDB
        gobjSiire.mobjcommDB = gobjCommDB
        gobjMaker.mobjcommDB = gobjCommDB
        gobjRegmf.mobjcommDB = gobjCommDB
        gobjSystm.mobjcommDB = gobjCommDB
        gobjSyohn.mobjcommDB = gobjCommDB
        gobjKmf.mobjcommDB = gobjCommDB
        gobjClass.mobjcommDB = gobjCommDB
        gobjEigyo.mobjcommDB = gobjCommDB
        gobjSname.mobjcommDB = gobjCommDB
        gFrm集計合計.gobjCommDB = gobjCommDB
        gFrmプリント範囲.gobjCommDB = gobjCommDB

        '共通関数から移動
        gobjCommDB.pfcGetSysdate()
        ' Start date and time are read from gobjCommDB right after pfcGetSysdate.
        gintSTART_Date = gobjCommDB.mintSYSDATE
        gintSTART_Time = gobjCommDB.mintSYSDATE_Time

        ' Copies the start-up settings into globals used elsewhere; FormClosed writes only the
        ' staff number, staff level and last CSV folder back.
        gintIni会社 = gobjCommDB.Xml初期設定.Xml会社
        gintIni店舗 = gobjCommDB.Xml初期設定.Xml店舗
        gstrIni名称 = gobjCommDB.Xml初期設定.Xml名称
        gintIni端末 = gobjCommDB.Xml初期設定.Xml端末
        gstrIni端末名称 = gobjCommDB.Xml初期設定.Xml端末名称
        glngIni担当者 = gobjCommDB.Xml初期設定.Xml担当者
        gintInt複数起動 = gobjCommDB.Xml初期設定.Xml複数起動
        gstrIniオラクル = gobjCommDB.Xml初期設定.Xmlオラクル
        gstrIniCSV_READ_PATH = gobjCommDB.Xml初期設定.XmlCSV_READ_PATH
        gstrIniCSV_READ_PATHLast = gobjCommDB.Xml初期設定.XmlCSV_READ_PATHLast
        gintIniCSV_READ_Last = gobjCommDB.Xml初期設定.XmlCSV_READ_Last
        gstrIniCSV_WRITE_PATH = gobjCommDB.Xml初期設定.XmlCSV_WRITE_PATH
        gstrIniCSV_WRITE_PATHLast = gobjCommDB.Xml初期設定.XmlCSV_WRITE_PATHLast
        gintIniCSV_WRITE_Last = gobjCommDB.Xml初期設定.XmlCSV_WRITE_Last
        gstrIniEXCEL_PATH = gobjCommDB.Xml初期設定.XmlEXCEL_PATH
        gstrIniPDF_PATH = gobjCommDB.Xml初期設定.XmlPDF_PATH
        gstrIniLOG_PATH = gobjCommDB.Xml初期設定.XmlLOG_PATH
        gstrIniLOG = gobjCommDB.Xml初期設定.XmlLOG
        gintIni端末Level = gobjCommDB.Xml初期設定.Xml端末Level
        gintIni担当Level = gobjCommDB.Xml初期設定.Xml担当Level
        gintIniメンテMode = gobjCommDB.Xml初期設定.XmlメンテMode
        gblnIni実行chk = gobjCommDB.Xml初期設定.Xml実行チェック
        gintIniSuperPassWord = gobjCommDB.Xml初期設定.XmlSuperPassWord
        gintIniPrintNo = gobjCommDB.Xml初期設定.XmlPrintNo
        gintIni検索 = gobjCommDB.Xml初期設定.Xml検索
        gintIni処理店舗 = gobjCommDB.Xml初期設定.Xml処理店舗
        gstrIniプリンター = gobjCommDB.Xml初期設定.Xmlプリンター
        gintIni週開始曜日 = gobjCommDB.Xml初期設定.Xml週開始曜日
        gintIniTotalPage = gobjCommDB.Xml初期設定.XmlTotalPage

        ' Defaults to 0 and is replaced by VALUE1 of the その他名 entry for this company with keys 999
        ' and 148 when that lookup succeeds; ShownGo uses it as the default date span.
        gintDateHani = 0
        With gobjSname
            '
            Call .subその他名_Clear_All()
            .mudtSNAME(0).mintKAISYA = gintIni会社
            .mudtSNAME(0).mintMAIN = 999
            .mudtSNAME(0).mlngSUB = 148
            '
            If .fncその他名_get = True Then
                gintDateHani = CInt(.mudtSNAME(0).mdecVALUE1)
            End If
        End With
        '
        Me.mstrCommand = Command()
        ' Runs after mstrCommand is set, because its conversion step ends by splitting the command
        ' line.
        Call subXml_画面定義_Read()
        '-------------------------------------------------------------------------------
        'システムテーブル読込み
        '-------------------------------------------------------------------------------
        With gobjSystm
            ' gint期首 and gint締日 are taken from the system row looked up for this company.
            .subシステム_Clear_All()                                                    'システムテーブル情報クリア
            .mudtSYSTM(0).mintKAISYA = gintIni会社                                      '会社ＣＯＤ初期値
            .fncシステム_get()
            gint期首 = .mudtSYSTM(0).mintHAJIME                                          '会計期首
            gint締日 = .mudtSYSTM(0).mintSIME                                           '会計締日
        End With

        ' Defines the columns of gdtbMain and gdtbKyaku; later report runs reuse this schema and
        ' only clear or replace rows.
        Call subMainDataTable_Set()
    End Sub


    ''' <summary>
    ''' Sets up the range dialog, shows it modally and closes this form when it returns; every
    ''' report command is handled through the Frmプリント範囲_Out event while the dialog is open.
    ''' </summary>
    Private Sub FrmLD1090_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Shown
        ''******************************************************************************
        ''　処理区分：Frmプリント範囲初期表示
        ''******************************************************************************
        With gFrmプリント範囲
            '************
            'イベント作成
            '************
            AddHandler .Frmプリント範囲_Out, AddressOf gFrmプリント範囲_Out
            ' Handlers are attached before ShowDialog so the dialog's start-up callback and key
            ' events reach this form.
            AddHandler .Frmプリント範囲_ShownGo, AddressOf gFrmプリント範囲_ShownGo
            .mstr画面定義_File = Me.mstr画面定義_File
            ' The dialog receives the definition arrays built by subXml_to_項目Data and the
            ' command-line fields.
            ReDim .gudtCommandData(gudtCommandData.Length)
            .gudtCommandData = gudtCommandData                'Ｃｏｍｍａｎｄ項目定義
            ReDim .gudtチェックボックス項目Data(gudtチェックボックス項目Data.Length)
            .gudtチェックボックス項目Data = gudtチェックボックス項目Data   'チェックボックス項目定義
            ReDim .gudtラジオボックス項目Data(gudtラジオボックス項目Data.Length)
            .gudtラジオボックス項目Data = gudtラジオボックス項目Data  'ラジオボックス項目定義
            ReDim .gudt項目Data(gudt項目Data.Length)
            .gudt項目Data = gudt項目Data
            ' Title example: Memo1 "ポイント履歴" followed by padding trims to "ポイント履歴"; the caption
            ' also strips full- and half-width spaces and puts gstrPGMID in front.
            gHeaderTitle = gudt項目Data(0).mstrMemo1.TrimEnd        'Title設定
            .Text = gstrPGMID & Replace(Replace(gHeaderTitle, "　", ""), " ", "")

            .CntHP.mcntHP_Init()
            .CntHP.mcntHP_NAME(0) = gHeaderTitle
            .CntHP.mcntHP_NAME(1) = gstrIni名称

            .CntHP.mcntHP_NAME(2) = gstrVER
            .CntHP.mcntHP_NAME(3) = "店舗番号:"
            .CntHP.mcntHP_NAME(4) = Format(gintIni店舗, "####0")

            .CntHP.mcntHP_NAME(5) = "端末番号:"
            .CntHP.mcntHP_NAME(6) = Format(gintIni端末, "####0")

            .CntHP.mcntHP_NAME(7) = "担当者:"
            .CntHP.mcntHP_NAME(8) = Format(glngIni担当者, "####0")
            ' The printer name from the definition reaches header slot 11 only when it is
            ' non-blank.
            If Len(mXml画面定義.Xmlプリンター.Trim) > 0 Then
                .CntHP.mcntHP_NAME(11) = mXml画面定義.Xmlプリンター
            End If
            .CntHP.mcntHP_Disp()



            ' Panel flags set how each key is drawn; 中止, 担当者 and 設定 start inactive here.
            .CntFP.mcntFP_Init()
            .CntFP.mcntFPintF_FUNC(0) = True
            .CntFP.mcntFPintF_FUNC(C_F終了) = True
            .CntFP.mcntFPstrL_NAME(C_F終了) = "F1"
            .CntFP.mcntFPstrB_NAME(C_F終了) = "終了"
            .CntFP.mcntFPcolBColor(C_F終了) = Color.LightCoral
            .CntFP.mcntFPcolFColor(C_F終了) = Color.Black

            .CntFP.mcntFPintF_FUNC(C_F中止) = False
            .CntFP.mcntFPstrL_NAME(C_F中止) = "F3"
            .CntFP.mcntFPstrB_NAME(C_F中止) = "中止"
            .CntFP.mcntFPcolBColor(C_F中止) = Color.LightPink
            .CntFP.mcntFPcolFColor(C_F中止) = Color.Red

            .CntFP.mcntFPintF_FUNC(C_F印刷) = True
            .CntFP.mcntFPstrL_NAME(C_F印刷) = "F5"
            .CntFP.mcntFPstrB_NAME(C_F印刷) = "表示"
            .CntFP.mcntFPcolBColor(C_F印刷) = gcolB表示
            .CntFP.mcntFPcolFColor(C_F印刷) = gcolF表示

            .CntFP.mcntFPintF_FUNC(C_F即印刷) = True
            .CntFP.mcntFPstrL_NAME(C_F即印刷) = "F6"
            .CntFP.mcntFPstrB_NAME(C_F即印刷) = "即印字"
            .CntFP.mcntFPcolBColor(C_F即印刷) = gcolB即印字
            .CntFP.mcntFPcolFColor(C_F即印刷) = gcolF即印字


            .CntFP.mcntFPintF_FUNC(C_FＰＤＦ) = True
            .CntFP.mcntFPstrL_NAME(C_FＰＤＦ) = "F7"
            .CntFP.mcntFPstrB_NAME(C_FＰＤＦ) = "ＰＤＦ"
            .CntFP.mcntFPcolBColor(C_FＰＤＦ) = gcolBＰＤＦ
            .CntFP.mcntFPcolFColor(C_FＰＤＦ) = gcolFＰＤＦ

            .CntFP.mcntFPintF_FUNC(C_FＣＳＶ) = True
            .CntFP.mcntFPstrL_NAME(C_FＣＳＶ) = "F8"
            .CntFP.mcntFPstrB_NAME(C_FＣＳＶ) = "ＣＳＶ"
            .CntFP.mcntFPcolBColor(C_FＣＳＶ) = gcolBＣＳＶ
            .CntFP.mcntFPcolFColor(C_FＣＳＶ) = gcolFＣＳＶ

            .CntFP.mcntFPintF_FUNC(C_F担当) = False
            .CntFP.mcntFPstrL_NAME(C_F担当) = "F1 "
            .CntFP.mcntFPstrB_NAME(C_F担当) = "担当者"
            .CntFP.mcntFPcolBColor(C_F担当) = Color.LightGray
            .CntFP.mcntFPcolFColor(C_F担当) = Color.Black

            .CntFP.mcntFPintF_FUNC(C_F設定) = False
            .CntFP.mcntFPstrL_NAME(C_F設定) = "F5 "
            .CntFP.mcntFPstrB_NAME(C_F設定) = "設定"
            .CntFP.mcntFPcolBColor(C_F設定) = Color.LightGray
            .CntFP.mcntFPcolFColor(C_F設定) = Color.Black

            ' Fkey 1 to 24 first mirror the panel flags; the explicit settings below then turn on
            ' eight keys, including the three the panel left off, before subFkey_Function runs.
            For intC As Integer = 1 To 24
                .Fkey(intC) = .CntFP.mcntFPintF_FUNC(intC)
            Next
            .CntFP.cntsubFP_Disp(1)

            .mblnChk_Cancel = False
            ' Replaces the staff number written above with a zero-padded one, e.g. "42" becomes
            ' "00042".
            .CntHP.mcntHP_NAME(8) = Format(glngIni担当者, "00000")
            .CntHP.mcntHP_Disp()
            .Fkey(C_F終了) = True
            .Fkey(C_F中止) = True
            .Fkey(C_F印刷) = True
            .Fkey(C_F即印刷) = True
            .Fkey(C_FＰＤＦ) = True
            .Fkey(C_FＣＳＶ) = True

            .Fkey(C_F担当) = True
            .Fkey(C_F設定) = True
            .subFkey_Function()
            ' C_店舗 equals C_チェック1 (1), so this sets check-box group 1. A head-office setup (99999)
            ' checks both 個別店舗 and 店舗合計, a single-store setup only 個別店舗; fnc実行条件チェック rejects a run
            ' with neither checked.
            If gintIni処理店舗 = 99999 Then '本部用
                .gudtチェックボックス項目Data(C_店舗).mblnchkNm1_Chk = True
                .gudtチェックボックス項目Data(C_店舗).mblnchkNm2_Chk = True
            Else                            '自店舗
                .gudtチェックボックス項目Data(C_店舗).mblnchkNm1_Chk = True
                .gudtチェックボックス項目Data(C_店舗).mblnchkNm2_Chk = False
            End If

            .gudtラジオボックス項目Data(C_ラジオ1).mblnchkNm1_Chk = True
            ' Runs before ShowDialog so the period option taken from the command line is set when
            ' the dialog opens.
            Call subCommand_処理()
            .ShowDialog()

            ' Reached only after ShowDialog returns, when the user has left the range dialog.
            Me.Enabled = True       'Mono closes no disabled form
            Me.Close()              '画面クローズ
        End With
    End Sub
    Private Sub subCommand_処理()
        With gFrmプリント範囲
            If .gudtラジオボックス項目Data(C_ラジオ2).mintFlag = 1 Then
                If gudtCommandData(1).mstrCommand = Nothing Then
                    .gudtラジオボックス項目Data(C_ラジオ2).mblnchkNm6_Chk = True
                Else
                    If IsNumeric(gudtCommandData(1).mstrCommand) = False Then
                        .gudtラジオボックス項目Data(C_ラジオ2).mblnchkNm6_Chk = True
                    ElseIf CInt(gudtCommandData(1).mstrCommand) = 0 Then
                        .gudtラジオボックス項目Data(C_ラジオ2).mblnchkNm6_Chk = True
                    Else
                        Select Case CInt(gudtCommandData(1).mstrCommand)
                            Case 1
                                .gudtラジオボックス項目Data(C_ラジオ2).mblnchkNm1_Chk = True
                            Case 2
                                .gudtラジオボックス項目Data(C_ラジオ2).mblnchkNm2_Chk = True
                            Case 3
                                .gudtラジオボックス項目Data(C_ラジオ2).mblnchkNm3_Chk = True
                            Case 4
                                .gudtラジオボックス項目Data(C_ラジオ2).mblnchkNm4_Chk = True
                            Case 5
                                .gudtラジオボックス項目Data(C_ラジオ2).mblnchkNm5_Chk = True
                            Case 6
                                .gudtラジオボックス項目Data(C_ラジオ2).mblnchkNm6_Chk = True
                            Case Else
                                .gudtラジオボックス項目Data(C_ラジオ2).mblnchkNm6_Chk = True
                        End Select
                    End If
                End If
            End If
        End With
    End Sub

    ''******************************************************************************
    ''　処理概要　コンストラクタ
    ''******************************************************************************
    Public Sub New()
        MyBase.New()

        'この呼び出しはデザイナで必要です。
        InitializeComponent()

        'InitializeComponent() 呼び出しの後で初期化を追加します。

    End Sub
    ''******************************************************************************
    ''　処理概要　ＣＳＶ書出し
    ''******************************************************************************
    Private Sub subＣＳＶ書出処理()
        ' Asks gobjCommDB for the target file, then writes the title line, the column line and one
        ' line per gdtbMain row. Status 0 proceeds; 1, 2 and any other value only show messages
        ' 21, 22 and 20. On success the folder used becomes gstrIniCSV_WRITE_PATHLast, which
        ' FormClosed saves and which the next export starts from when gintIniCSV_WRITE_Last is 1.
        Dim strFileName As String
        Dim intStatus As Integer

        With gobjCommDB
            If .FncGET_MSG(26, 26) Then
                gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
            End If
        End With
        gFrmプリント範囲.CntFP.cntsubFP_Disp(5)

        gobjCommDB.mstrCSV_Write_Title = Replace(Replace(gHeaderTitle, "　", ""), " ", "") & "ＣＳＶ書出し"
        If gintIniCSV_WRITE_Last = 1 Then
            gobjCommDB.mstrCSV_Write_Path = gstrIniCSV_WRITE_PATHLast
        Else
            gobjCommDB.mstrCSV_Write_Path = gstrIniCSV_WRITE_PATH
        End If
        ' Default file name is the space-stripped title, "_", the program id and ".csv", e.g.
        ' "ポイント履歴_" & gstrPGMID & ".csv".
        gobjCommDB.mstrCSV_Write_Name = Replace(Replace(gHeaderTitle, "　", ""), " ", "") & "_" & gstrPGMID & ".csv"
        gobjCommDB.mstrCSV_Write_Filter = "CSVファイル(*.csv)|*.CSV"
        gobjCommDB.mstrCSV_Write_Filter_Chk = ".CSV"
        gobjCommDB.pfcCSV_Write_Main()
        strFileName = gobjCommDB.mstrCSV_Write_File_Name
        intStatus = gobjCommDB.mintCSV_Write_Status

        If intStatus = 0 Then
            If fncCSV_Write_Head() Then
                If fncCSV_Write_Item() Then
                    With gobjCommDB
                        If .FncGET_MSG(27, 27) Then
                            gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
                        End If
                    End With
                    gFrmプリント範囲.CntFP.cntsubFP_Disp(5)
                    gstrIniCSV_WRITE_PATHLast = gobjCommDB.mstrCSV_Write_Path
                End If
            End If
        ElseIf intStatus = 1 Then
            With gobjCommDB
                If .FncGET_MSG(21, 21) Then
                    gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
                End If
                gFrmプリント範囲.CntFP.cntsubFP_Disp(5)
            End With
        ElseIf intStatus = 2 Then
            With gobjCommDB
                If .FncGET_MSG(22, 22) Then
                    gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
                End If
                gFrmプリント範囲.CntFP.cntsubFP_Disp(5)
            End With
        Else
            With gobjCommDB
                If .FncGET_MSG(20, 20) Then
                    gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
                End If
                gFrmプリント範囲.CntFP.cntsubFP_Disp(5)
            End With
        End If
    End Sub
    ''' <summary>
    ''' Writes the space-stripped title with the program id in brackets, then the column line; False
    ''' is passed only for this first write and True for every later line of the file.
    ''' </summary>
    Private Function fncCSV_Write_Head() As Boolean
        Dim strData As String = Replace(Replace(gHeaderTitle, "　", ""), " ", "") & "(" & gstrPGMID & ")" & vbCrLf

        If gobjCommDB.pfcCSV_Write_Item(gstrPGMID, False, strData) Then
            If fncCSV_Write_Title() Then
                fncCSV_Write_Head = True
            Else
                fncCSV_Write_Head = False
            End If
        Else
            With gobjCommDB
                If .FncGET_MSG(20, 20) Then
                    MsgBox(.mstrMsg_1)
                End If
            End With
            fncCSV_Write_Head = False
        End If
    End Function
    ''' <summary>
    ''' Fourteen column names in the order fncCSV_Write_Item writes them: seven fixed columns up to
    ''' 支払, then seven point columns from 取引前P to 取引後預りP.
    ''' </summary>
    Private Function fncCSV_Write_Title() As Boolean
        Dim strData As String = ""

        strData &= "顧客コード,"
        strData &= "顧客名称,"
        strData &= "No,"
        strData &= "日付,"
        strData &= "店舗,"
        strData &= "買上金額,"
        strData &= "支払,"
        strData &= "取引前P,"
        strData &= "付与P,"
        strData &= "使用P,"
        strData &= "取引後P,"
        strData &= "取引前預りP,"
        strData &= "今回預りP,"
        strData &= "取引後預りP,"
        If gobjCommDB.pfcCSV_Write_Item(gstrPGMID, True, strData) Then
            fncCSV_Write_Title = True
        Else
            With gobjCommDB
                If .FncGET_MSG(20, 20) Then
                    MsgBox(.mstrMsg_1)
                End If
            End With
            fncCSV_Write_Title = False
        End If
    End Function
    ''' <summary>
    ''' Writes one line per gdtbMain row in its sorted order, with the progress bar set to the row
    ''' count and advanced per row. The first seven values are common; the point columns depend on
    ''' TYPE from subgdtbMain_Syori. Stops at the first failed write and returns False; returns True
    ''' otherwise, also for an empty table.
    ''' </summary>
    Private Function fncCSV_Write_Item() As Boolean
        Dim intI As Integer
        Dim dRow As DataRow
        Dim strData As String

        fncCSV_Write_Item = True
        With gFrmプリント範囲
            .CntFP.mcntFPintPbar(0) = gdtbMain.Rows.Count
            .CntFP.mcntFPintPbar(1) = 0
            .CntFP.Refresh()
            For intI = 0 To gdtbMain.Rows.Count - 1
                .CntFP.mcntFPintPbar(1) = intI
                .CntFP.Refresh()
                dRow = gdtbMain.Rows(intI)
                strData = ""
                ' Customer and store names are looked up per row here rather than taken from
                ' gdtbKyaku.
                strData = strData & CStr(CLng(dRow("KYAKU"))) & ","
                strData = strData & gFnc顧客名称取得(CLng(dRow("KYAKU"))) & ","
                strData = strData & CStr(CInt(dRow("NO"))) & ","
                strData = strData & Format(CInt(dRow("DATE")), "0") & ","
                strData = strData & gFnc店舗名称取得(CInt(dRow("TENPO"))) & ","
                strData = strData & Format(CInt(dRow("KINGAKU")), "0") & ","
                ' TENDER counts the tenders folded into the row; any count other than 1 adds " 他"
                ' after the name.
                If CInt(dRow("TENDER")) = 1 Then
                    strData = strData & CStr(dRow("TNAME")) & ","
                Else
                    strData = strData & CStr(dRow("TNAME")) & " 他,"
                End If
                ' Point-column layout by TYPE: 1, 6 and 9 write DATA1, DATA2, DATA4, DATA5 and
                ' three blanks; 4 and 61 add 0, DATA8, DATA8; 5 and 62 add -DATA8, DATA8, 0; 8
                ' adds 0, DATA8, 0; 10 writes DATA1, DATA7, 0, DATA5 and two blanks. Any other
                ' TYPE, including the default 0, writes no point columns.
                Select Case CInt(dRow("TYPE"))
                    Case 1, 6, 9
                        strData = strData & Format(CInt(dRow("DATA1")), "0") & ","
                        strData = strData & Format(CInt(dRow("DATA2")), "0") & ","
                        strData = strData & Format(CInt(dRow("DATA4")), "0") & ","
                        strData = strData & Format(CInt(dRow("DATA5")), "0") & ","
                        strData &= ","
                        strData &= ","
                        strData &= ","
                    Case 4
                        strData = strData & Format(CInt(dRow("DATA1")), "0") & ","
                        strData = strData & Format(CInt(dRow("DATA2")), "0") & ","
                        strData = strData & Format(CInt(dRow("DATA4")), "0") & ","
                        strData = strData & Format(CInt(dRow("DATA5")), "0") & ","
                        strData &= "0,"
                        strData = strData & Format(CInt(dRow("DATA8")), "0") & ","
                        strData = strData & Format(CInt(dRow("DATA8")), "0") & ","
                    Case 5
                        strData = strData & Format(CInt(dRow("DATA1")), "0") & ","
                        strData = strData & Format(CInt(dRow("DATA2")), "0") & ","
                        strData = strData & Format(CInt(dRow("DATA4")), "0") & ","
                        strData = strData & Format(CInt(dRow("DATA5")), "0") & ","
                        ' Worked example for TYPE 5: DATA8 = -30 writes 30 under 取引前預りP, -30 under
                        ' 今回預りP and 0 under 取引後預りP.
                        strData = strData & Format(CInt(dRow("DATA8")) * -1, "0") & ","
                        strData = strData & Format(CInt(dRow("DATA8")), "0") & ","
                        strData &= "0"
                    Case 8
                        strData = strData & Format(CInt(dRow("DATA1")), "0") & ","
                        strData = strData & Format(CInt(dRow("DATA2")), "0") & ","
                        strData = strData & Format(CInt(dRow("DATA4")), "0") & ","
                        strData = strData & Format(CInt(dRow("DATA5")), "0") & ","
                        strData &= "0,"
                        strData = strData & Format(CInt(dRow("DATA8")), "0") & ","
                        strData &= "0,"
                    Case 10
                        strData = strData & Format(CInt(dRow("DATA1")), "0") & ","
                        ' For adjustments DATA7 takes the 付与P position and 使用P is written as 0.
                        strData = strData & Format(CInt(dRow("DATA7")), "0") & ","
                        strData &= "0,"
                        strData = strData & Format(CInt(dRow("DATA5")), "0") & ","
                        strData &= ","
                        strData &= ","
                    Case 61
                        strData = strData & Format(CInt(dRow("DATA1")), "0") & ","
                        strData = strData & Format(CInt(dRow("DATA2")), "0") & ","
                        strData = strData & Format(CInt(dRow("DATA4")), "0") & ","
                        strData = strData & Format(CInt(dRow("DATA5")), "0") & ","
                        strData &= "0,"
                        strData = strData & Format(CInt(dRow("DATA8")), "0") & ","
                        strData = strData & Format(CInt(dRow("DATA8")), "0") & ","
                    Case 62
                        strData = strData & Format(CInt(dRow("DATA1")), "0") & ","
                        strData = strData & Format(CInt(dRow("DATA2")), "0") & ","
                        strData = strData & Format(CInt(dRow("DATA4")), "0") & ","
                        strData = strData & Format(CInt(dRow("DATA5")), "0") & ","
                        strData = strData & Format(CInt(dRow("DATA8")) * -1, "0") & ","
                        strData = strData & Format(CInt(dRow("DATA8")), "0") & ","
                        strData &= "0,"
                End Select
                If gobjCommDB.pfcCSV_Write_Item(gstrPGMID, True, strData) = False Then
                    With gobjCommDB
                        If .FncGET_MSG(20, 20) Then
                            MsgBox(.mstrMsg_1)
                        End If
                    End With
                    fncCSV_Write_Item = False
                    Exit For
                End If
            Next
        End With
    End Function
    ''******************************************************************************
    ''　処理概要　集計用データテーブル定義
    ''******************************************************************************
    Private Sub subMainDataTable_Set()
        ' gdtbMain has a five-column primary key (KYAKU, DATE, TENPO, REG, DENP), so it holds one
        ' row per customer slip and Rows.Find in subRowData_Syori can look it up; UTIME is carried
        ' but not part of the key. Every column has a default so a new row can be read with CInt
        ' before anything is added to it.
        gdtbMain.Clear()
        Dim dtcKey(4) As DataColumn
        dtcKey(0) = gdtbMain.Columns.Add("KYAKU", GetType(Long))
        dtcKey(1) = gdtbMain.Columns.Add("DATE", GetType(Integer))
        dtcKey(2) = gdtbMain.Columns.Add("TENPO", GetType(Integer))
        dtcKey(3) = gdtbMain.Columns.Add("REG", GetType(Integer))
        dtcKey(4) = gdtbMain.Columns.Add("DENP", GetType(Integer))
        gdtbMain.Columns("KYAKU").DefaultValue = 0
        gdtbMain.Columns("DATE").DefaultValue = 0
        gdtbMain.Columns("TENPO").DefaultValue = 0
        gdtbMain.Columns("REG").DefaultValue = 0
        gdtbMain.Columns("DENP").DefaultValue = 0
        gdtbMain.PrimaryKey = dtcKey
        gdtbMain.Columns.Add("UTIME", GetType(Integer))
        gdtbMain.Columns("UTIME").DefaultValue = 0
        gdtbMain.Columns.Add("NO", GetType(Integer))
        gdtbMain.Columns("NO").DefaultValue = 0
        gdtbMain.Columns.Add("KINGAKU", GetType(Decimal))
        gdtbMain.Columns("KINGAKU").DefaultValue = 0
        gdtbMain.Columns.Add("TENDER", GetType(Integer))
        gdtbMain.Columns("TENDER").DefaultValue = 0
        gdtbMain.Columns.Add("TNAME", GetType(String))
        gdtbMain.Columns("TNAME").DefaultValue = ""
        gdtbMain.Columns.Add("TYPE", GetType(Integer))
        gdtbMain.Columns("TYPE").DefaultValue = 0
        gdtbMain.Columns.Add("DATA1", GetType(Integer))
        gdtbMain.Columns("DATA1").DefaultValue = 0
        gdtbMain.Columns.Add("DATA2", GetType(Integer))
        gdtbMain.Columns("DATA2").DefaultValue = 0
        gdtbMain.Columns.Add("DATA4", GetType(Integer))
        gdtbMain.Columns("DATA4").DefaultValue = 0
        gdtbMain.Columns.Add("DATA5", GetType(Integer))
        gdtbMain.Columns("DATA5").DefaultValue = 0
        gdtbMain.Columns.Add("DATA7", GetType(Integer))
        gdtbMain.Columns("DATA7").DefaultValue = 0
        gdtbMain.Columns.Add("DATA8", GetType(Integer))
        gdtbMain.Columns("DATA8").DefaultValue = 0
        gdtbMain.Columns.Add("DATA9", GetType(Integer))
        gdtbMain.Columns("DATA9").DefaultValue = 0
        gdtbMain.Columns.Add("DATA10", GetType(Integer))
        gdtbMain.Columns("DATA10").DefaultValue = 0

        ' One row per customer keyed on KYAKU; subgdtbMain_Syori adds the name on first sight and
        ' overwrites POINT with DATA5 of each row for that customer.
        gdtbKyaku.Clear()
        Dim dtcKeyKyaku(0) As DataColumn
        dtcKeyKyaku(0) = gdtbKyaku.Columns.Add("KYAKU", GetType(Long))
        gdtbKyaku.Columns("KYAKU").DefaultValue = 0
        gdtbKyaku.PrimaryKey = dtcKeyKyaku
        gdtbKyaku.Columns.Add("NAME", GetType(String))
        gdtbKyaku.Columns("NAME").DefaultValue = ""
        gdtbKyaku.Columns.Add("POINT", GetType(Integer))
        gdtbKyaku.Columns("POINT").DefaultValue = 0
    End Sub
    ''' <summary>
    ''' Sorts gFrm集計合計's output by customer, date, time, store, register, slip and GDKUBN by
    ''' importing rows into a clone in view order, then replaces gudtOutTable_1 with the sorted
    ''' copy. Only Type 1 then folds each row into gdtbMain; the sort makes a slip's tenders arrive
    ''' in GDKUBN order, which decides whose name is kept first.
    ''' </summary>
    Private Sub subdtbData_To_dtbMain_Syori(ByVal [Type] As Integer)
        Dim intI As Integer
        Dim intCnt As Integer
        Dim dtbWork As DataTable
        Dim dvwWork As DataView
        Dim drvWork As DataRowView

        With gFrm集計合計
            dvwWork = .gudtOutTable_1.DefaultView
            dtbWork = .gudtOutTable_1.Clone()
            dvwWork.Sort = " GKAYKU,GDATE,GTIME,GTENPO,GREGNO,GDENP,GDKUBN"
            For Each drvWork In dvwWork
                dtbWork.ImportRow(drvWork.Row)
            Next
            .gudtOutTable_1.Clear()
            .gudtOutTable_1 = dtbWork
            Select Case [Type]
                Case 1
                    intCnt = .gudtOutTable_1.Rows.Count
                    For intI = 0 To intCnt - 1
                        subRowData_Syori(1, .gudtOutTable_1.Rows(intI))
                    Next
            End Select
        End With
    End Sub
    ''' <summary>
    ''' Copies one output row into gItemData, then finds the gdtbMain row for its five key values
    ''' and inserts or updates. Rows of the same slip with different GTIME still share one row
    ''' because time is not in the key; the UTIME of the first one is kept.
    ''' </summary>
    Private Sub subRowData_Syori(ByVal intTYpe As Integer, ByVal dROW As DataRow)
        Dim objKey(4) As Object

        gItemData.lngKYAKU = CLng(dROW("GKAYKU"))
        gItemData.intDATE = CInt(dROW("GDATE"))
        gItemData.intUTIME = CInt(dROW("GTIME"))
        gItemData.intTENPO = CInt(dROW("GTENPO"))
        gItemData.intREG = CInt(dROW("GREGNO"))
        gItemData.intDENP = CInt(dROW("GDENP"))
        gItemData.intDKubn = CInt(dROW("GDKUBN"))
        gItemData.intData1 = CInt(dROW("URI_PH_KSUU"))
        gItemData.intData2 = CInt(dROW("URI_PH_KOSU"))
        gItemData.intData4 = CInt(dROW("URI_PH_DKEIS"))
        gItemData.intData5 = CInt(dROW("URI_PH_URKEI"))
        gItemData.intData7 = CInt(dROW("URI_PH_NEBKS"))
        gItemData.intData8 = CInt(dROW("URI_PH_OTAXT"))
        gItemData.intData9 = CInt(dROW("URI_PH_ITAXT"))
        gItemData.intData10 = CInt(dROW("URI_PH_HTAXT"))

        objKey(0) = gItemData.lngKYAKU
        objKey(1) = gItemData.intDATE
        objKey(2) = gItemData.intTENPO
        objKey(3) = gItemData.intREG
        objKey(4) = gItemData.intDENP
        Dim dRowM As DataRow = gdtbMain.Rows.Find(objKey)
        If dRowM Is Nothing Then
            subMain_Insert(intTYpe)
        Else
            subMain_Update(intTYpe, dRowM)
        End If
    End Sub
    ''' <summary>
    ''' Builds the new row from the key values and time, accumulates into it like an existing row,
    ''' and only then adds it; the defaults from subMainDataTable_Set make the first accumulation
    ''' start from 0.
    ''' </summary>
    Private Sub subMain_Insert(ByVal intType As Integer)
        Dim dRowM As DataRow = gdtbMain.NewRow()

        dRowM("KYAKU") = gItemData.lngKYAKU
        dRowM("DATE") = gItemData.intDATE
        dRowM("TENPO") = gItemData.intTENPO
        dRowM("REG") = gItemData.intREG
        dRowM("DENP") = gItemData.intDENP
        dRowM("UTIME") = gItemData.intUTIME
        subMain_Update(intType, dRowM)
        gdtbMain.Rows.Add(dRowM)
    End Sub
    ''' <summary>
    ''' GDKUBN decides what is accumulated: 1 to 20 and 30 to 39 count a tender, take its name from
    ''' gFncSNAME with 7 or 2, and add intData1 to KINGAKU; 28 adds the figures to DATA1 to DATA10;
    ''' other values change nothing. Example: tenders with intData1 1000 then 500 give TENDER 2,
    ''' KINGAKU 1500 and the first name followed by 他; a third tender raises TENDER to 3 without
    ''' changing the name.
    ''' </summary>
    Private Sub subMain_Update(ByVal intType As Integer, ByVal RowM As DataRow)
        Select Case gItemData.intDKubn
            Case 1 To 20
                If CInt(RowM("TENDER")) = 0 Then
                    RowM("TNAME") = gFncSNAME(7, gItemData.intDKubn)
                ElseIf CInt(RowM("TENDER")) = 1 Then
                    RowM("TNAME") = CStr(RowM("TNAME")) & "他"
                End If
                RowM("TENDER") = CInt(RowM("TENDER")) + 1
                RowM("KINGAKU") = CInt(RowM("KINGAKU")) + gItemData.intData1
            Case 30 To 39
                If CInt(RowM("TENDER")) = 0 Then
                    RowM("TNAME") = gFncSNAME(2, gItemData.intDKubn)
                ElseIf CInt(RowM("TENDER")) = 1 Then
                    RowM("TNAME") = CStr(RowM("TNAME")) & "他"
                End If
                RowM("TENDER") = CInt(RowM("TENDER")) + 1
                RowM("KINGAKU") = CInt(RowM("KINGAKU")) + gItemData.intData1
            Case 28
                RowM("DATA1") = CInt(RowM("DATA1")) + gItemData.intData1
                RowM("DATA2") = CInt(RowM("DATA2")) + gItemData.intData2
                RowM("DATA4") = CInt(RowM("DATA4")) + gItemData.intData4
                RowM("DATA5") = CInt(RowM("DATA5")) + gItemData.intData5
                RowM("DATA7") = CInt(RowM("DATA7")) + gItemData.intData7
                RowM("DATA8") = CInt(RowM("DATA8")) + gItemData.intData8
                RowM("DATA9") = CInt(RowM("DATA9")) + gItemData.intData9
                RowM("DATA10") = CInt(RowM("DATA10")) + gItemData.intData10
        End Select
    End Sub
    ''******************************************************************************
    ''　処理概要　プリント実行処理
    ''******************************************************************************
    Private Sub subプリント実行処理()
        ' Three progress steps: clear gdtbMain; run gFrm集計合計 modally with the parameters from
        ' sub集計合計_共通項目作成 and fold its output; then sort, drop rows without point movement and
        ' classify. Sets mdecRec_Cnt, which the callers check before any output; on zero it shows
        ' message 15 and puts focus back on the first range field.
        Dim intI As Integer
        Dim dRow As DataRow
        Dim strSort As String = " KYAKU , DATE , UTIME , TENPO , REG , DENP "
        Dim dtbWork As DataTable
        Dim dvwWork As DataView
        Dim drvWork As DataRowView

        With gFrmプリント範囲
            ' Index 0 is the step total and index 1 the current step, shown with cntsubFP_Disp(6).
            .CntFP.mcntFPintPbar(0) = 3
            .CntFP.mcntFPintPbar(1) = 1
            .CntFP.cntsubFP_Disp(6)
            .CntFP.Refresh()
            With gobjCommDB
                If .FncGET_MSG(37, 37) Then
                    gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
                End If
                gFrmプリント範囲.CntFP.cntsubFP_Disp(5)
            End With
            gdtbMain.Clear()
            .CntFP.mcntFPintPbar(1) = 2
            .CntFP.cntsubFP_Disp(6)
            .CntFP.Refresh()
            With gFrm集計合計
                sub集計合計_共通項目作成()
                .ShowDialog()
                subdtbData_To_dtbMain_Syori(1)
            End With
            .CntFP.mcntFPintPbar(1) = 3
            .CntFP.cntsubFP_Disp(6)
            .CntFP.Refresh()

            '並べ替え
            dvwWork = gdtbMain.DefaultView
            ' Rows are rebuilt in KYAKU, DATE, UTIME, TENPO, REG, DENP order because
            ' subgdtbMain_Syori and the CSV writer walk rows by position; Clone keeps the schema
            ' and primary key, so the next run can still use Rows.Find.
            dtbWork = gdtbMain.Clone()
            dvwWork.Sort = strSort
            For Each drvWork In dvwWork
                dtbWork.ImportRow(drvWork.Row)
            Next
            gdtbMain.Clear()
            gdtbMain = dtbWork

            'ポイント変動なしの行を削除
            For intI = gdtbMain.Rows.Count - 1 To 0 Step -1
                dRow = gdtbMain.Rows(intI)
                ' The loop walks backwards so removing a row does not shift rows not yet checked.
                ' A row is dropped when DATA2, DATA4, DATA7, DATA8, DATA9 and DATA10 are all 0,
                ' e.g. a slip that received only tender rows and no GDKUBN 28 row.
                If CInt(dRow("DATA2")) = 0 And CInt(dRow("DATA4")) = 0 And CInt(dRow("DATA7")) = 0 And CInt(dRow("DATA8")) = 0 And CInt(dRow("DATA9")) = 0 And CInt(dRow("DATA10")) = 0 Then
                    gdtbMain.Rows.Remove(dRow)
                End If
            Next
            subgdtbMain_Syori()

            .CntFP.mcntFPintPbar(1) = 3
            .CntFP.cntsubFP_Disp(6)
            .CntFP.mcntFPstrMsg = ""
            .CntFP.cntsubFP_Disp(5)
            .CntFP.Refresh()
            mdecRec_Cnt = gdtbMain.Rows.Count
            If mdecRec_Cnt = 0 Then
                With gobjCommDB
                    If .FncGET_MSG(15, 15) Then
                        MsgBox(.mstrMsg_1)
                    End If
                End With
                If .txt店舗From.Enabled Then
                    .txt店舗From.Focus()
                Else
                    .txt日付From.Focus()
                End If
            End If
        End With
    End Sub
    ''' <summary>
    ''' Numbers each customer's rows from 1 in sort order, registers the customer in gdtbKyaku, and
    ''' sets TYPE, and for some cases TNAME, TENDER and KINGAKU, from which figures are non-zero;
    ''' fncCSV_Write_Item lays out the point columns by this TYPE.
    ''' </summary>
    Private Sub subgdtbMain_Syori()
        Dim intNo As Integer
        Dim intI As Integer
        Dim lngKyaku As Long
        Dim lngKyakuOld As Long
        Dim objKey(0) As Object
        Dim dRowK As DataRow
        Dim dRow As DataRow

        ' The first row gets No 1 when its KYAKU differs from this start value; later rows restart
        ' at 1 on a new customer and count up otherwise, e.g. customers 5, 5, 8 get 1, 2, 1.
        lngKyakuOld = 99999999999999999
        intNo = 1
        For intI = 0 To gdtbMain.Rows.Count - 1
            dRow = gdtbMain.Rows(intI)
            lngKyaku = CLng(dRow("KYAKU"))
            objKey(0) = lngKyaku
            dRowK = gdtbKyaku.Rows.Find(objKey)
            If dRowK Is Nothing Then
                dRowK = gdtbKyaku.NewRow()
                dRowK("KYAKU") = lngKyaku
                dRowK("NAME") = gFnc顧客名称取得(lngKyaku)
                gdtbKyaku.Rows.Add(dRowK)
            End If
            If lngKyaku <> lngKyakuOld Then
                intNo = 1
            Else
                intNo = intNo + 1
            End If
            dRow("No") = intNo
            ' Overwritten row by row, so POINT ends as DATA5 of the customer's last row in sort
            ' order.
            dRowK("POINT") = CInt(dRow("DATA5"))
            ' TYPE is then chosen by checks in this order, first match wins: DATA4 non-zero gives
            ' 6, 61 (+付与) or 62 (+使用) by the sign of DATA8; else DATA7 gives 10 (調整); else DATA10
            ' gives 9 (累計失効, DATA5 cleared); else a zero KINGAKU gives 8, 4 or 5; else DATA2 gives
            ' 1, 4 or 5 by DATA8's sign; otherwise 4.
            lngKyakuOld = lngKyaku

            '取引種別判定
            If CInt(dRow("DATA4")) <> 0 Then
                If CInt(dRow("DATA8")) = 0 Then
                    dRow("TYPE") = 6
                End If
                If CInt(dRow("DATA8")) > 0 Then
                    dRow("TNAME") = CStr(dRow("TNAME")) & "+付与"
                    dRow("TYPE") = 61
                End If
                If CInt(dRow("DATA8")) < 0 Then
                    dRow("TNAME") = CStr(dRow("TNAME")) & "+使用"
                    dRow("TYPE") = 62
                End If
            ElseIf CInt(dRow("DATA7")) <> 0 Then
                dRow("TYPE") = 10
                dRow("TENDER") = 1
                dRow("KINGAKU") = 0
                dRow("TNAME") = "調整"
            ElseIf CInt(dRow("DATA10")) <> 0 Then
                dRow("TYPE") = 9
                dRow("TENDER") = 1
                dRow("KINGAKU") = 0
                dRow("TNAME") = "累計失効"
                dRow("DATA5") = 0
            ElseIf CInt(dRow("KINGAKU")) = 0 Then
                ' With KINGAKU 0 and DATA2 non-zero, a row whose DATA8 is not negative or whose
                ' DATA9 is non-zero matches no branch and keeps TYPE 0.
                If CInt(dRow("DATA2")) = 0 Then
                    If CInt(dRow("DATA8")) < 0 And CInt(dRow("DATA9")) = 0 Then
                        dRow("TYPE") = 8
                        dRow("TENDER") = 1
                        dRow("KINGAKU") = 0
                        dRow("TNAME") = "失効"
                    Else
                        dRow("TYPE") = 4
                        dRow("TENDER") = 1
                        dRow("KINGAKU") = 0
                        dRow("TNAME") = "預り"
                    End If
                ElseIf CInt(dRow("DATA8")) < 0 And CInt(dRow("DATA9")) = 0 Then
                    dRow("TYPE") = 5
                    dRow("TENDER") = 1
                    dRow("KINGAKU") = 0
                    dRow("TNAME") = "加算"
                End If
            ElseIf CInt(dRow("DATA2")) <> 0 Then
                ' Example: DATA2 = 10 with DATA8 = 0 gives TYPE 1 and leaves the tender name;
                ' DATA8 = 20 gives TYPE 4 and adds "+預り"; DATA8 = -20 gives TYPE 5 and adds "+加算".
                If CInt(dRow("DATA8")) = 0 Then
                    dRow("TYPE") = 1
                ElseIf CInt(dRow("DATA8")) > 0 Then
                    dRow("TYPE") = 4
                    dRow("TNAME") = CStr(dRow("TNAME")) & "+預り"
                Else
                    dRow("TYPE") = 5
                    dRow("TNAME") = CStr(dRow("TNAME")) & "+加算"
                End If
            Else
                dRow("TYPE") = 4
                dRow("TNAME") = CStr(dRow("TNAME")) & "+預り"
            End If
        Next
    End Sub
    ''******************************************************************************
    ''　処理概要　集計合計 共通項目作成
    ''******************************************************************************
    Private Sub sub集計合計_共通項目作成()
        ' Resets the parameters of gFrm集計合計 with subPara_new, then sets data table 1, the grouping
        ' order, the figures to fetch and an index hint, and turns the dialog's ranges into
        ' where-conditions. A full range (From 0 and To at or above the top value) adds no
        ' condition.
        With gFrm集計合計
            .subPara_new()
            .gintDataTableNo = 1
            .gintBaraType = 0
            .gblnFrmDisp = True
            .gPara基本(12).intGroup = 0
            .gPara基本(1).intGroup = 1
            .gPara基本(2).intGroup = 2
            .gPara基本(3).intGroup = 3
            .gPara基本(4).intGroup = 4
            .gPara基本(16).intGroup = 5
            .gPara基本(22).intGroup = 6
            .gPara取得(20).blnGetFlag = True
            .gPara明細(1).blnGetFlag = True
            .gPara明細(2).blnGetFlag = True
            .gPara明細(4).blnGetFlag = True
            .gPara明細(5).blnGetFlag = True
            .gPara明細(7).blnGetFlag = True
            .gPara明細(8).blnGetFlag = True
            .gPara明細(9).blnGetFlag = True
            .gPara明細(10).blnGetFlag = True
            ' Oracle optimizer hint text naming the index urtzm_idx_1, handed to gFrm集計合計 as is.
            .gParaヒント(4).strHinto = " /*+ INDEX(urtzm urtzm_idx_1) */ "

            '店舗
            If gudt項目Data(C_店舗).mintFlag = 1 Then
                ' Head office with 0 to 99999 or more means all stores; otherwise From to To, e.g.
                ' 3 and 5 filters stores 3 to 5. A single-store setup filters on its own store and
                ' ignores the text boxes.
                If gintIni処理店舗 = 99999 Then
                    If CLng(gFrmプリント範囲.txt店舗From.Text) = 0 And CLng(gFrmプリント範囲.txt店舗To.Text) >= 99999 Then
                        .gPara基本(3).blnWhereFlag = False
                    Else
                        .gPara基本(3).blnWhereFlag = True
                        .gPara基本(3).lngFrom = CLng(gFrmプリント範囲.txt店舗From.Text)
                        .gPara基本(3).lngTo = CLng(gFrmプリント範囲.txt店舗To.Text)
                    End If
                Else
                    .gPara基本(3).blnWhereFlag = True
                    .gPara基本(3).lngFrom = gintIni処理店舗
                    .gPara基本(3).lngTo = gintIni処理店舗
                End If
            End If

            '日付
            .gPara基本(1).blnWhereFlag = True
            ' The date filter is set on every run; removing the slashes turns yyyy/MM/dd into a
            ' yyyyMMdd integer.
            .gPara基本(1).lngFrom = CInt(Replace(gFrmプリント範囲.txt日付From.Text, "/", ""))
            .gPara基本(1).lngTo = CInt(Replace(gFrmプリント範囲.txt日付To.Text, "/", ""))

            '担当者
            If gudt項目Data(C_担当者).mintFlag = 1 Then
                ' With the default records the 担当者 and レジ filters are skipped because their flags
                ' are 0, while 得意先 has flag 1.
                If CLng(gFrmプリント範囲.txt担当者From.Text) = 0 And CLng(gFrmプリント範囲.txt担当者To.Text) >= 9999999999999 Then
                    '全範囲指定
                Else
                    .gPara基本(11).blnWhereFlag = True
                    .gPara基本(11).lngFrom = CLng(gFrmプリント範囲.txt担当者From.Text)
                    .gPara基本(11).lngTo = CLng(gFrmプリント範囲.txt担当者To.Text)
                End If
            End If

            '得意先
            If gudt項目Data(C_得意先).mintFlag = 1 Then
                If CLng(gFrmプリント範囲.txt得意先From.Text) = 0 And CLng(gFrmプリント範囲.txt得意先To.Text) >= 9999999999999 Then
                    '全範囲指定
                Else
                    .gPara基本(12).blnWhereFlag = True
                    .gPara基本(12).lngFrom = CLng(gFrmプリント範囲.txt得意先From.Text)
                    .gPara基本(12).lngTo = CLng(gFrmプリント範囲.txt得意先To.Text)
                End If
            End If

            'レジ
            If gudt項目Data(C_レジ).mintFlag = 1 Then
                If CLng(gFrmプリント範囲.txtレジFrom.Text) = 0 And CLng(gFrmプリント範囲.txtレジTo.Text) >= 9999 Then
                    '全範囲指定
                Else
                    .gPara基本(20).blnWhereFlag = True
                    .gPara基本(20).lngFrom = CLng(gFrmプリント範囲.txtレジFrom.Text)
                    .gPara基本(20).lngTo = CLng(gFrmプリント範囲.txtレジTo.Text)
                End If
            End If
        End With
    End Sub
    ''******************************************************************************
    ''　処理概要　ＰＤＦ書出し
    ''******************************************************************************
    Private Function subPDFFile_Out() As Integer
        ' Asks for the PDF target the same way as the CSV export but from gstrIniPDF_PATH, shows
        ' message 29, 21, 23 or 20 by status, and returns the status; only 0 lets gFrmプリント範囲_Out
        ' open the print form. No last-used folder is kept for PDFs.
        gobjCommDB.mstrCSV_Write_Title = Replace(Replace(gHeaderTitle, "　", ""), " ", "") & "ＰＤＦ書出し"
        gobjCommDB.mstrCSV_Write_Path = gstrIniPDF_PATH
        gobjCommDB.mstrCSV_Write_Name = Replace(Replace(gHeaderTitle, "　", ""), " ", "") & "_" & gstrPGMID & ".PDF"
        gobjCommDB.mstrCSV_Write_Filter = "PDFファイル(*.pdf)|*.PDF"
        gobjCommDB.mstrCSV_Write_Filter_Chk = ".PDF"
        gobjCommDB.pfcCSV_Write_Main()
        Dim strFileName As String = gobjCommDB.mstrCSV_Write_File_Name
        Dim intStatus As Integer = gobjCommDB.mintCSV_Write_Status

        If intStatus = 0 Then
            With gobjCommDB
                If .FncGET_MSG(29, 29) Then
                    gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
                End If
            End With
            gFrmプリント範囲.CntFP.cntsubFP_Disp(5)
        ElseIf intStatus = 1 Then
            With gobjCommDB
                If .FncGET_MSG(21, 21) Then
                    gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
                End If
                gFrmプリント範囲.CntFP.cntsubFP_Disp(5)
            End With
        ElseIf intStatus = 2 Then
            With gobjCommDB
                If .FncGET_MSG(23, 23) Then
                    gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
                End If
                gFrmプリント範囲.CntFP.cntsubFP_Disp(5)
            End With
        Else
            With gobjCommDB
                If .FncGET_MSG(20, 20) Then
                    gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
                End If
                gFrmプリント範囲.CntFP.cntsubFP_Disp(5)
            End With
        End If
        subPDFFile_Out = intStatus
    End Function
    ''' <summary>
    ''' Handles each dialog command by its function-key number. Progress, message line and the four
    ''' radio flags are reset first so nothing carries over from the previous command.
    ''' </summary>
    Private Sub gFrmプリント範囲_Out(ByVal e As Integer)
        ''ボタンイベント定義
        Dim frmPrint As New mFrmRptPrint
        ' One print form is created per command; each branch shows it at most once.
        Dim intPDFStatus As Integer
        '
        With gFrmプリント範囲
            .CntFP.mcntFPintPbar(1) = 0
            .CntFP.cntsubFP_Disp(6)
            .CntFP.mcntFPstrMsg = ""
            .CntFP.cntsubFP_Disp(5)
            '
            gintRbnFlag1 = 0
            ' In the output branches only the first checked of rbn1_1 to rbn1_4 sets its flag;
            ' with none checked all four stay 0.
            gintRbnFlag2 = 0
            gintRbnFlag3 = 0
            gintRbnFlag4 = 0
            Select Case e
                Case C_F設定
                    Dim frm設定 As New FrmLD1090_設定
                    frm設定.ShowDialog()
                    frm設定 = Nothing
                    .CntFP.cntsubFP_Disp(1)
                Case C_F終了
                    '----------------------------------------------------------------------------
                    '　Ｃａｓｅ Ｃ_F終了
                    '----------------------------------------------------------------------------
                    ' 終端処理
                    'Update Xml担当者
                    glngIni担当者 = .glngIni担当者
                    ' The dialog's staff number is copied back before closing so FormClosed saves
                    ' it to the settings.
                    .Close()
                    Me.Close()
                Case C_F印刷
                    ' F5: check, build the data, and when rows remain open the print form with
                    ' gintPrintType 1.
                    If Me.fnc実行条件チェック Then
                        If gFrmプリント範囲.rbn1_1.Checked Then
                            gintRbnFlag1 = 1
                        ElseIf gFrmプリント範囲.rbn1_2.Checked Then
                            gintRbnFlag2 = 1
                        ElseIf gFrmプリント範囲.rbn1_3.Checked Then
                            gintRbnFlag3 = 1
                        ElseIf gFrmプリント範囲.rbn1_4.Checked Then
                            gintRbnFlag4 = 1
                        End If
                        Call subプリント実行処理()
                        If mdecRec_Cnt > 0 Then
                            gintPrintType = 1
                            frmPrint.ShowDialog()
                            frmPrint = Nothing
                        End If
                    End If
                ' F6 uses gintPrintType 2 and shows message 24 before and 25 after the print form.
                Case C_F即印刷
                    If Me.fnc実行条件チェック Then
                        If gFrmプリント範囲.rbn1_1.Checked Then
                            gintRbnFlag1 = 1
                        ElseIf gFrmプリント範囲.rbn1_2.Checked Then
                            gintRbnFlag2 = 1
                        ElseIf gFrmプリント範囲.rbn1_3.Checked Then
                            gintRbnFlag3 = 1
                        ElseIf gFrmプリント範囲.rbn1_4.Checked Then
                            gintRbnFlag4 = 1
                        End If
                        Call subプリント実行処理()
                        If mdecRec_Cnt > 0 Then
                            gintPrintType = 2
                            With gobjCommDB
                                If .FncGET_MSG(24, 24) Then
                                    gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
                                End If
                            End With
                            gFrmプリント範囲.CntFP.cntsubFP_Disp(5)
                            gFrmプリント範囲.CntFP.Refresh()
                            frmPrint.ShowDialog()
                            frmPrint = Nothing
                            With gobjCommDB
                                If .FncGET_MSG(25, 25) Then
                                    gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
                                End If
                            End With
                            gFrmプリント範囲.CntFP.cntsubFP_Disp(5)
                        End If
                    End If
                ' F7 shows message 28, asks for the PDF file, and opens the print form with
                ' gintPrintType 3 only when that returns 0; with no rows it clears the message
                ' line.
                Case C_FＰＤＦ
                    If Me.fnc実行条件チェック Then
                        If gFrmプリント範囲.rbn1_1.Checked Then
                            gintRbnFlag1 = 1
                        ElseIf gFrmプリント範囲.rbn1_2.Checked Then
                            gintRbnFlag2 = 1
                        ElseIf gFrmプリント範囲.rbn1_3.Checked Then
                            gintRbnFlag3 = 1
                        ElseIf gFrmプリント範囲.rbn1_4.Checked Then
                            gintRbnFlag4 = 1
                        End If
                        Call subプリント実行処理()
                        If mdecRec_Cnt > 0 Then
                            With gobjCommDB
                                If .FncGET_MSG(28, 28) Then
                                    gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
                                End If
                            End With
                            gFrmプリント範囲.CntFP.cntsubFP_Disp(5)
                            intPDFStatus = subPDFFile_Out()
                            If intPDFStatus = 0 Then
                                gintPrintType = 3
                                frmPrint.ShowDialog()
                                frmPrint = Nothing
                            End If
                        Else
                            With gobjCommDB
                                gFrmプリント範囲.CntFP.mcntFPstrMsg = ""
                            End With
                            .CntFP.cntsubFP_Disp(5)
                        End If
                    End If
                ' F8 writes the CSV only when rows remain; otherwise it clears the message line.
                Case C_FＣＳＶ
                    '　CSV書出し処理
                    If Me.fnc実行条件チェック Then
                        If gFrmプリント範囲.rbn1_1.Checked Then
                            gintRbnFlag1 = 1
                        ElseIf gFrmプリント範囲.rbn1_2.Checked Then
                            gintRbnFlag2 = 1
                        ElseIf gFrmプリント範囲.rbn1_3.Checked Then
                            gintRbnFlag3 = 1
                        ElseIf gFrmプリント範囲.rbn1_4.Checked Then
                            gintRbnFlag4 = 1
                        End If
                        Call subプリント実行処理()
                        If mdecRec_Cnt > 0 Then
                            Call subＣＳＶ書出処理()
                        Else
                            .CntFP.mcntFPstrMsg = ""
                            .CntFP.cntsubFP_Disp(5)
                        End If
                    End If
            End Select
        End With
        e = 0
    End Sub
    ''' <summary>
    ''' Returns False with message 17 when the dialog reports an input error through mblnERR_On, or
    ''' when neither chk1_1 nor chk1_2 is checked; returns True otherwise.
    ''' </summary>
    Private Function fnc実行条件チェック() As Boolean
        fnc実行条件チェック = True
        With gFrmプリント範囲
            If .mblnERR_On = True Then
                With gobjCommDB
                    If .FncGET_MSG(17, 17) Then
                        gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
                    End If
                End With
                .CntFP.cntsubFP_Disp(5)
                fnc実行条件チェック = False
                Exit Function
            End If

            If .chk1_1.Checked = False And _
               .chk1_2.Checked = False Then
                With gobjCommDB
                    If .FncGET_MSG(17, 17) Then
                        gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
                    End If
                End With
                .CntFP.cntsubFP_Disp(5)
                fnc実行条件チェック = False
                Exit Function
            End If
        End With
    End Function
End Class

Imports System.Data.OracleClient

''' <summary>
''' 共通クラス: settings (INI\初期設定.xml beside the program), database connection, messages,
''' system date and the CSV/PDF save dialog and writer.
''' </summary>
Public Class ClsCommDB

    ''' <summary>
    ''' Prefix for the settings file, the INI folder and the default CSV, EXCEL, PDF and LOG
    ''' folders, so it must be set before pfc共通開始 runs. The settings path is appended by plain
    ''' concatenation with a leading backslash, so a trailing separator here would double it.
    ''' </summary>
    Public mstrPATH As String                               'プログラムのフォルダ
    ''' <summary>
    ''' One connection shared by pfcGetSysdate and FncGET_MSG. pfcDBOpen gives it the connection
    ''' string from the settings and opens it, so it has to succeed before either of those is
    ''' called.
    ''' </summary>
    Public mcnnMate As New OracleConnection
    ''' <summary>
    ''' pfcGetSysdate packs year, month and day into one integer, so two dates compare as plain
    ''' numbers.
    ''' </summary>
    Public mintSYSDATE As Integer                           'yyyyMMdd
    ''' <summary>
    ''' Packed the same way as HHmmss. A time before ten o'clock loses its leading zero: 9 h 5 m 7 s
    ''' becomes 90507.
    ''' </summary>
    Public mintSYSDATE_Time As Integer                      'HHmmss
    ''' <summary>
    ''' FncGET_MSG sets this to the message text, or to an empty string when no message is found.
    ''' </summary>
    Public mstrMsg_1 As String

    ''' <summary>
    ''' XmlSerializer writes each field of this structure as an element. Renaming a field renames
    ''' its element, so a value already saved under the old name is no longer read.
    ''' </summary>
    Public Structure Xml初期設定Data
        Dim Xml会社 As Integer
        Dim Xml店舗 As Integer
        Dim Xml名称 As String
        Dim Xml端末 As Integer
        Dim Xml端末名称 As String
        Dim Xml担当者 As Long
        Dim Xml複数起動 As Integer
        Dim Xmlオラクル As String
        Dim XmlCSV_READ_PATH As String
        Dim XmlCSV_READ_PATHLast As String
        Dim XmlCSV_READ_Last As Integer
        Dim XmlCSV_WRITE_PATH As String
        Dim XmlCSV_WRITE_PATHLast As String
        Dim XmlCSV_WRITE_Last As Integer
        Dim XmlEXCEL_PATH As String
        Dim XmlPDF_PATH As String
        Dim XmlLOG_PATH As String
        Dim XmlLOG As String
        Dim Xml端末Level As Integer
        Dim Xml担当Level As Integer
        Dim XmlメンテMode As Integer
        Dim Xml実行チェック As Boolean
        Dim XmlSuperPassWord As Integer
        Dim XmlPrintNo As Integer
        Dim Xml検索 As Integer
        Dim Xml処理店舗 As Integer
        Dim Xmlプリンター As String
        Dim Xml週開始曜日 As Integer
        Dim XmlTotalPage As Integer
    End Structure
    ''' <summary>
    ''' Current settings. pfc共通開始 fills them from the file or with defaults, and psb共通終了 writes them
    ''' back.
    ''' </summary>
    Public Xml初期設定 As Xml初期設定Data

    Dim mstr初期設定_File As String = "\INI\初期設定.xml"
    ''' <summary>
    ''' The same encoding is used to read and write the settings and to write CSV output.
    ''' </summary>
    Dim Shift_JIS As System.Text.Encoding = System.Text.Encoding.GetEncoding("Shift_JIS")
    ''' <summary>
    ''' One serializer is reused for every read and write of the settings.
    ''' </summary>
    Dim serializer As New System.Xml.Serialization.XmlSerializer(GetType(Xml初期設定Data))

    'CSV・PDF保存ダイアログ
    Public mstrCSV_Write_Title As String
    ''' <summary>
    ''' Gives the dialog its initial folder. After a successful choice it is replaced by the chosen
    ''' folder, so the next dialog opens where the last file went.
    ''' </summary>
    Public mstrCSV_Write_Path As String
    Public mstrCSV_Write_Name As String
    Public mstrCSV_Write_Filter As String
    ''' <summary>
    ''' Compared case-insensitively as a suffix of the full chosen path: ".csv" accepts "DATA.CSV".
    ''' An empty value accepts any name.
    ''' </summary>
    Public mstrCSV_Write_Filter_Chk As String
    Public mstrCSV_Write_File_Name As String
    Public mintCSV_Write_Status As Integer

    ''' <summary>印刷SEQ番号（設定の印刷番号）</summary>
    Public ReadOnly Property mintPrintSEQ_999 As Integer
        Get
            Return Xml初期設定.XmlPrintNo
        End Get
    End Property

    ''' <summary>設定ファイルを読む。無ければ初期値を書き出す。</summary>
    Public Function pfc共通開始(ByVal objPara As Object) As Boolean
        ' Any exception while reading the file, or while creating folders and writing defaults,
        ' only makes the function return False.
        Try
            If System.IO.File.Exists(mstrPATH & mstr初期設定_File) Then
                Using sr As New System.IO.StreamReader(mstrPATH & mstr初期設定_File, Shift_JIS)
                    ' XmlSerializer builds a fresh value, so fields missing from the file keep
                    ' their type defaults; the defaults below are not applied.
                    Xml初期設定 = CType(serializer.Deserialize(sr), Xml初期設定Data)
                End Using
            Else
                ' Used only when no settings file exists. Fields not set here stay zero, Nothing
                ' or False.
                With Xml初期設定
                    .Xml会社 = 1
                    .Xml店舗 = 1
                    .Xml名称 = "本部"
                    .Xml端末 = 1
                    .Xml端末名称 = "端末1"
                    .Xmlオラクル = "Data Source=127.0.0.1:15432/ld1090;User Id=ld1090;Password=ld1090"
                    .XmlCSV_READ_PATH = System.IO.Path.Combine(mstrPATH, "CSV")
                    .XmlCSV_READ_PATHLast = .XmlCSV_READ_PATH
                    .XmlCSV_WRITE_PATH = System.IO.Path.Combine(mstrPATH, "CSV")
                    .XmlCSV_WRITE_PATHLast = .XmlCSV_WRITE_PATH
                    .XmlCSV_WRITE_Last = 1
                    .XmlEXCEL_PATH = System.IO.Path.Combine(mstrPATH, "EXCEL")
                    .XmlPDF_PATH = System.IO.Path.Combine(mstrPATH, "PDF")
                    .XmlLOG_PATH = System.IO.Path.Combine(mstrPATH, "LOG")
                    .XmlLOG = ""
                    .Xml実行チェック = True
                    .XmlPrintNo = 1
                    ' 99999 is the value Frmプリント範囲 treats as "store not fixed" when its screen is
                    ' shown.
                    .Xml処理店舗 = 99999
                    .Xmlプリンター = ""
                End With
                ' The INI folder must exist before psb共通終了 writes into it. CreateDirectory does
                ' nothing for a folder that already exists.
                System.IO.Directory.CreateDirectory(mstrPATH & "\INI")
                System.IO.Directory.CreateDirectory(Xml初期設定.XmlCSV_WRITE_PATH)
                System.IO.Directory.CreateDirectory(Xml初期設定.XmlPDF_PATH)
                ' Saves the defaults so the next start takes the file branch.
                psb共通終了()
            End If
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>設定ファイルを書き戻す。</summary>
    Public Sub psb共通終了()
        ' False overwrites the file. There is no Try here, so a write error reaches the caller;
        ' inside pfc共通開始 it becomes False.
        Using sw As New System.IO.StreamWriter(mstrPATH & mstr初期設定_File, False, Shift_JIS)
            serializer.Serialize(sw, Xml初期設定)
        End Using
    End Sub

    Public Function pfcDBOpen() As Boolean
        Try
            mcnnMate.ConnectionString = Xml初期設定.Xmlオラクル
            ' If Open throws, the result is False and the connection stays closed.
            mcnnMate.Open()
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>データベースの日付・時刻を mintSYSDATE, mintSYSDATE_Time に取る。</summary>
    Public Sub pfcGetSysdate()
        ' The date and time come from the database server, not from the local clock.
        Dim cmd As New OracleCommand("SELECT CURRENT_TIMESTAMP FROM dual", mcnnMate)
        Dim datNow As Date = CDate(cmd.ExecuteScalar())
        mintSYSDATE = CInt(Format(datNow, "yyyyMMdd"))
        mintSYSDATE_Time = CInt(Format(datNow, "HHmmss"))
    End Sub

    ''' <summary>メッセージ番号 intFrom から intTo の最初の文を mstrMsg_1 に取る。</summary>
    Public Function FncGET_MSG(ByVal intFrom As Integer, ByVal intTo As Integer) As Boolean
        ' ExecuteScalar reads only the first column of the first row. With ORDER BY, that is the
        ' lowest-numbered message in the range, and FncGET_MSG(90, 90) reads exactly message 90.
        Dim cmd As New OracleCommand("SELECT msg FROM msg WHERE msgno BETWEEN :MSGFROM AND :MSGTO ORDER BY msgno", mcnnMate)
        cmd.Parameters.AddWithValue("MSGFROM", intFrom)
        cmd.Parameters.AddWithValue("MSGTO", intTo)
        Dim obj As Object = cmd.ExecuteScalar()
        ' No row gives Nothing, and a null msg column gives DBNull. Both leave an empty message
        ' and return False.
        If obj Is Nothing OrElse IsDBNull(obj) Then
            mstrMsg_1 = ""
            Return False
        End If
        mstrMsg_1 = CStr(obj)
        Return True
    End Function

    ''' <summary>
    ''' 保存ダイアログ。状態 0 選択（mstrCSV_Write_File_Name とそのフォルダ mstrCSV_Write_Path）、
    ''' 1 中止、2 拡張子が mstrCSV_Write_Filter_Chk でない、9 その他のエラー。
    ''' </summary>
    Public Sub pfcCSV_Write_Main()
        ' Cleared first, so any status other than 0 leaves an empty name rather than the previous
        ' choice.
        mstrCSV_Write_File_Name = ""
        Try
            Using dlg As New SaveFileDialog
                dlg.Title = mstrCSV_Write_Title
                dlg.InitialDirectory = mstrCSV_Write_Path
                dlg.FileName = mstrCSV_Write_Name
                dlg.Filter = mstrCSV_Write_Filter
                ' Cancel, or closing the dialog, gives status 1.
                If dlg.ShowDialog() <> DialogResult.OK Then
                    mintCSV_Write_Status = 1
                ElseIf Not dlg.FileName.ToUpper.EndsWith(mstrCSV_Write_Filter_Chk.ToUpper) Then
                    mintCSV_Write_Status = 2
                Else
                    mstrCSV_Write_File_Name = dlg.FileName
                    ' The chosen folder is remembered as the next initial folder.
                    mstrCSV_Write_Path = System.IO.Path.GetDirectoryName(dlg.FileName)
                    mintCSV_Write_Status = 0
                End If
            End Using
        Catch ex As Exception
            ' Any exception, such as from the Filter value, gives status 9 with an empty file
            ' name.
            mintCSV_Write_Status = 9
        End Try
    End Sub

    ''' <summary>CSVファイルに一行書く（Shift_JIS）。blnAppend が False なら新しいファイル。</summary>
    Public Function pfcCSV_Write_Item(ByVal strPGMID As String, ByVal blnAppend As Boolean, ByVal strData As String) As Boolean
        Try
            ' The file is opened and closed on every call. Callers pass False for the first line
            ' to create or empty the file, then True to add each later line.
            Using sw As New System.IO.StreamWriter(mstrCSV_Write_File_Name, blnAppend, Shift_JIS)
                ' CRLF is added only when missing, so "a,b" and "a,b" & vbCrLf each end as one
                ' line.
                If strData.EndsWith(vbCrLf) Then
                    sw.Write(strData)
                Else
                    sw.Write(strData & vbCrLf)
                End If
            End Using
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

End Class

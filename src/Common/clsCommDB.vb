Imports Oracle.DataAccess.Client

Namespace Global.clsCommDB

    ''' <summary>共通処理（初期設定ファイル・DB接続・メッセージ・CSV書込み）</summary>
    Public Class mclsCommDB

        Public Structure XmlIniData
            Public Xml会社 As String
            Public Xml店舗 As String
            Public Xml名称 As String
            Public Xml端末 As String
            Public Xml端末名称 As String
            Public Xml担当者 As String
            Public Xml複数起動 As String
            Public Xmlオラクル As String
            Public XmlCSV_READ_PATH As String
            Public XmlCSV_READ_PATHLast As String
            Public XmlCSV_READ_Last As String
            Public XmlCSV_WRITE_PATH As String
            Public XmlCSV_WRITE_PATHLast As String
            Public XmlCSV_WRITE_Last As String
            Public XmlEXCEL_PATH As String
            Public XmlPDF_PATH As String
            Public XmlLOG_PATH As String
            Public XmlLOG As String
            Public Xml端末Level As String
            Public Xml担当Level As String
            Public XmlメンテMode As String
            Public Xml実行チェック As String
            Public XmlSuperPassWord As String
            Public XmlPrintNo As String
            Public Xml検索 As String
            Public Xml処理店舗 As String
            Public Xmlプリンター As String
            Public Xml週開始曜日 As String
            Public XmlTotalPage As String
            Public XmlSYS_TYPE As String
            Public XmlSYSTEM_DIR As String
            Public XmlMultipleTax As String
        End Structure
        Public Xml初期設定 As XmlIniData              'Xml初期設定

        ''' <summary>
        ''' The settings file is read and written at mstrPATH plus this relative path, so mstrPATH
        ''' must be set before pfc共通開始 or psb共通終了.
        ''' </summary>
        Private Const C_初期設定_File As String = "\INI\初期設定.xml"
        ''' <summary>
        ''' Shift_JIS is used for both the settings file and CSV output.
        ''' </summary>
        Private Shift_JIS As Encoding = Encoding.GetEncoding("Shift_JIS")
        ''' <summary>
        ''' One serializer both reads and writes XmlIniData, so each public field of the structure
        ''' round-trips through the file.
        ''' </summary>
        Private serializer As New XmlSerializer(GetType(XmlIniData))

        Public mstrPATH As String                     'アプリケーションパス
        Public gintSYS_TYPE As Integer                '1=端末
        Public mstrSYSTEM_DIR As String
        Public MultipleTax As Integer                 '1=複数税率
        Public mcnnMate As New OracleConnection

        Public mintSYSDATE As Integer                 'yyyymmdd
        Public mintSYSDATE_Time As Integer            'hhmmss
        Public mstrMsg_1 As String
        Public mstrMsg_2 As String

        Public mstrCSV_Write_Title As String
        Public mstrCSV_Write_Path As String
        Public mstrCSV_Write_Name As String
        Public mstrCSV_Write_Filter As String
        Public mstrCSV_Write_Filter_Chk As String
        Public mstrCSV_Write_File_Name As String
        Public mintCSV_Write_Status As Integer        '0=選択 1=取消 2=ファイル名不正 9=エラー

        '共通処理開始（初期設定ファイル読込）
        Public Function pfc共通開始() As Boolean
            ' Any read or XML error returns False; Val turns missing or non-numeric setting
            ' strings into 0, e.g. an empty XmlSYS_TYPE gives gintSYS_TYPE = 0.
            Try
                Using sr As New StreamReader(mstrPATH & C_初期設定_File, Shift_JIS)
                    Xml初期設定 = DirectCast(serializer.Deserialize(sr), XmlIniData)
                End Using
                gintSYS_TYPE = Val(Xml初期設定.XmlSYS_TYPE)
                mstrSYSTEM_DIR = Xml初期設定.XmlSYSTEM_DIR
                MultipleTax = Val(Xml初期設定.XmlMultipleTax)
                Return True
            Catch ex As Exception
                Return False
            End Try
        End Function

        'データベース接続
        Public Function pfcDBOpen() As Boolean
            Try
                ' The connection string comes from the settings, so pfc共通開始 must succeed first;
                ' each call replaces the connection field, and failure returns False.
                mcnnMate = New OracleConnection(Xml初期設定.Xmlオラクル)
                mcnnMate.Open()
                Return True
            Catch ex As Exception
                Return False
            End Try
        End Function

        'システム日付と時刻
        Public Sub pfcGetSysdate()
            ' Both values come from one reading of Now so date and time match, e.g. 13:05:09
            ' becomes 130509.
            Dim dtmNow As Date = Now
            mintSYSDATE = CInt(Format(dtmNow, "yyyyMMdd"))
            mintSYSDATE_Time = CInt(Format(dtmNow, "HHmmss"))
        End Sub

        'メッセージ取得
        Public Function FncGET_MSG(ByVal intNo1 As Integer, ByVal intNo2 As Integer) As Boolean
            ' Both slots are cleared first, so a number not found leaves its slot empty; True
            ' means at least one row came back, so one missing message still returns True.
            Dim dtb As New DataTable
            mstrMsg_1 = ""
            mstrMsg_2 = ""
            Try
                Dim cmd As New OracleCommand("SELECT NO, MSG1 FROM MSG WHERE NO IN (:no1, :no2)", mcnnMate)
                cmd.Parameters.Add("no1", intNo1)
                cmd.Parameters.Add("no2", intNo2)
                Call New OracleDataAdapter(cmd).Fill(dtb)
            Catch ex As Exception
                Return False
            End Try
            For Each dr As DataRow In dtb.Rows
                If CInt(dr("NO")) = intNo1 Then mstrMsg_1 = dr("MSG1").ToString
                If CInt(dr("NO")) = intNo2 Then mstrMsg_2 = dr("MSG1").ToString
            Next
            Return dtb.Rows.Count > 0
        End Function

        'ＣＳＶ書込みファイル選択
        Public Sub pfcCSV_Write_Main()
            Try
                ' Cancel gives status 1; a name not ending in the check suffix (compared
                ' case-insensitively) gives 2; success stores the full name, keeps its folder as
                ' the next start path and gives 0; an exception gives 9.
                Using dlg As New SaveFileDialog
                    dlg.Title = mstrCSV_Write_Title
                    dlg.InitialDirectory = mstrCSV_Write_Path
                    dlg.FileName = mstrCSV_Write_Name
                    dlg.Filter = mstrCSV_Write_Filter
                    If dlg.ShowDialog() <> DialogResult.OK Then
                        mintCSV_Write_Status = 1
                    ElseIf dlg.FileName.ToUpper.EndsWith(mstrCSV_Write_Filter_Chk.ToUpper) = False Then
                        mintCSV_Write_Status = 2
                    Else
                        mstrCSV_Write_File_Name = dlg.FileName
                        mstrCSV_Write_Path = Path.GetDirectoryName(dlg.FileName)
                        mintCSV_Write_Status = 0
                    End If
                End Using
            Catch ex As Exception
                mintCSV_Write_Status = 9
            End Try
        End Sub

        'ＣＳＶ１行書込み
        Public Function pfcCSV_Write_Item(ByVal strPGMID As String, ByVal blnAppend As Boolean, ByVal strDATA As String) As Boolean
            ' Each call opens the file, writes one line ending in CRLF and closes it; blnAppend
            ' False truncates the file, so a caller writing several lines passes False only for
            ' the first.
            Try
                Using sw As New StreamWriter(mstrCSV_Write_File_Name, blnAppend, Shift_JIS)
                    sw.Write(strDATA & vbCrLf)
                End Using
                Return True
            Catch ex As Exception
                Return False
            End Try
        End Function

        '共通処理終了（初期設定ファイル書込み）
        Public Sub psb共通終了()
            ' Overwrites the settings file with the current values; unlike the other methods here,
            ' failures propagate as exceptions.
            Using sw As New StreamWriter(mstrPATH & C_初期設定_File, False, Shift_JIS)
                serializer.Serialize(sw, Xml初期設定)
            End Using
        End Sub

    End Class

End Namespace

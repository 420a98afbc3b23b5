Option Compare Text
Option Strict Off
Option Explicit On

Imports System.IO
Imports ESRI.ArcGIS
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Catalog
Imports ESRI.ArcGIS.CatalogUI
Imports VB = Microsoft.VisualBasic
Imports ESRI.ArcGIS.SystemUI
Imports ESRI.ArcGIS.DataSourcesGDB
Imports ESRI.ArcGIS.DataSourcesFile

Partial Module basArcCommon


    ' <summary>
    ' GDB内部のフィーチャにレコードを追加する
    ' </summary>
    ' <param name="TableName">対象テーブル名</param>
    ' <param name="SQLText">レコード抽出SQL文</param>
    ' <param name="InsertData">追加データ配列</param>
    ' <returns>True:成功,False:失敗</returns>
    ' <remarks></remarks>
    Public Function InsertGDBTable(ByVal TableName As String, ByVal SQLText As String, ByVal InsertData As String()) As Boolean

        Dim myGeoDB As clsGeoDB = Nothing
        Dim myFeaWorkspace As IFeatureWorkspace
        Dim qf As IQueryFilter
        Dim updCursor As ESRI.ArcGIS.Geodatabase.ICursor
        Dim insCursor As ESRI.ArcGIS.Geodatabase.ICursor
        Dim row As IRow
        Dim buff As IRowBuffer
        Dim tbl As ITable


        Try
            'GDBを開く
            myGeoDB = New clsGeoDB
            ' Opens the geodatabase named by the shared GDBNAME setting through clsGeoDB; the
            ' workspace is read from that same object below, so the open has to come first.
            Call myGeoDB.GDBOpen(GDBNAME)

            ' The query filter and both cursors registered with ComReleaser are released when this
            ' Using block ends, including when Return False leaves it early.
            Using comReleaser As New ComReleaser

                myFeaWorkspace = myGeoDB.GetWorkspace

                tbl = myFeaWorkspace.OpenTable(TableName)                 'レコードをインサートするテーブルを開く
                qf = New QueryFilter
                comReleaser.ManageLifetime(qf)
                qf.WhereClause = SQLText                        '該当レコードを抽出するＳＱＬ
                ' The update cursor covers the rows matching SQLText, but only the first matching
                ' row is ever read, so with several matches the others are left untouched.
                updCursor = tbl.Update(qf, True)                   '抽出レコードをカーソルに取得
                comReleaser.ManageLifetime(updCursor)
                ' An insert cursor and a fresh row buffer are both prepared up front because which
                ' one gets used is only decided after the first row has been fetched.
                insCursor = tbl.Insert(True)                       'レコードのインサートモード
                comReleaser.ManageLifetime(insCursor)
                buff = tbl.CreateRowBuffer                      'バッファの作成
                row = updCursor.NextRow                            'カーソルの最初の行を取得

                ' A Nothing data array ends the call with False after the cursors are already
                ' open; nothing is written in that case.
                If InsertData Is Nothing Then
                    Return False
                End If

                ' A new row is inserted when no row matched or when SQLText is empty. An empty
                ' SQLText leaves WhereClause blank, which matches every row, so the second test
                ' forces an insert instead of overwriting the first row of the table.
                If row Is Nothing Or SQLText = "" Then     'インサートするのレコードがない場合
                    '新しいレコードとして、属性を書込む
                    Dim i As Integer
                    For i = 0 To InsertData.Length - 1
                        ' InsertData is positional: element i goes to field index i of the table,
                        ' so the array has to follow the table's field order. Comparing with
                        ' vbNullString is false for both Nothing and "", so either one leaves that
                        ' field at its default.
                        If InsertData(i) <> vbNullString Then    '値がない場合は属性をセットしない
                            buff.Value(i) = InsertData(i)
                        End If
                    Next i
                    insCursor.InsertRow(buff)
                Else        '追加する属性が既にある場合
                    '追加する属性を書込む
                    Dim i As Integer
                    For i = 0 To InsertData.Length - 1
                        If InsertData(i) <> vbNullString Then   '値がない場合は属性をセットしない
                            ' The same positional rule applies to the existing row: blank elements
                            ' keep the row's current value, e.g. {"", "A"} changes only field 1.
                            row.Value(i) = InsertData(i)
                        End If
                    Next i
                    updCursor.UpdateRow(row)
                End If

                myFeaWorkspace = Nothing
                myGeoDB = Nothing
            End Using
            Return True
        Catch ex As Exception
            ' Any failure ends here, such as a bad table name, an invalid SQLText or a value the
            ' field cannot take. The message goes to システムエラー.txt only when gLogDMChk is on;
            ' otherwise the False result is the only sign.
            If gLogDMChk = True Then
                subMyLogWrite("InsertGDBTable(GDBテーブルにレコード追記) Error: " & ex.Message, "システムエラー.txt", True)
            End If
            Return False
        End Try

    End Function

    ''' <summary>
    ''' DMファイルから書込みレイヤーまでの処理まで行う
    ''' </summary>
    ''' <param name="strDir">2次メッシュフォルダ</param>
    ''' <param name="layerNames">追加したレイヤー名一覧</param>
    ''' <param name="addCounter">追加したレイヤー数</param>
    ''' <param name="DatCnt">レコード数</param>
    ''' <param name="ResultList">レイヤマスターテーブルのレイヤー情報</param>
    ''' <returns>True:成功,False:失敗</returns>
    ''' <remarks></remarks>
    Public Function ReadKasenDMfrom2Mesh(ByVal strDir As String, ByRef layerNames As String(),
                                         ByRef addCounter As Integer, ByRef DatCnt As Integer,
                                         ByRef ResultList(,) As String) As Boolean

        Dim pApp As IApplication = Nothing
        Dim stmSQL As String = ""
        Dim sFileName() As String
        Dim ResultData(,) As String
        Dim psFields() As String = New String() {"FileName",
                                                     "Name",
                                                     "LCode",
                                                     "FeatureClassName",
                                                     "ArcFile",
                                                     "AtrFile",
                                                     "Type", "Type2"}
        Dim iLopC As Integer

        ' ResultList is an output filled by GetMdb2ListInfo and starts as Nothing on every call.
        ResultList = Nothing

        Try

            ' KUBUN chooses which layer-master rows are imported. 基盤図 excludes both the 河川環境 and
            ' ダム環境 types, 河川 excludes only ダム環境, and ダム excludes only 河川環境. For any other KUBUN
            ' value stmSQL stays empty and is passed on as it is.
            If KUBUN = "基盤図" Then
                stmSQL = " FROM レイヤマスター Where LCode Is Not Null and Type <> '河川環境' and type <>'ダム環境'"
            ElseIf KUBUN = "河川" Then
                stmSQL = " FROM レイヤマスター Where LCode Is Not Null and type <>'ダム環境'"
            ElseIf KUBUN = "ダム" Then '  DmTypeがダム or 共通で共通のLCodeを書き込む。
                stmSQL = " FROM レイヤマスター Where LCode Is Not Null and Type <> '河川環境'"
            End If

            'レイヤマスターテーブルを読込
            DatCnt = GetMdb2ListInfo(MASTERMDB, psFields, stmSQL, ResultList, " ORDER BY Index DESC ")

            'レイヤマスターのSORT順に該当ファイルを該当レイヤーに書込み
            If DatCnt <> 0 Then
                ' Rows arrive ordered by Index descending, and files are imported in that order.
                ' ResultList columns are used by position in psFields order: 0 FileName, 1 Name, 2
                ' LCode, 3 FeatureClassName, 4 ArcFile, 5 AtrFile, 6 Type, 7 Type2.
                ReDim sFileName(DatCnt - 1)
                ' ResultData has nine columns per row. Column 0 is never set and column 5 is
                ' always blank; the others are re-packed from ResultList as marked below.
                ReDim ResultData(DatCnt - 1, 8)

                For iLopC = 0 To DatCnt - 1
                    ' The DM file name is appended straight onto strDir with no separator
                    ' inserted.
                    sFileName(iLopC) = strDir & ResultList(iLopC, 0)
                    ResultData(iLopC, 1) = ResultList(iLopC, 0)     'ファイル名
                    ' The display label is built as Name(LCode); for example, Name X with LCode 12
                    ' gives X(12).
                    ResultData(iLopC, 2) = ResultList(iLopC, 1) & "(" & ResultList(iLopC, 2) & ")"   '名前(図式分類)
                    ResultData(iLopC, 3) = ResultList(iLopC, 3)         'レイヤー名
                    ResultData(iLopC, 4) = ResultList(iLopC, 4)         'Arcファイル
                    ResultData(iLopC, 5) = ""
                    ResultData(iLopC, 6) = ResultList(iLopC, 5)         'ATRファイル
                    ResultData(iLopC, 7) = ResultList(iLopC, 6)         'Type
                    ResultData(iLopC, 8) = ResultList(iLopC, 7)         'Type2
                Next iLopC
            Else
                ' With no master rows both arrays stay Nothing, and the import loop below runs
                ' zero times because its upper bound is -1.
                sFileName = Nothing
                ResultData = Nothing
            End If

            pApp = My.ArcMap.ThisApplication
            pApp.StatusBar.Panes = 7
            pApp.StatusBar.PlayProgressAnimation(True)
            ' DoEvents lets ArcMap repaint the status bar before the long import loop starts.
            System.Windows.Forms.Application.DoEvents()

            With pApp.StatusBar.ProgressBar
                .MinRange = 0
                .Message = "２次メッシュ【" & strDir & "】を入力しています..."
                ' MaxRange is DatCnt - 1 because Position is set to the zero-based loop index, so
                ' the last file puts the bar at its end.
                .MaxRange = DatCnt - 1
                .Show()
            End With

            '２次メッシュフォルダ内のGISファイルを読み込み、書き出し／描画を行う
            For iLopC = 0 To DatCnt - 1
                Debug.Print("===============================" & ResultData(iLopC, 3) & "を処理中=======================")
                pApp.StatusBar.ProgressBar.Position = iLopC

                ' Each file is checked in order: DM file present, then arc companion, then atr
                ' companion. A failed check sets bIsSkip and the later checks are not run. Both
                ' has-flags start True, so a check that never ran does not count as missing.
                Dim bIsSkip As Boolean = False
                Dim hasAtrFile As Boolean = True
                Dim hasArcFile As Boolean = True

                Dim pLayer As ESRI.ArcGIS.Carto.ILayer

                '読込対象のDMファイルがメッシュフォルダ内にあるかチェックする
                Dim sSkipMsg As String = ""
                Dim dmFileNames() As String
                ' fncDirChk is called in mode 2 for the DM file path. A Nothing result or an empty
                ' first name is treated as the DM file being absent.
                dmFileNames = CType(fncDirChk(sFileName(iLopC), 2), String())
                If dmFileNames Is Nothing OrElse StrComp(dmFileNames(0), "", CompareMethod.Text) = 0 Then
                    bIsSkip = True
                End If

                If bIsSkip = False Then
                    '読込対象のDMファイルに対応するファイルがメッシュフォルダ内に存在するかチェックする
                    If ResultData(iLopC, 4) IsNot Nothing Then
                        ' A blank ArcFile column means this layer has no arc companion, so
                        ' hasArcFile stays True and nothing is checked.
                        If ResultData(iLopC, 4).Trim() <> "" Then
                            hasArcFile = fncFileExist(strDir & "\" & ResultData(iLopC, 4), 0)
                            bIsSkip = Not hasArcFile
                        End If
                    End If
                End If
                If bIsSkip = False Then
                    ' The atr check runs only when the DM file and any arc companion were found,
                    ' and it is skipped when the AtrFile column is blank.
                    If ResultData(iLopC, 6) IsNot Nothing Then
                        If ResultData(iLopC, 6).Trim() <> "" Then
                            hasAtrFile = fncFileExist(strDir & "\" & ResultData(iLopC, 6), 0)
                            bIsSkip = Not hasAtrFile
                        End If
                    End If
                End If


                If bIsSkip = False Then
                    '書込対象のマップレイヤーが存在するかチェックする
                    pLayer = fncGetLayerObjct_FC(ResultData(iLopC, 3))
                    ' When no map layer exists for the feature class, the class is first copied
                    ' from MASTERGDB into GDBNAME using Type. A layer is then created from it with
                    ' the Name(LCode) label and Type2, and the lookup is repeated.
                    If pLayer Is Nothing Then   ' レイヤが存在しない場合は
                        'フィーチャクラス、レイヤーファイルを作成する
                        If CopyFeatureClass(MASTERGDB, GDBNAME, ResultData(iLopC, 3), ResultData(iLopC, 7)) = False Then
                            ' If the copy fails, the file is skipped without any log entry and
                            ' without being added to layerNames.
                            Continue For    ' 次のファイルへ
                        End If
                        CreateLayerFromGeodatabaseName(GDBNAME, ResultData(iLopC, 3), ResultData(iLopC, 2), ResultData(iLopC, 8))
                        pLayer = fncGetLayerObjct_FC(ResultData(iLopC, 3))
                    End If
                    pLayer.Visible = True

                    '読み込んだレイヤマスターのレイヤー名を、入力フィーチャとして一覧に追加する
                    ReDim Preserve layerNames(addCounter)
                    ' layerNames grows by one slot at index addCounter for each imported file.
                    ' Both are ByRef, so names from successive mesh folders build up in one list
                    ' as long as the caller passes both back in.
                    layerNames(addCounter) = ResultData(iLopC, 3)
                    ' After the layer is counted, the DM file is read into it. The arc and atr
                    ' paths are passed as strDir plus the column value, or as an empty string when
                    ' the column is blank, and the return code is not checked.
                    addCounter += 1

                    'DMからGDBへGIS(DM)データファイルの読み込み
                    Call fncGisDataRead(strDir, ResultData(iLopC, 3), sFileName(iLopC), CStr(IIf(ResultData(iLopC, 4) = "", "", strDir & ResultData(iLopC, 4))) _
                         , CStr(IIf(ResultData(iLopC, 6) = "", "", strDir & ResultData(iLopC, 6))))
                Else
                    If gLogDMChk = True Then
                        ' Skip messages go to インポートエラー.txt only when gLogDMChk is set, and they
                        ' name the missing companion file. A missing DM file leaves both flags
                        ' True, so no message is written for it.
                        If Not hasArcFile And Not hasAtrFile Then
                            sSkipMsg = ResultData(iLopC, 1) & " をスキップ (" & ResultData(iLopC, 4) & "," & ResultData(iLopC, 6) & " がない為)"
                            subMyLogWrite(sSkipMsg, "インポートエラー.txt", False)
                        ElseIf Not hasArcFile Then
                            sSkipMsg = ResultData(iLopC, 1) & " をスキップ (" & ResultData(iLopC, 4) & " がない為)"
                            subMyLogWrite(sSkipMsg, "インポートエラー.txt", False)
                        ElseIf Not hasAtrFile Then
                            sSkipMsg = ResultData(iLopC, 1) & " をスキップ (" & ResultData(iLopC, 6) & " がない為)"
                            subMyLogWrite(sSkipMsg, "インポートエラー.txt", False)
                        End If
                    End If
                End If
            Next iLopC

            ' True only means the loop finished; individual files may still have been skipped or
            ' may have failed inside fncGisDataRead.
            ReadKasenDMfrom2Mesh = True
        Catch ex As System.Exception
            ' Any exception stops the remaining files. Layers already imported stay, and
            ' layerNames and addCounter keep what was added before the failure.
            If gLogDMChk = True Then
                subMyLogWrite("ReadKasenDMfrom2Mesh(DMファイルの読み込み) Error: " & ex.Message, "システムエラー.txt", True)
            End If
            ReadKasenDMfrom2Mesh = False
        End Try

    End Function

    ''' <summary>
    ''' Builds an SQL condition from up to eight optional column values and joins each non-empty one
    ''' with AND in parameter order. Single quotes in each value are doubled before use. With every
    ''' argument empty it returns an empty string.
    ''' </summary>
    Public Function fncZuyouWhere(Optional ByVal ファイル名 As String = "", _
                                 Optional ByVal データの内容 As String = "", _
                                 Optional ByVal レイヤー名 As String = "", _
                                 Optional ByVal アークファイル名 As String = "", _
                                 Optional ByVal アークレイヤー名 As String = "", _
                                 Optional ByVal 属性ファイル名 As String = "", _
                                 Optional ByVal 格納データセット As String = "", _
                                 Optional ByVal 項目 As String = "") As String

        Dim mAndFlg As Boolean = False
        Dim mWhere As String = ""

        If ファイル名 <> "" Then
            ファイル名 = Replace(ファイル名, "'", "''")
            If Len(ファイル名) >= 3 Then
                ' A value starting with NOT in any case becomes a negative test. Exactly NOT gives
                ' a not-null-and-not-empty test, while a longer value drops its first three
                ' characters: NOTabc gives ファイル名 <> 'abc', and NOT abc keeps the space and gives
                ' <> ' abc'. Any value beginning with those letters is treated this way, e.g. Note
                ' gives <> 'e'. Values shorter than three characters are always equality tests.
                If StrComp(UCase(Left(ファイル名, 3)), "NOT") = 0 Then
                    If Len(ファイル名) = 3 Then
                        mWhere = "ファイル名 IS NOT NULL AND ファイル名 <> ''"
                    Else
                        mWhere = "ファイル名 <> '" & Mid(ファイル名, 4) & "'"
                    End If
                Else
                    mWhere = "ファイル名 = '" & ファイル名 & "'"
                End If
            Else
                mWhere = "ファイル名 = '" & ファイル名 & "'"
            End If
            mAndFlg = True
        End If

        If データの内容 <> "" Then
            データの内容 = Replace(データの内容, "'", "''")
            ' mAndFlg records whether an earlier condition was written, so AND goes only between
            ' conditions; e.g. ファイル名 A and データの内容 B give ファイル名 = 'A' AND データの内容 = 'B'.
            If mAndFlg Then
                mWhere = mWhere & " AND "
            End If

            If Len(データの内容) >= 3 Then
                If StrComp(UCase(Left(データの内容, 3)), "NOT") = 0 Then
                    If Len(データの内容) = 3 Then
                        mWhere = mWhere & "データの内容 IS NOT NULL AND データの内容 <> ''"
                    Else
                        mWhere = mWhere & "データの内容 <> '" & Mid(データの内容, 4) & "'"
                    End If
                Else
                    mWhere = mWhere & "データの内容 = '" & データの内容 & "'"
                End If
            Else
                mWhere = mWhere & "データの内容 = '" & データの内容 & "'"
            End If
            mAndFlg = True
        End If

        If レイヤー名 <> "" Then
            レイヤー名 = Replace(レイヤー名, "'", "''")
            If mAndFlg Then
                mWhere = mWhere & " AND "
            End If

            If Len(レイヤー名) >= 3 Then
                If StrComp(UCase(Left(レイヤー名, 3)), "NOT") = 0 Then
                    If Len(レイヤー名) = 3 Then
                        mWhere = mWhere & "レイヤー名 IS NOT NULL AND レイヤー名 <> ''"
                    Else
                        mWhere = mWhere & "レイヤー名 <> '" & Mid(レイヤー名, 4) & "'"
                    End If
                Else
                    mWhere = mWhere & "レイヤー名 = '" & レイヤー名 & "'"
                End If
            Else
                mWhere = mWhere & "レイヤー名 = '" & レイヤー名 & "'"
            End If
            mAndFlg = True
        End If

        If アークファイル名 <> "" Then
            アークファイル名 = Replace(アークファイル名, "'", "''")
            If mAndFlg Then
                mWhere = mWhere & " AND "
            End If

            If Len(アークファイル名) >= 3 Then
                If StrComp(UCase(Left(アークファイル名, 3)), "NOT") = 0 Then
                    If Len(アークファイル名) = 3 Then
                        mWhere = mWhere & "アークファイル名 IS NOT NULL AND アークファイル名 <> ''"
                    Else
                        mWhere = mWhere & "アークファイル名 <> '" & Mid(アークファイル名, 4) & "'"
                    End If
                Else
                    mWhere = mWhere & "アークファイル名 = '" & アークファイル名 & "'"
                End If
            Else
                mWhere = mWhere & "アークファイル名 = '" & アークファイル名 & "'"
            End If
            mAndFlg = True
        End If

        If アークレイヤー名 <> "" Then
            アークレイヤー名 = Replace(アークレイヤー名, "'", "''")
            If mAndFlg Then
                mWhere = mWhere & " AND "
            End If

            If Len(アークレイヤー名) >= 3 Then
                If StrComp(UCase(Left(アークレイヤー名, 3)), "NOT") = 0 Then
                    If Len(アークレイヤー名) = 3 Then
                        mWhere = mWhere & "アークレイヤー名 IS NOT NULL AND アークレイヤー名 <> ''"
                    Else
                        mWhere = mWhere & "アークレイヤー名 <> '" & Mid(アークレイヤー名, 4) & "'"
                    End If
                Else
                    mWhere = mWhere & "アークレイヤー名 = '" & アークレイヤー名 & "'"
                End If
            Else
                mWhere = mWhere & "アークレイヤー名 = '" & アークレイヤー名 & "'"
            End If
            mAndFlg = True
        End If
        If 属性ファイル名 <> "" Then
            属性ファイル名 = Replace(属性ファイル名, "'", "''")
            If mAndFlg Then
                mWhere = mWhere & " AND "
            End If

            If Len(属性ファイル名) >= 3 Then
                If StrComp(UCase(Left(属性ファイル名, 3)), "NOT") = 0 Then
                    If Len(属性ファイル名) = 3 Then
                        mWhere = mWhere & "属性ファイル名 IS NOT NULL AND 属性ファイル名 <> ''"
                    Else
                        mWhere = mWhere & "属性ファイル名 <> '" & Mid(属性ファイル名, 4) & "'"
                    End If
                Else
                    mWhere = mWhere & "属性ファイル名 = '" & 属性ファイル名 & "'"
                End If
            Else
                mWhere = mWhere & "属性ファイル名 = '" & 属性ファイル名 & "'"
            End If
            mAndFlg = True
        End If
        If 格納データセット <> "" Then
            格納データセット = Replace(格納データセット, "'", "''")
            If mAndFlg Then
                mWhere = mWhere & " AND "
            End If

            If Len(格納データセット) >= 3 Then
                If StrComp(UCase(Left(格納データセット, 3)), "NOT") = 0 Then
                    If Len(格納データセット) = 3 Then
                        mWhere = mWhere & "格納データセット IS NOT NULL AND 格納データセット <> ''"
                    Else
                        mWhere = mWhere & "格納データセット <> '" & Mid(格納データセット, 4) & "'"
                    End If
                Else
                    mWhere = mWhere & "格納データセット = '" & 格納データセット & "'"
                End If
            Else
                mWhere = mWhere & "格納データセット = '" & 格納データセット & "'"
            End If
            mAndFlg = True
        End If

        If 項目 <> "" Then
            項目 = Replace(項目, "'", "''")
            If mAndFlg Then
                mWhere = mWhere & " AND "
            End If

            If Len(項目) >= 3 Then
                If StrComp(UCase(Left(項目, 3)), "NOT") = 0 Then
                    If Len(項目) = 3 Then
                        mWhere = mWhere & "項目 IS NOT NULL AND 項目 <> ''"
                    Else
                        mWhere = mWhere & "項目 <> '" & Mid(項目, 4) & "'"
                    End If
                Else
                    mWhere = mWhere & "項目 = '" & 項目 & "'"
                End If
            Else
                mWhere = mWhere & "項目 = '" & 項目 & "'"
            End If
            mAndFlg = True
        End If

        ' The returned text has no leading WHERE keyword, so the caller supplies it.
        fncZuyouWhere = mWhere

    End Function

    ''' <summary>
    ''' Builds a condition over 図式分類コード, レイヤー名, 格納データセット and 項目 with the same rules as
    ''' fncZuyouWhere: quotes doubled, a NOT prefix turned into a negative test, non-empty
    ''' conditions joined by AND in parameter order, and an empty string when every argument is
    ''' empty.
    ''' </summary>
    Public Function fncZushikiBunruiWhere(Optional ByVal 図式分類コード As String = "", _
                                Optional ByVal レイヤー名 As String = "", _
                                Optional ByVal 格納データセット As String = "", _
                                Optional ByVal 項目 As String = "") As String

        Dim mAndFlg As Boolean = False
        Dim mWhere As String = ""

        If 図式分類コード <> "" Then
            図式分類コード = Replace(図式分類コード, "'", "''")
            If Len(図式分類コード) >= 3 Then
                ' For example, 図式分類コード NOT gives 図式分類コード IS NOT NULL AND 図式分類コード <> '', while NOTx
                ' gives 図式分類コード <> 'x'.
                If StrComp(UCase(Left(図式分類コード, 3)), "NOT") = 0 Then
                    If Len(図式分類コード) = 3 Then
                        mWhere = "図式分類コード IS NOT NULL AND 図式分類コード <> ''"
                    Else
                        mWhere = "図式分類コード <> '" & Mid(図式分類コード, 4) & "'"
                    End If
                Else
                    mWhere = "図式分類コード = '" & 図式分類コード & "'"
                End If
            Else
                mWhere = "図式分類コード = '" & 図式分類コード & "'"
            End If
            mAndFlg = True
        End If

        If レイヤー名 <> "" Then
            レイヤー名 = Replace(レイヤー名, "'", "''")
            If mAndFlg Then
                mWhere = mWhere & " AND "
            End If

            If Len(レイヤー名) >= 3 Then
                If StrComp(UCase(Left(レイヤー名, 3)), "NOT") = 0 Then
                    If Len(レイヤー名) = 3 Then
                        mWhere = mWhere & "レイヤー名 IS NOT NULL AND レイヤー名 <> ''"
                    Else
                        mWhere = mWhere & "レイヤー名 <> '" & Mid(レイヤー名, 4) & "'"
                    End If
                Else
                    mWhere = mWhere & "レイヤー名 = '" & レイヤー名 & "'"
                End If
            Else
                mWhere = mWhere & "レイヤー名 = '" & レイヤー名 & "'"
            End If
            mAndFlg = True
        End If

        If 格納データセット <> "" Then
            格納データセット = Replace(格納データセット, "'", "''")
            If mAndFlg Then
                mWhere = mWhere & " AND "
            End If

            If Len(格納データセット) >= 3 Then
                If StrComp(UCase(Left(格納データセット, 3)), "NOT") = 0 Then
                    If Len(格納データセット) = 3 Then
                        mWhere = mWhere & "格納データセット IS NOT NULL AND 格納データセット <> ''"
                    Else
                        mWhere = mWhere & "格納データセット <> '" & Mid(格納データセット, 4) & "'"
                    End If
                Else
                    mWhere = mWhere & "格納データセット = '" & 格納データセット & "'"
                End If
            Else
                mWhere = mWhere & "格納データセット = '" & 格納データセット & "'"
            End If
            mAndFlg = True
        End If

        If 項目 <> "" Then
            項目 = Replace(項目, "'", "''")
            If mAndFlg Then
                mWhere = mWhere & " AND "
            End If

            If Len(項目) >= 3 Then
                If StrComp(UCase(Left(項目, 3)), "NOT") = 0 Then
                    If Len(項目) = 3 Then
                        mWhere = mWhere & "項目 IS NOT NULL AND 項目 <> ''"
                    Else
                        mWhere = mWhere & "項目 <> '" & Mid(項目, 4) & "'"
                    End If
                Else
                    mWhere = mWhere & "項目 = '" & 項目 & "'"
                End If
            Else
                mWhere = mWhere & "項目 = '" & 項目 & "'"
            End If
            mAndFlg = True
        End If

        fncZushikiBunruiWhere = mWhere

    End Function


    '-----------------------------------------------------------------------------------
    ' 関数名    : fncFileExist
    ' 機能      : ＸＸの存在チェックを行う
    ' 返り値    : 正常終了の場合 ： TRUE
    '           : 異常終了の場合 ： FALSE
    ' 機能説明  : ・指定された「ＸＸ」が存在するかチェックを行う
    '           :
    ' 備考      : 【Function】
    '-----------------------------------------------------------------------------------
    Public Function fncFileExist(ByVal mFileName As String, _
                                 Optional ByVal iiDirAttr As Integer = 0) As Boolean

        ' Errors from GetAttr, such as for a path that does not exist, are not raised to the
        ' caller. Resume Next absorbs them, and the Err check at the end turns them into False.
        On Error Resume Next

        fncFileExist = False

        '-- ファイル名の長さが０だった場合、終了
        If mFileName = "" Then
            Exit Function
        End If

        '-- フォルダが対象の場合、文字列末に"\"が無かったら付加する
        If iiDirAttr = FileAttribute.Directory And Right(mFileName, 1) <> "\" Then
            ' FileAttribute.Directory is 16. Only that exact argument selects folder mode; any
            ' other iiDirAttr value takes the file branch.
            mFileName = mFileName & "\"
        End If

        If iiDirAttr = FileAttribute.Directory Then                     '-- フォルダが対象
            ' In folder mode the Directory bit has to be set in the path's attributes, so a folder
            ' that also carries bits such as ReadOnly still passes.
            If (GetAttr(mFileName) And iiDirAttr) = iiDirAttr Then
                fncFileExist = True
            End If
        Else                                                            '-- フォルダ以外が対象  ファイルはLULUや属性等特定するとシステムバージョンでファイル属性の判定が異なるため
            ' In file mode the attributes only have to differ from exactly Directory, so an
            ' existing file passes whatever other bits it has, and so does a folder whose
            ' attributes include more than the Directory bit.
            If GetAttr(mFileName) <> FileAttribute.Directory Then
                fncFileExist = True
            End If
        End If

        ' This is checked after both branches so that an error in GetAttr overrides whatever value
        ' a branch may have set.
        If Err.Number <> 0 Then
            fncFileExist = False
        End If
        On Error GoTo 0

    End Function

    ''' <summary>
    ''' 読込ファイル種類を判定し、GDB内のレイヤへ書き込む
    ''' </summary>
    ''' <param name="psMeshDir"></param>
    ''' <param name="psShpName"></param>
    ''' <param name="psFileName"></param>
    ''' <param name="psArcFileN"></param>
    ''' <param name="psAtrFileN"></param>
    ''' <returns>0:正常終了, 1:対象ファイルなし・エラー, 2:処理対象外のファイル</returns>
    ''' <remarks></remarks>
    Public Function fncGisDataRead(ByVal psMeshDir As String, _
                            ByVal psShpName As String, ByVal psFileName As String, _
                            ByVal psArcFileN As String, ByVal psAtrFileN As String) As Integer

        Dim mchkFile As Boolean
        Dim mKsNo As Integer
        Dim cFileS(7) As String
        Dim i As Integer, kenNo As Integer
        Dim mSikibetsu As String

        Try
            '4次メッシュコードの抜き出し
            mSikibetsu = Left(Right(psMeshDir, 7), 6)

            ' Just above, the last seven characters of psMeshDir are taken and the final one is
            ' dropped, which expects the folder path to end with a separator; e.g. C:\dm\ABCDEF\
            ' gives ABCDEF. That code is passed to every writer below.
            cFileS(0) = "txt"
            cFileS(1) = "arc"
            cFileS(2) = "pgn"
            cFileS(3) = "pnt"
            cFileS(4) = "atr"
            cFileS(5) = "nod"
            cFileS(6) = "tie"
            cFileS(7) = "msh"

            ' kenNo is the 1-based position of the file's extension in cFileS, or 0 when none
            ' matches: txt 1, arc 2, pgn 3, pnt 4, atr 5, nod 6, tie 7, msh 8. Only the last three
            ' characters are compared, after lower-casing.
            kenNo = 0
            '開くファイルの拡張子を設定
            For i = 0 To 7
                If StrComp(StrConv(Right(psFileName, 3), VbStrConv.Lowercase), cFileS(i), CompareMethod.Text) = 0 Then
                    kenNo = i + 1
                    Exit For
                End If
            Next i
            'GISデータファイルは全て読み込む  'フォルダが入るのを防止
            If kenNo = 0 Then
                ' An unrecognised extension, which includes a folder path with none of these
                ' endings, returns 1.
                fncGisDataRead = 1      'エラーとして1を返す
                Exit Function
            End If

            ' txt, atr, nod and tie files are not imported on their own and return 2; an atr file
            ' is read only as the companion of another file.
            If kenNo = 1 Or kenNo = 5 Or kenNo = 6 Or kenNo = 7 Then  'TXT or ATR or NOD or TIE
                fncGisDataRead = 2     '何もせず終わる
                Exit Function
            End If


            ' The shared atr header index and arrays are reset before each file, so nothing from
            ' the previous file's attributes remains in them.
            ptHeadAtrIndex = New Dictionary(Of String, Integer)
            ReDim ptHeadAtr(0)
            ReDim ptAtrMen(0)

            '属性名をグローバルな変数に取り出してレイヤーテーブルの処理を行う
            If psAtrFileN.Trim() <> "" Then     'atrファイル名がない場合は処理しない
                ' With a blank atr name the shared structures stay empty, and the writers still
                ' receive the blank name.
                mchkFile = fncAtrFileRead(psAtrFileN)
            End If

            ' Each writer runs only when its reader returns False, so these readers signal success
            ' with False. A PGN file also needs its arc companion read this way before fncPgnWrite
            ' runs, and the MSH writer takes no atr file.
            Select Case kenNo
                Case 2  'ARC
                    If Not fncArcFileRead(psFileName) Then mKsNo = fncArcWrite(mSikibetsu, psShpName, psAtrFileN)
                Case 3  'PGN
                    If Not fncPgnFileRead(psFileName) Then
                        If Not fncArcFileRead(psArcFileN) Then
                            mKsNo = fncPgnWrite(mSikibetsu, psShpName, psAtrFileN)
                        End If
                    End If
                Case 4  'PNT
                    If Not fncPntFileRead(psFileName) Then
                        mKsNo = fncPntWrite(mSikibetsu, psShpName, psAtrFileN)
                    End If
                Case 8  'MSH
                    If Not fncMeshFileRead(psFileName, mSikibetsu) Then mKsNo = fncMeshWrite(mSikibetsu, psShpName)
            End Select

            ' 0 is returned whenever no exception occurred, even if a reader returned True and
            ' nothing was written; the writer result in mKsNo is not passed back.
            fncGisDataRead = 0           '関数復帰値を指定

            ' The index is released only on this path; after an exception it keeps its contents
            ' until the next call resets it.
            ptHeadAtrIndex.Clear()
            ptHeadAtrIndex = Nothing
            GC.Collect()

        Catch ex As System.Exception
            ' Exceptions are logged to システムエラー.txt only when gLogDMChk is on, and they always
            ' return 1, the same code as an unrecognised extension.
            If gLogDMChk = True Then
                subMyLogWrite("fncGisDataRead(DMファイル読み込み) Error: " & ex.Message, "システムエラー.txt", True)
            End If
            fncGisDataRead = 1      'エラーとして1を返す
            Exit Function
        End Try

    End Function

End Module

' Runs a WinForms dialog inside ArcMap with two modes: creating a new river geodatabase (personal
' .mdb or file .gdb) or loading an existing one into the current map. The constructor fills the
' editing-target and water-system combos from the master MDB into HensyuTaisyo_List and
' Suikei_List, whose rows follow the same order as the combo items, so SelectedIndex can index
' them. btnCreateGDB_Click checks the inputs, names a time-stamped error log and calls either
' CreateGDB or ImportGDB, depending on which panel IsVisibleImportControls shows. Both paths write
' the module-level settings (GDBNAME, KUBUN, SOKUCHIKEI, VER, MASTERGDB), add layer files and mesh
' layers, and finish in SetCoordinateSys.
Option Compare Text
Imports VB = Microsoft.VisualBasic
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.ArcCatalog
Imports ESRI.ArcGIS.CatalogUI
Imports ESRI.ArcGIS.Catalog
Imports ESRI.ArcGIS.SystemUI
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.DataSourcesFile
Imports ESRI.ArcGIS.DataSourcesGDB

''' <summary>
''' Option Compare Text applies to every string "=" in this class, so checks such as the
''' PLEASESELECT tests, the KUBUN tests and the file-name test in ImportGDB ignore letter case.
''' </summary>
Public Class frmCreateGDB


    '新規作成
    Const DBNothingWarning As String = "マスターデータベースが見つかりません"
    ''' <summary>
    ''' Shown, followed by closing the form, when the master MDB query in InitSuikei or
    ''' InitHensyuTaisyo returns no rows.
    ''' </summary>
    Const DBNothingWarning_Title As String = "新規作成－マスタDBエラー"
    ''' <summary>
    ''' Placeholder text for labels and combos that have no value yet; InputCheck and the combo
    ''' handlers treat it the same as empty text.
    ''' </summary>
    Const PLEASESELECT As String = "（選択してください）"
    Const ZAHYOUKEIKOUHO As String = "都道府県の代表座標系を設定しています。" & vbNewLine & "必要に応じて正しい座標系を設定して下さい"
    Const ZAHYOUKEIKOUHO_Title As String = "新規作成－座標系設定"
    Const INPUTCHECK_Text As String = "以下の項目が選択・入力されていません。" & vbNewLine & "再度選択を行って下さい" & vbNewLine & vbNewLine
    Const INPUTCHECK_Title As String = "ジオデータベース作成"
    Const GDBEXISTS_Text As String = "すでにジオデータベースが存在します。" & vbNewLine & "別のフォルダーを指定して下さい。"
    Const GDBEXISTS_Title As String = "ジオデータベース作成"
    Const RESULT_Text As String = "新規作成が完了しました"
    Const RESULT_Title As String = "ジオデータベース作成"

    Const READGDBPATHNOTHING_Title As String = "ジオデータベース読み込み"
    Const READGDBPATHNOTHING_Text As String = "すでにジオデータベースが存在します。" & vbNewLine & "別のフォルダーを指定して下さい。"
    Const READRESULT_Text As String = "読み込みが完了しました"
    Const READRESULT_Title As String = "ジオデータベース読み込み"

    '河川ジオデータベースの名称
    Public Const KASENGDBNAME As String = "RiverCensusDB"

    '編集対象のテーブル名
    Const HensyuTaisyo_SQLText = "from 編集対象マスター"
    ''' <summary>
    ''' SQL FROM clauses passed to basDBIO.GetMdb2ListInfo, which receives the field list, the
    ''' clause and an optional ORDER BY separately.
    ''' </summary>
    Const SuikeiMei_SQLText = "from 水系マスタ "
    Const Kasen_SQLText = "from 河川マスタ"
    Const Dam_SQLText = "from ダムマスタ"

    '対象が選択されたら変わるグローバル値
    Public HensyuTaisyo_List(,) As String   '対象名,区分,版,測地系
    ''' <summary>
    ''' Columns in field order: 0 water-system name, 1 regional/prefecture code, 2 water-system
    ''' code, 3 representative geodetic system; cboSuikeiSetting_SelectedIndexChanged reads column
    ''' 3.
    ''' </summary>
    Public Suikei_List(,) As String         '水系名(地整都道府県コード)水系コード,代表測地系

    ''' <summary>
    ''' Set-up order matters: the labels and format combos get their defaults first, then the create
    ''' layout is applied, then both master lists are loaded, and either load can close the form
    ''' when the master DB returns nothing.
    ''' </summary>
    Public Sub New()
        InitializeComponent()

        '読込（ワークスペース）かどうかの設定
        labGDBFolder.Text = PLEASESELECT
        '読込（ワークスペース）かどうかの設定
        labSrcGDBFolder.Text = PLEASESELECT

        'インポートか新規作成かを指定（初期値及び表示のタイミングで変わる）
        cboGDBSetting.SelectedIndex = 1         'mdb　か　gdb(小文字)、デフォルトは最新のフォーマットのgdb
        ' Index 1 selects the file-geodatabase entry; index 0 is the personal (.mdb) geodatabase,
        ' matching the 0/1 checks in CreateGDB, ImportGDB and btnSrcGDBSelect_Click.
        cboSrcGDBSetting.SelectedIndex = 1      'mdb　か　gdb(小文字)、デフォルトは最新のフォーマットのgdb

        'インポートタブの表示もしくは新規作成の表示
        Me.IsVisibleImportControls = False

        '編集対象を初期化（MDBから持ってくる）
        Call InitHensyuTaisyo()

        '水系の地方名をすべて読む
        Call InitSuikei()

    End Sub

    ''' <summary>
    ''' The getter reads pnlImport.Visible, so the import panel's visibility is the single flag that
    ''' tells create mode from import mode; the setter rearranges the form for the chosen mode and
    ''' sets that flag last.
    ''' </summary>
    Private Property IsVisibleImportControls() As Boolean
        Get
            Return Me.pnlImport.Visible
        End Get
        Set(ByVal Value As Boolean)
            ' clsDisplayRate is built from the form's handle; its X and Y are used as screen scale
            ' factors for the form size.
            Dim Vdr As New clsDisplayRate(Me.Handle)

            If (Value) Then
                'タイトル
                Me.Text = "ジオデータベース読み込み"
                ' The width is fixed only at a scale of exactly 1.0; at any other X the current
                ' width is kept.
                If Vdr.X = 1.0# Then
                    Me.Width = 636
                End If

                ' Height scales with Y, e.g. Y = 1.25 gives CInt(195 * 1.25) = CInt(243.75) = 244
                ' pixels, small enough to show only the import panel.
                Me.Height = CInt(195 * Vdr.Y)

                Me.pnlCreate.Location = New System.Drawing.Point(3, 68)
                ' In import mode the create panel is hidden and its target, water-system,
                ' coordinate and format controls are disabled, so InputCheck then checks only the
                ' source geodatabase.
                Me.pnlCreate.Visible = False

                'スレが発生するかチェック
                Me.lsvFilter.Visible = False
                Me.lsvFilter.Location = New System.Drawing.Point(174, 90)

                Me.btnFilter.Enabled = False

                Me.cboTypeSetting.Enabled = False
                Me.cboSuikeiSetting.Enabled = False
                Me.cboZahyoKei.Enabled = False

                Me.cboGDBSetting.Enabled = False
                ' The same button runs both modes; btnCreateGDB_Click picks the path from
                ' IsVisibleImportControls, not from this caption.
                Me.btnCreateGDB.Text = "読み込み"

                Me.pnlImport.Location = New System.Drawing.Point(2, 12)
                Me.btnImportGDB.Visible = False
            Else
                'タイトル
                Me.Text = "新規作成"
                If Vdr.X = 1.0# Then
                    Me.Width = 636
                End If
                ' The taller create layout uses the same scaling, e.g. Y = 1.0 gives 350 pixels.
                Me.Height = CInt(350 * Vdr.Y)

                Me.pnlCreate.Location = New System.Drawing.Point(2, 12)
                Me.pnlCreate.Visible = True

                'スレが発生するかチェック
                Me.lsvFilter.Visible = False
                Me.lsvFilter.Location = New System.Drawing.Point(174, 90)

                Me.btnFilter.Enabled = True

                Me.cboTypeSetting.Enabled = True
                Me.cboSuikeiSetting.Enabled = True
                Me.cboZahyoKei.Enabled = True

                Me.cboGDBSetting.Enabled = True
                Me.btnCreateGDB.Text = "作成"

                Me.pnlImport.Location = New System.Drawing.Point(2, 12)
                Me.btnImportGDB.Visible = True
            End If
            ' Assigned last, so the getter reflects the new mode only after the layout above is in
            ' place.
            Me.pnlImport.Visible = Value

        End Set
    End Property

    ''' <summary>
    ''' Loads the water-system master ordered by regional/prefecture code into cboSuikeiSetting and
    ''' keeps the full rows in Suikei_List, in the same order as the combo items.
    ''' </summary>
    Private Sub InitSuikei()
        Dim arrFieldName() As String = New String() {"水系名", "地整都道府県コード", "水系コード", "代表測地系"}

        Try
            Me.cboSuikeiSetting.Items.Clear()

            Dim aryList(,) As String = Nothing
            Dim ord_Str As String = " ORDER BY 地整都道府県コード"
            ' A return of 0 is treated as "no master data": the user is warned and the form is
            ' closed and disposed from inside its own constructor.
            If (basDBIO.GetMdb2ListInfo(basArcCommon.MASTERMDB, arrFieldName, SuikeiMei_SQLText, aryList, ord_Str) = 0) Then
                MsgBox(DBNothingWarning, MsgBoxStyle.OkOnly, DBNothingWarning_Title)
                Me.Close()
                Me.Dispose()

            Else
                ' aryList has four columns, so Length / 4 is the row count, e.g. 48 cells give
                ' rows 0 to 11.
                For I As Integer = 0 To (aryList.Length() / 4) - 1

                    ' Each item reads "<code>) <name>", e.g. code 81 and name X give "81) X"; the
                    ' text is only for display and the row is found again by SelectedIndex.
                    Me.cboSuikeiSetting.Items.Add(aryList(I, 1) & ") " & aryList(I, 0))

                Next
                '水系リストの保存
                Me.Suikei_List = aryList

            End If
        Catch e As Exception
            MsgBox(e.Message, MsgBoxStyle.Critical, "水系リスト作成")

        End Try

    End Sub
    ''' <summary>
    ''' Loads the editing-target master into cboTypeSetting and HensyuTaisyo_List.
    ''' </summary>
    Private Sub InitHensyuTaisyo()
        Dim arrFieldName() As String

        Try
            ' The column order fixes the meaning of HensyuTaisyo_List: 0 target name, 1 category,
            ' 2 geodetic system, 3 version; CreateGDB and ImportGDB index it by these positions.
            arrFieldName = New String() {"編集対象名", "区分", "測地系", "Ver"}
            Me.cboTypeSetting.Items.Clear()

            Dim aryList(,) As String = Nothing
            If (basDBIO.GetMdb2ListInfo(basArcCommon.MASTERMDB, arrFieldName, HensyuTaisyo_SQLText, aryList, "") = 0) Then
                MsgBox(DBNothingWarning, MsgBoxStyle.OkOnly, DBNothingWarning_Title)
                Me.Close()
                Me.Dispose()

            Else
                ' Four fields per row, so Length / 4 is the number of targets.
                For I As Integer = 0 To (aryList.Length() / 4) - 1

                    Me.cboTypeSetting.Items.Add(aryList(I, 0))

                Next

            End If

            ' Assigned even after the empty-result branch, in which case the list stays Nothing.
            Me.HensyuTaisyo_List = aryList

        Catch e As Exception
            MsgBox(e.Message, MsgBoxStyle.Critical, "編集対象コンボリストの初期化")
        End Try

    End Sub
    Private Sub InitKasenDamName()

    End Sub
    ''' <summary>
    ''' Keeps the selected target's category (column 1) in the combo's Tag; an index outside the
    ''' list raises an exception, which is only logged.
    ''' </summary>
    Private Sub cboTypeSetting_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboTypeSetting.SelectedIndexChanged

        Try
            Me.cboTypeSetting.Tag = Me.HensyuTaisyo_List(Me.cboTypeSetting.SelectedIndex, 1)

            'まだ対象が選択されていない場合
            If (Me.cboSuikeiSetting.Text = PLEASESELECT) Or (Me.cboTypeSetting.Text = PLEASESELECT) Then Exit Sub

        Catch ex As Exception
            If gLogDMChk Then subMyLogWrite("cboTypeSetting_SelectedIndexChanged Error(編集対象コンボのクリック時の処理): " & ex.Message, "システムエラー.txt", False)
        End Try

    End Sub

    ''' <summary>
    ''' Wired to SelectedValueChanged. It proposes a coordinate system from the chosen water
    ''' system's representative geodetic value, only once both the target and the water system have
    ''' been chosen.
    ''' </summary>
    Private Sub cboSuikeiSetting_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboSuikeiSetting.SelectedValueChanged

        Try
            '座標系選択中の場合
            If (Me.cboSuikeiSetting.Text = PLEASESELECT) Or (Me.cboTypeSetting.Text = PLEASESELECT) Then Exit Sub

            '平面直角座標系番号を読込んで表示（現状は新播のみ） 1001　などをイジル
            If CInt(Suikei_List(Me.cboSuikeiSetting.SelectedIndex, 3)) > 1000 Then
                ' Values above 1000 are turned into a combo position, e.g. 1005 - 1001 = index 4.
                Me.cboZahyoKei.SelectedIndex = CInt(Suikei_List(Me.cboSuikeiSetting.SelectedIndex, 3)) - 1001
                MsgBox(ZAHYOUKEIKOUHO, MsgBoxStyle.Information, ZAHYOUKEIKOUHO_Title)
            Else
                ' Values of 1000 or less are written as text; CreateGDB later converts this text
                ' with CInt, so it must be numeric.
                Me.cboZahyoKei.Text = Suikei_List(Me.cboSuikeiSetting.SelectedIndex, 3)
                MsgBox(ZAHYOUKEIKOUHO, MsgBoxStyle.Information, ZAHYOUKEIKOUHO_Title)
            End If

        Catch ex As Exception
            If gLogDMChk Then subMyLogWrite("cboSuikeiSetting_TextChanged Error(水系コンボのクリック時の処理): " & ex.Message, "システムエラー.txt", False)
        End Try

    End Sub

    ''' <summary>
    ''' Lets the user pick the output folder; the placeholder is turned into an empty start path so
    ''' the dialog does not receive placeholder text.
    ''' </summary>
    Private Sub btnFolderSelect_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnFolderSelect.Click

        Try
            'ジオデータベース作成先の選択（専用ホルダーを持つ）
            Me.FolderBrowserDialog1.Description = "ジオデータベースを作成するフォルダーを設定して下さい"
            If Me.labGDBFolder.Text = PLEASESELECT Then
                Me.FolderBrowserDialog1.SelectedPath = ""
            Else
                Me.FolderBrowserDialog1.SelectedPath = Me.labGDBFolder.Text
            End If

            Me.FolderBrowserDialog1.ShowDialog()
            ' The result is copied back whatever the dialog returned; on cancel this is the path
            ' the dialog was opened with.
            Me.labGDBFolder.Text = Me.FolderBrowserDialog1.SelectedPath
            Me.FolderBrowserDialog1.Dispose()
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, "ジオデータベース作成フォルダーの選択")
            If gLogDMChk Then subMyLogWrite("btnFolderSelect_Click(ジオデータベース作成フォルダーの選択) Error: " & ex.Message, "システムエラー.txt", False)
        End Try

    End Sub

    ''' <summary>
    ''' Opens an ArcCatalog GxDialog limited to one geodatabase type and puts the chosen path in
    ''' labSrcGDBFolder.
    ''' </summary>
    Private Sub btnSrcGDBSelect_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSrcGDBSelect.Click
        Dim hParentWnd As Integer
        Dim strFullName As String
        Try
            'ArcGISアプリケーションの取得
            Dim arcApp As IGxApplication = My.ArcMap.ThisApplication
            Dim pUid As UID = New UIDClass
            Dim objFact As IObjectFactory = arcApp
            pUid.Value = "esriCatalogUI.GxDialog"
            Dim pGxDialog As IGxDialog = New GxDialog

            'ファイルタイプフィルタをジオデータベースに絞る
            Dim gxFilterCollection As IGxObjectFilterCollection = pGxDialog
            Dim gxFilter As IGxObjectFilter = Nothing

            'ジオデータベース（GDB）フィルタ
            If Me.cboSrcGDBSetting.SelectedIndex = 0 Then
                gxFilter = New GxFilterPersonalGeodatabases
            Else
                gxFilter = New GxFilterFileGeodatabases
            End If
            gxFilterCollection.AddFilter(gxFilter, False)
            pGxDialog.Title = "読み込むジオデータベースを設定して下さい"
            pGxDialog.AllowMultiSelect = False
            Dim gxObjEnum As IEnumGxObject = Nothing

            ' Only the first object of the selection is read, and a blank FullName leaves the
            ' label as it was.
            If pGxDialog.DoModalOpen(hParentWnd, gxObjEnum) = True Then
                Dim gxObj As IGxObject = gxObjEnum.Next
                strFullName = gxObj.FullName
                If Trim(strFullName) <> "" Then
                    Me.labSrcGDBFolder.Text = Trim(strFullName)
                End If
            End If


        Catch ee As Exception
            MsgBox(ee.Message, MsgBoxStyle.Critical, "読み込みジオデータベースの選択")
            If gLogDMChk Then subMyLogWrite("btnSrcGDBSelect_Click(読み込みジオデータベースの選択) Error: " & ee.Message, "システムエラー.txt", False)
        End Try

    End Sub

    ''' <summary>
    ''' Returns one "・item" line for each required input that is missing in the current mode; an
    ''' empty string means all are present.
    ''' </summary>
    Private Function InputCheck() As String
        Dim StrMsg As String
        Try
            StrMsg = ""

            If Me.IsVisibleImportControls Then
                'インポートタイプ

                If Me.labSrcGDBFolder.Text = PLEASESELECT Or Me.labSrcGDBFolder.Text = "" Then
                    StrMsg = StrMsg & "・読み込みジオデータベース" & vbNewLine
                End If
            Else

                ' The first create-mode check assigns rather than appends; this makes no
                ' difference because StrMsg is still empty here.
                If Me.cboTypeSetting.Text = PLEASESELECT Or Me.cboTypeSetting.Text = "" Then
                    StrMsg = "・編集対象" & vbNewLine
                End If

                If Me.cboSuikeiSetting.Text = PLEASESELECT Or Me.cboSuikeiSetting.Text = "" Then
                    StrMsg = StrMsg & "・編集対象水系" & vbNewLine
                End If

                If Me.labGDBFolder.Text = PLEASESELECT Or Me.labGDBFolder.Text = "" Then
                    StrMsg = StrMsg & "・ジオデータベース保存フォルダー" & vbNewLine
                End If

                If Me.cboGDBSetting.Text = PLEASESELECT Or Me.cboGDBSetting.Text = "" Then
                    StrMsg = StrMsg & "・ジオデータベース形式" & vbNewLine
                End If
            End If
            InputCheck = StrMsg

        Catch e As Exception
            If (gLogDMChk) Then subMyLogWrite("InputCheck Error(入力内容のチェック): " & e.Message, "システムエラー.txt", False)
            ' On an exception the result is an empty string, so btnCreateGDB_Click goes ahead as
            ' if every input were present.
            InputCheck = ""
        End Try
    End Function

    ''' <summary>
    ''' Checks the inputs, names the error log and runs the import or create path, depending on the
    ''' current mode.
    ''' </summary>
    Private Sub btnCreateGDB_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCreateGDB.Click
        Dim StrMsg As String = String.Empty
        ' Reset before each run. ImportGDB opens ERRLOGFileName in Notepad at the end only when
        ' this flag is set.
        ERRLOGFlg = False
        Try
            ' A non-empty result lists the missing items under INPUTCHECK_Text and stops before
            ' any geodatabase work starts.
            StrMsg = Me.InputCheck
            If StrMsg <> "" Then
                MsgBox(INPUTCHECK_Text & StrMsg, MsgBoxStyle.Exclamation, INPUTCHECK_Title)
                Exit Sub
            End If

            If (Me.IsVisibleImportControls) Then
                ' The log name starts with a 14-digit yyyyMMddHHmmss stamp, so each run writes to
                ' its own file in ERRLOGPath.
                ERRLOGFileName = ERRLOGPath & ".\" & (Now.ToString("yyyyMMddHHmmss")) & "ジオデータベース読み込みエラー.txt"
                Call ImportGDB()
            Else
                ERRLOGFileName = ERRLOGPath & ".\" & (Now.ToString("yyyyMMddHHmmss")) & "ジオデータベース新規作成エラー.txt"
                Call CreateGDB()
            End If

        Catch ex As Exception
            'キャンセル
            Me.Hide()
            ' CreateGDB and ImportGDB rethrow from their outer Try, so a failure there lands here:
            ' the form is hidden and disposed and the message is only logged.
            Me.Dispose()
            If gLogDMChk Then subMyLogWrite("btnCreateGDB_Click Error: " & ex.Message, "システムエラー.txt", False)
        End Try

    End Sub


    ''' <summary>
    ''' Maps a plane-rectangular zone number to a projected coordinate system and applies it to the
    ''' focus map.
    ''' </summary>
    Private Sub SetCoordinateSys(ByVal Mode As Integer)
        '座標系の設定
        Try
            Dim pDoc As IMxDocument = My.ArcMap.Document
            Dim pMap As IMap = pDoc.FocusMap
            Dim pSpatialReference As ISpatialReference
            Dim pNewSpatialReference As ISpatialReference
            Dim pSpatialReferenceFactory As ISpatialReferenceFactory = _
                New SpatialReferenceEnvironment
            Dim pActiveView As IActiveView

            pNewSpatialReference = Nothing


            '旧測地系の場合、
            If basArcCommon.NewOld <> "新測地" Then
                ' Anything other than "新測地" in NewOld moves the zone into the 1000 range, e.g.
                ' zone 9 becomes 1009.
                Mode = Mode + 1000
            End If

            ' Zones 1 to 19 map to factory code 2442 + zone, e.g. 9 gives 2451; zones 1001 to 1019
            ' map to 30160 + (zone - 1000), e.g. 1009 gives 30169.
            Select Case Mode
                'JGD2000 平面直角座標系
                Case 1
                    pNewSpatialReference = pSpatialReferenceFactory.CreateProjectedCoordinateSystem(2443)
                Case 2
                    pNewSpatialReference = pSpatialReferenceFactory.CreateProjectedCoordinateSystem(2444)
                Case 3
                    pNewSpatialReference = pSpatialReferenceFactory.CreateProjectedCoordinateSystem(2445)
                Case 4
                    pNewSpatialReference = pSpatialReferenceFactory.CreateProjectedCoordinateSystem(2446)
                Case 5
                    pNewSpatialReference = pSpatialReferenceFactory.CreateProjectedCoordinateSystem(2447)
                Case 6
                    pNewSpatialReference = pSpatialReferenceFactory.CreateProjectedCoordinateSystem(2448)
                Case 7
                    pNewSpatialReference = pSpatialReferenceFactory.CreateProjectedCoordinateSystem(2449)
                Case 8
                    pNewSpatialReference = pSpatialReferenceFactory.CreateProjectedCoordinateSystem(2450)
                Case 9
                    pNewSpatialReference = pSpatialReferenceFactory.CreateProjectedCoordinateSystem(2451)
                Case 10
                    pNewSpatialReference = pSpatialReferenceFactory.CreateProjectedCoordinateSystem(2452)
                Case 11
                    pNewSpatialReference = pSpatialReferenceFactory.CreateProjectedCoordinateSystem(2453)
                Case 12
                    pNewSpatialReference = pSpatialReferenceFactory.CreateProjectedCoordinateSystem(2454)
                Case 13
                    pNewSpatialReference = pSpatialReferenceFactory.CreateProjectedCoordinateSystem(2455)
                Case 14
                    pNewSpatialReference = pSpatialReferenceFactory.CreateProjectedCoordinateSystem(2456)
                Case 15
                    pNewSpatialReference = pSpatialReferenceFactory.CreateProjectedCoordinateSystem(2457)
                Case 16
                    pNewSpatialReference = pSpatialReferenceFactory.CreateProjectedCoordinateSystem(2458)
                Case 17
                    pNewSpatialReference = pSpatialReferenceFactory.CreateProjectedCoordinateSystem(2459)
                Case 18
                    pNewSpatialReference = pSpatialReferenceFactory.CreateProjectedCoordinateSystem(2460)
                Case 19
                    pNewSpatialReference = pSpatialReferenceFactory.CreateProjectedCoordinateSystem(2461)

                    '日本測地系（Tokyo）平面直角座標系
                Case 1001
                    pNewSpatialReference = pSpatialReferenceFactory.CreateProjectedCoordinateSystem(30161)
                Case 1002
                    pNewSpatialReference = pSpatialReferenceFactory.CreateProjectedCoordinateSystem(30162)
                Case 1003
                    pNewSpatialReference = pSpatialReferenceFactory.CreateProjectedCoordinateSystem(30163)
                Case 1004
                    pNewSpatialReference = pSpatialReferenceFactory.CreateProjectedCoordinateSystem(30164)
                Case 1005
                    pNewSpatialReference = pSpatialReferenceFactory.CreateProjectedCoordinateSystem(30165)
                Case 1006
                    pNewSpatialReference = pSpatialReferenceFactory.CreateProjectedCoordinateSystem(30166)
                Case 1007
                    pNewSpatialReference = pSpatialReferenceFactory.CreateProjectedCoordinateSystem(30167)
                Case 1008
                    pNewSpatialReference = pSpatialReferenceFactory.CreateProjectedCoordinateSystem(30168)
                Case 1009
                    pNewSpatialReference = pSpatialReferenceFactory.CreateProjectedCoordinateSystem(30169)
                Case 1010
                    pNewSpatialReference = pSpatialReferenceFactory.CreateProjectedCoordinateSystem(30170)
                Case 1011
                    pNewSpatialReference = pSpatialReferenceFactory.CreateProjectedCoordinateSystem(30171)
                Case 1012
                    pNewSpatialReference = pSpatialReferenceFactory.CreateProjectedCoordinateSystem(30172)
                Case 1013
                    pNewSpatialReference = pSpatialReferenceFactory.CreateProjectedCoordinateSystem(30173)
                Case 1014
                    pNewSpatialReference = pSpatialReferenceFactory.CreateProjectedCoordinateSystem(30174)
                Case 1015
                    pNewSpatialReference = pSpatialReferenceFactory.CreateProjectedCoordinateSystem(30175)
                Case 1016
                    pNewSpatialReference = pSpatialReferenceFactory.CreateProjectedCoordinateSystem(30176)
                Case 1017
                    pNewSpatialReference = pSpatialReferenceFactory.CreateProjectedCoordinateSystem(30177)
                Case 1018
                    pNewSpatialReference = pSpatialReferenceFactory.CreateProjectedCoordinateSystem(30178)
                Case 1019
                    pNewSpatialReference = pSpatialReferenceFactory.CreateProjectedCoordinateSystem(30179)
            End Select

            ' Map units are set to meters even when no case matched.
            pMap.MapUnits = esriUnits.esriMeters

            ' With a zone outside both ranges pNewSpatialReference stays Nothing, so the map's
            ' existing spatial reference is kept and no refresh happens.
            If pNewSpatialReference Is Nothing = False Then
                pMap.SpatialReference = pNewSpatialReference
                pActiveView = pMap
                pActiveView.Refresh()
            End If

            pSpatialReference = pMap.SpatialReference()

        Catch e As Exception
            If gLogDMChk Then subMyLogWrite("SetCoordinateSys Error: " & e.Message, "システムエラー.txt", False)
        End Try

    End Sub

    ''レイヤ取り込み
    Public Function AddFC2ArcMap(ByVal GDBPath As String, ByVal GDBType As Integer, ByVal FeatureClassName As String, _
                           ByVal FeatureClassAliasName As String) As Boolean
        ' Opens FeatureClassName in the geodatabase at GDBPath and adds it to the document under
        ' FeatureClassAliasName; the result is True only after the layer has been added and keeps
        ' its default False on any failure.
        Dim pFeatWorkspaceFact As IWorkspaceFactory = Nothing
        Dim pWorkspace As IWorkspace = Nothing
        Dim pFeatWorkspace As IFeatureWorkspace
        Dim pFeatClass As IFeatureClass

        Dim pFeatLayer As IFeatureLayer
        Dim pMap As IMap
        Dim pDoc As IMxDocument

        Try

            ' GDBType 0 opens a personal (Access) workspace and 1 a file geodatabase; any other
            ' value leaves pWorkspace as Nothing, so OpenFeatureClass fails and the catch shows a
            ' message box.
            If GDBType = 0 Then   ' MDB 
                pFeatWorkspaceFact = New AccessWorkspaceFactory
                pWorkspace = pFeatWorkspaceFact.OpenFromFile(GDBPath, 0)

            ElseIf GDBType = 1 Then  ' GDB 

                pFeatWorkspaceFact = New FileGDBWorkspaceFactory
                pWorkspace = pFeatWorkspaceFact.OpenFromFile(GDBPath, 0)

            End If

            ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''

            pFeatWorkspace = pWorkspace
            pFeatClass = pFeatWorkspace.OpenFeatureClass(FeatureClassName)
            pFeatLayer = New FeatureLayer
            pFeatLayer.FeatureClass = pFeatClass
            pFeatLayer.Name = FeatureClassAliasName

            '▼レイヤをマップに追加（Mxd Documentクラス経由）
            pDoc = My.ArcMap.Document
            pMap = pDoc.FocusMap
            pDoc.AddLayer(pFeatLayer)
            AddFC2ArcMap = True

        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, "ArcMapへフィーチャクラスの取込")
        End Try

    End Function

    ''' <summary>
    ''' Loads a .lyr file through a GxLayer and adds its layer to the focus map; it has no handler
    ''' of its own, so errors reach the caller's Try.
    ''' </summary>
    Private Sub AddLayerFile2Map(ByVal LyrFileName As String)
        Dim gxFile As IGxFile
        Dim pGxLayer As IGxLayer
        Dim pDocument As IMxDocument = My.ArcMap.Document
        pGxLayer = New GxLayer
        gxFile = pGxLayer
        gxFile.Path = LyrFileName
        pDocument.FocusMap.AddLayer(pGxLayer.Layer)

    End Sub


    'メッシュ設定
    Private Sub AddLayerFile2Map_Mesh(ByVal LyrFileName As String, ByVal pFeatureClassName As String)
        ' Uses the module-level GDBNAME, so it has to run after CreateGDB or ImportGDB has set
        ' that path.
        Dim GDBPath As String = GDBNAME
        Dim pGroupLayer As ESRI.ArcGIS.Carto.IGroupLayer
        Dim gxFile As IGxFile
        Dim pGxLayer As IGxLayer
        Dim pDocument As IMxDocument
        Dim pMap As IMap
        Dim pMapLayers As IMapLayers
        Dim pFeatLayer As IFeatureLayer
        Dim pMeshLayer As ILayer
        Dim pFeatClass As IFeatureClass
        Dim pFeatWorkspace As IFeatureWorkspace
        Dim pFeatWorkspaceFact As IWorkspaceFactory = Nothing

        Try
            pDocument = My.ArcMap.Document
            pGxLayer = New GxLayer
            gxFile = pGxLayer
            gxFile.Path = LyrFileName

            ' The workspace type comes from the last three characters of the path; any other
            ' ending leaves the factory Nothing, so the OpenFromFile call below fails and the
            ' error is only logged.
            If GDBPath.Substring(GDBPath.Length - 3, 3).ToUpper = "MDB" Then
                pFeatWorkspaceFact = New AccessWorkspaceFactory
            ElseIf GDBPath.Substring(GDBPath.Length - 3, 3).ToUpper = "GDB" Then
                'File gdb
                pFeatWorkspaceFact = New FileGDBWorkspaceFactory
            End If
            pFeatWorkspace = pFeatWorkspaceFact.OpenFromFile(GDBPath, 0)
            'フィーチャクラスを開いてレイヤに設定
            pFeatClass = pFeatWorkspace.OpenFeatureClass(pFeatureClassName)
            ' The layer from the .lyr file keeps its symbology but is pointed at the feature class
            ' in the target geodatabase.
            pFeatLayer = pGxLayer.Layer
            pFeatLayer.FeatureClass = pFeatClass
            pMeshLayer = pFeatLayer

            'mxdocument でとれる mapは焦点が合っているもの，レイヤーを取得し直す
            pDocument = My.ArcMap.Document
            pMap = pDocument.FocusMap
            pMapLayers = pMap

            ' Reuses an existing "メッシュ" group, otherwise creates one at the top of the map
            ' (position 0).
            pGroupLayer = basArcCommon.GetLayerObjct_Grp(pMap, "メッシュ")
            If pGroupLayer Is Nothing Then
                pGroupLayer = New ESRI.ArcGIS.Carto.GroupLayer
                pGroupLayer.Name = "メッシュ"
                pMapLayers.InsertLayer(pGroupLayer, False, 0)

            End If

            If pMeshLayer Is Nothing = False Then
                ' Each mesh layer goes in at position 0 of the group; since CreateGDB and
                ' ImportGDB add Mesh3 first and then Mesh2, Mesh2 ends up above Mesh3.
                pMapLayers.InsertLayerInGroup(pGroupLayer, pMeshLayer, False, 0)

            End If

        Catch ex As Exception
            If gLogDMChk Then subMyLogWrite("AddLayerFile2Map_Mesh Error: " & ex.Message, "システムエラー.txt", False)
        End Try

    End Sub

    '指定したレイヤオブジェクトを取得（フィーチャレイヤのみ対象）
    Public Function fncGetLayerObjct(ByVal psLayerN As String) As ESRI.ArcGIS.Carto.ILayer
        ' Returns the first layer, searching nested layers too, that passes the UID filter and
        ' whose dataset browse name equals psLayerN, or Nothing when none match.
        Dim pMxd As IMxDocument
        Dim pMap As IMap
        Dim pLayer As ESRI.ArcGIS.Carto.ILayer
        Dim pUID As New ESRI.ArcGIS.esriSystem.UID
        Dim pMapLayers As IMapLayers
        Dim pEnumLayer As IEnumLayer
        Dim pDataSet As IDataset

        Try
            pUID.Value = "{E156D7E5-22AF-11D3-9F99-00C04F6BC78E}"
            pMxd = My.ArcMap.Document
            pMap = pMxd.FocusMap

            ' The second argument True makes the enumeration recurse into group layers.
            pEnumLayer = pMap.Layers(pUID, True)
            pEnumLayer.Reset()

            pLayer = pEnumLayer.Next
            While pLayer Is Nothing = False
                pDataSet = pLayer
                ' Under Option Compare Text this comparison ignores case anyway. A layer that
                ' cannot be cast to IDataset throws, and the catch returns Nothing.
                If psLayerN = UCase(pDataSet.BrowseName) Then Exit While
                pLayer = pEnumLayer.Next
            End While

            ' When the loop runs out, pLayer is Nothing, so no match and an empty map both return
            ' Nothing.
            Return pLayer

        Catch ex As Exception
            If gLogDMChk Then subMyLogWrite("fncGetLayerObjct Error: " & ex.Message, "システムエラー.txt", False)
            Return Nothing

        End Try

    End Function

    ''' <summary>
    ''' Opens the filter list filled with the text of every water-system item, in combo order.
    ''' </summary>
    Private Sub btnFilter_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnFilter.Click
        Dim i As Integer
        Try

            Me.lsvFilter.Visible = True

            Me.lsvFilter.ClearItems()
            For i = 0 To cboSuikeiSetting.Items.Count - 1
                Me.lsvFilter.AddItem(CStr(cboSuikeiSetting.Items(i)))
            Next
        Catch ex As Exception
            If gLogDMChk Then subMyLogWrite("btnFilter_Click Error: " & ex.Message, "システムエラー.txt", False)
        End Try

    End Sub

    Private Sub lsvFilter_xSelectNode(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lsvFilter.xSelectNode
        Try
            ' Writing the chosen text back to the combo makes it select the matching item, which
            ' raises the same change handler as picking the item directly.
            cboSuikeiSetting.Text = Me.lsvFilter.SelectedItem
            Me.lsvFilter.Visible = False

        Catch ex As Exception
            If gLogDMChk Then subMyLogWrite("lsvFilter_xSelectNode Error: " & ex.Message, "システムエラー.txt", False)
        End Try

    End Sub

    Private Sub lsvFilter_xClose(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lsvFilter.xClose
        Try
            Me.lsvFilter.Visible = False

        Catch ex As Exception
            If gLogDMChk Then subMyLogWrite("lsvFilter_xClose Error: " & ex.Message, "システムエラー.txt", False)
        End Try

    End Sub

    ''' <summary>
    ''' Switches the form to the import layout.
    ''' </summary>
    Private Sub btnImportGDB_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnImportGDB.Click
        Try
            Me.IsVisibleImportControls = True

        Catch ex As Exception
            If gLogDMChk Then subMyLogWrite("btnImportGDB_Click Error: " & ex.Message, "システムエラー.txt", False)
        End Try
    End Sub

    ''' <summary>
    ''' Creates the geodatabase, copies the master tables and mesh feature classes, records the
    ''' initial settings, adds layer files and sets the coordinate system.
    ''' </summary>
    Private Sub CreateGDB()
        ' CreateGDB is also the name of this method; objCreateGDB is a separate object that
        ' creates the workspace, the datasets and the table copies.
        Dim objCreateGDB As New CreateGDB

        Try
            '河川ジオデータベースの作成
            If Me.cboGDBSetting.SelectedIndex = 0 Then
                'MDB
                GDBNAME = IIf(Microsoft.VisualBasic.Right(Me.labGDBFolder.Text, 1) = "\", Me.labGDBFolder.Text & Me.KASENGDBNAME & ".mdb", Me.labGDBFolder.Text & "\" & KASENGDBNAME & ".mdb")

                ' For .mdb the path is a file, so a plain Dir check is enough; the early exit
                ' leaves the form open so the user can pick another folder.
                If Dir(GDBNAME) <> "" Then
                    'すでに存在する場合、終わり
                    MsgBox(GDBEXISTS_Text, MsgBoxStyle.Information, GDBEXISTS_Title)
                    Exit Sub
                End If
                ' For example the folder D:\data or D:\data\ both give D:\data\RiverCensusDB.mdb;
                ' CreateDataset always gets the folder with a trailing backslash, plus the type 0
                ' and the target's geodetic system (column 2).
                objCreateGDB.createAccessWorkspace(Me.labGDBFolder.Text, Me.KASENGDBNAME)
                objCreateGDB.CreateDataset((IIf(Microsoft.VisualBasic.Right(Me.labGDBFolder.Text, 1) = "\", Me.labGDBFolder.Text, Me.labGDBFolder.Text & "\")), Me.KASENGDBNAME, 0, HensyuTaisyo_List(Me.cboTypeSetting.SelectedIndex, 2))

            ElseIf Me.cboGDBSetting.SelectedIndex = 1 Then
                'FGDB
                GDBNAME = IIf(Microsoft.VisualBasic.Right(Me.labGDBFolder.Text, 1) = "\", Me.labGDBFolder.Text & Me.KASENGDBNAME & ".gdb", Me.labGDBFolder.Text & "\" & KASENGDBNAME & ".gdb")

                ' A file geodatabase is a folder, so the check needs vbDirectory.
                If Dir(GDBNAME, vbDirectory) <> "" Then
                    'すでに存在する場合、終わり
                    MsgBox(GDBEXISTS_Text, MsgBoxStyle.Information, GDBEXISTS_Title)
                    Exit Sub
                End If
                ' Same as the .mdb branch, but with type 1 so the datasets are created in the
                ' .gdb.
                objCreateGDB.createFGDBWorkspace(Me.labGDBFolder.Text, Me.KASENGDBNAME)
                objCreateGDB.CreateDataset((IIf(Microsoft.VisualBasic.Right(Me.labGDBFolder.Text, 1) = "\", Me.labGDBFolder.Text, Me.labGDBFolder.Text & "\")), Me.KASENGDBNAME, 1, HensyuTaisyo_List(Me.cboTypeSetting.SelectedIndex, 2))

            End If

            ' Errors during setup are shown here and not rethrown, so the coordinate system below
            ' is still applied and the completion message still appears.
            Try

                '初期入力値の設定
                Dim Sets(7) As String
                ' Index 0 of Sets is never filled; positions 1 to 7 are category, geodetic system,
                ' version and four empty survey fields, and the DefSetting row is written from
                ' this array.
                Sets(1) = HensyuTaisyo_List(Me.cboTypeSetting.SelectedIndex, 1)             '区分
                Sets(2) = Me.cboZahyoKei.Text                                    '測地系
                Sets(3) = HensyuTaisyo_List(Me.cboTypeSetting.SelectedIndex, 3)                              'Ver
                Sets(4) = ""                                                               '調査管理番号
                Sets(5) = ""                                                               '河川・ダム名
                Sets(6) = ""                                                               '調査年度
                Sets(7) = ""                                                               '調査地区番号

                ' These module-level values are the current settings that code outside this form
                ' reads, and ImportGDB reloads them from the geodatabase.
                KUBUN = Sets(1)
                ' CInt throws if the coordinate combo does not hold a number, which skips the rest
                ' of this block.
                SOKUCHIKEI = CInt(Sets(2))
                VER = Sets(3)
                CHOSAKANRIBANGOU = Sets(4)
                KASENCODE = Sets(5)
                CHOSANENDO = Sets(6)
                CHOSACHIKUBANGOU = Sets(7)

                ' "" and "H18-8" use MasterGDB.mdb, while "H13-10" and "H15-1" use
                ' MasterGDB13.mdb; any other version leaves MASTERGDB as it was before.
                If VER = "" Or VER = "H18-8" Then
                    '新規作成年度から 20年度まで
                    MASTERGDB = BasePath & "MasterGDB.mdb"
                ElseIf (VER = "H13-10" Or VER = "H15-1") Then
                    '18年度まで
                    MASTERGDB = BasePath & "MasterGDB13.mdb"
                End If
                '他のテーブルのコピー条件を設定
                '・レイヤマスター
                objCreateGDB.GDBTableCopy(MASTERGDB, "LAYERKANRI", 0, basArcCommon.GDBNAME, "LAYERKANRI", Me.cboGDBSetting.SelectedIndex)
                '・図式分類
                objCreateGDB.GDBTableCopy(MASTERGDB, "ZUSIKIBUNRUI", 0, basArcCommon.GDBNAME, "ZUSIKIBUNRUI", Me.cboGDBSetting.SelectedIndex)
                '・図式マスター
                objCreateGDB.GDBTableCopy(MASTERGDB, "ZUYOU_KIJYUTSU", 0, basArcCommon.GDBNAME, "ZUYOU_KIJYUTSU", Me.cboGDBSetting.SelectedIndex)
                '・デフォルト設定
                objCreateGDB.GDBTableCopy(MASTERGDB, "DefSetting", 0, basArcCommon.GDBNAME, "DefSetting", Me.cboGDBSetting.SelectedIndex)

                '初期デフォルト値の設定
                InsertGDBTable("DefSetting", "", Sets)

                '▼メッシュ設定
                basArcCommon.CopyFeatureClass(MASTERGDB, basArcCommon.GDBNAME, "Mesh2", "メッシュ")
                ' Both mesh feature classes are copied before the mesh layer files are added
                ' below, because AddLayerFile2Map_Mesh opens them from GDBNAME.
                basArcCommon.CopyFeatureClass(MASTERGDB, basArcCommon.GDBNAME, "Mesh3", "メッシュ")

                '【設定】
                ' レイヤファイルの適用・・・新規作成の場合は一応適用する
                If HensyuTaisyo_List(Me.cboTypeSetting.SelectedIndex, 1) = "ダム" Then
                    'ダム
                    AddLayerFile2Map(BasePath & "ダム.lyr")

                ElseIf HensyuTaisyo_List(Me.cboTypeSetting.SelectedIndex, 1) = "河川" Then
                    '河川
                    AddLayerFile2Map(BasePath & "河川.lyr")

                End If
                ' The base layer file is added for every category, after the category-specific
                ' one.
                AddLayerFile2Map(BasePath & "基盤.lyr")
                'レイヤファイルの適用（メッシュ）
                AddLayerFile2Map_Mesh(BasePath & "３次メッシュ.lyr", "Mesh3")
                ' Mesh3 first, then Mesh2, so Mesh2 is on top inside the group.
                AddLayerFile2Map_Mesh(BasePath & "２次メッシュ.lyr", "Mesh2")


            Catch E As Exception
                MsgBox(E.Message, MsgBoxStyle.Critical, "ジオデータベースへの初期設定作業")
            End Try

            '座標系の設定
            SetCoordinateSys(CInt(Me.cboZahyoKei.Text))
            ' Reached even when the inner setup failed, because the inner catch only shows its
            ' message.
            MsgBox(RESULT_Text, MsgBoxStyle.Information, "ジオデータベース作成")
            Me.Hide()           'フォームを非表示
            Me.Dispose()        'リソースの解放

        Catch E As Exception

            ' Rethrown to btnCreateGDB_Click, which logs it and disposes the form.
            Throw E
        End Try
    End Sub

    ''' <summary>
    ''' Loads an existing river geodatabase: it checks the path and name, reads the saved settings,
    ''' adds only the feature classes the layer master allows for the category, and applies the
    ''' coordinate system.
    ''' </summary>
    Private Sub ImportGDB()
        Dim strMessage As String = String.Empty     'メッセージ保存
        Dim ERRNAME As String = "ジオデータベース読み込みエラー.txt"  'ログファイル名

        Dim queryString As String
        Dim Rets As Integer = 0                 'オブジェクト数
        Dim Features() As String                'フィーチャクラス{FeatureClassName,Type,Type2}の一時テーブルID
        Dim FeatureSets() As String             'フィーチャクラス名{FeatureClassName,Type,Type2}の一時テーブル
        Dim GeoFeatures As List(Of String())        'GeoDBのフィーチャクラス名{FeatureClassName,ショートファイル名,レイヤ名}
        Dim Ari As Boolean                          '在り無し
        Try

            '河川データベース読み込みのための初期設定
            'データベースの存在チェック
            GDBNAME = Me.labSrcGDBFolder.Text
            ' The selected format decides whether a file (.mdb) or a folder (.gdb) must exist.
            If Me.cboSrcGDBSetting.SelectedIndex = 0 Then  'MDB
                If Not System.IO.File.Exists(GDBNAME) Then
                    MsgBox(READGDBPATHNOTHING_Text, MsgBoxStyle.Information, READGDBPATHNOTHING_Title)
                    Exit Sub
                End If

                ' The file name must be exactly RiverCensusDB.mdb, ignoring case under Option
                ' Compare Text; any other name stops the import.
                If Not (Microsoft.VisualBasic.Right(GDBNAME, 3).ToUpper = "MDB" And System.IO.Path.GetFileName(GDBNAME) = "RiverCensusDB.mdb") Then
                    MsgBox("ジオデータベースのファイル形式が異なります。", MsgBoxStyle.Information, READGDBPATHNOTHING_Title)
                    Exit Sub
                End If

            Else 'FGDB
                If Not System.IO.Directory.Exists(GDBNAME) Then
                    MsgBox(READGDBPATHNOTHING_Text, MsgBoxStyle.Information, READGDBPATHNOTHING_Title)
                    Exit Sub
                End If
                ' Same rule for a file geodatabase folder named RiverCensusDB.gdb.
                If Not (Microsoft.VisualBasic.Right(GDBNAME, 3).ToUpper = "GDB" And System.IO.Path.GetFileName(GDBNAME) = "RiverCensusDB.gdb") Then
                    MsgBox("ジオデータベースのファイル形式が異なります。", MsgBoxStyle.Information, READGDBPATHNOTHING_Title)
                    Exit Sub
                End If
            End If

            Try

                '初期入力値の設定
                Dim Sets() As String = Nothing
                ' Fills Sets from the target geodatabase using the same 1-to-7 layout CreateGDB
                ' writes.
                Call basArcCommon.GetSettingData(Sets)

                KUBUN = Sets(1)
                ' A saved geodetic value that is not numeric throws here and goes to the inner
                ' catch.
                SOKUCHIKEI = CInt(Sets(2))
                VER = Sets(3)
                CHOSAKANRIBANGOU = Sets(4)
                KASENCODE = Sets(5)
                CHOSANENDO = Sets(6)
                CHOSACHIKUBANGOU = Sets(7)

                ' Same version-to-master-database rule as in CreateGDB.
                If VER = "" Or VER = "H18-8" Then
                    '新規作成年度から 20年度まで
                    MASTERGDB = BasePath & "MasterGDB.mdb"
                ElseIf (VER = "H13-10" Or VER = "H15-1") Then
                    '18年度まで
                    MASTERGDB = BasePath & "MasterGDB13.mdb"
                End If

                queryString = ""
                Rets = 0 ' 初期化

                ' レイヤ一覧と，ジャンルのみの情報を取得
                ' フィーチャクラス{FeatureClassName,Type,Type2}の一時データが返ってくるといい

                'レイヤーマスターから対象のフィーチャクラス名，タイプ，タイプ２　でリストを作る
                Dim arrFieldName() As String = New String() {"FeatureClassName", "Type", "Type2"}
                ' Filled with columns 0 FeatureClassName, 1 Type, 2 Type2 from the layer master,
                ' ordered by Index.
                Dim aryList(,) As String = Nothing

                'レイヤーマスターから該当するテーブルを探す．（圏域0 排他指定は一時的にはずしてである）
                'OrderがLayerと通しなので全項目検索をかける必要なし.

                'レイヤーマスターから種別別のフィーチャクラスを持ってくる
                If KUBUN = "基盤図" Then

                    ' The base-map category leaves out both environment types; 河川 leaves out dam
                    ' environment and ダム leaves out river environment; any other category leaves
                    ' queryString empty.
                    queryString = " FROM レイヤマスター Where LCode Is Not Null and Type <> '河川環境' and Type <>'ダム環境'"

                ElseIf KUBUN = "河川" Then

                    queryString = " FROM レイヤマスター Where LCode Is Not Null and Type <> 'ダム環境'"

                ElseIf KUBUN = "ダム" Then

                    queryString = " FROM レイヤマスター Where LCode Is Not Null and Type <> '河川環境'"

                End If

                'GeoDBのフィーチャクラス名{FeatureClassName,ショートファイル名,レイヤ名}を持っているデータリストを作成
                'ArcMapのデータフレームにGeoDatabase名として登録する
                GeoFeatures = GetFCNamesFromGeoDatabase(basArcCommon.GDBNAME)

                '新たに追加するレイヤの格納バッファリスト
                Dim vLayerSets As New List(Of String())

                '全てのフィーチャ分析
                Rets = basDBIO.GetMdb2ListInfo(basArcCommon.MASTERMDB, arrFieldName, queryString, aryList, " Order By Index")

                ' With no master rows, vLayerSets stays empty and no feature classes from the
                ' geodatabase are added.
                If Rets <> 0 Then

                    '追加する
                    Dim ChkFlg As Boolean = False
                    'レイヤマスターから大元のフィーチャクラスを指定するとそのまま河川データベースになるので必要ない
                    'よって１回目からfor each に入る

                    For Each fcNameRow As String() In GeoFeatures

                        ChkFlg = False
                        ' Mesh feature classes are skipped here because the mesh layer files add
                        ' them below.
                        If fcNameRow(2) = "Mesh2" Or fcNameRow(2) = "Mesh3" Then
                            'なにもしない
                        Else
                            For I = 0 To Rets - 1
                                ' A row is kept only when some master row matches it on two pairs:
                                ' master FeatureClassName against element 2, and master Type
                                ' against element 0.
                                If aryList(I, 0) = fcNameRow(2) And aryList(I, 1) = fcNameRow(0) Then
                                    ChkFlg = True
                                    Exit For

                                End If
                            Next
                            If Not ChkFlg Then
                                ' Rows with no match are written to this import's log instead of
                                ' being added, so a foreign layer does not stop the import.
                                subMyLogWrite("ジオデータベースのファイル形式が異なります。" & ControlChars.NewLine & "[" & fcNameRow(2) & "]は河川ツールの対象レイヤーではありません。", ERRNAME, True)

                            Else
                                vLayerSets.Add(fcNameRow)

                            End If

                        End If
                    Next

                End If

                'レイヤファイルの適用・・・新規作成の場合は一応適用する
                If KUBUN = "ダム" Then
                    'ダム
                    AddLayerFile2Map(BasePath & "ダム.lyr")

                ElseIf KUBUN = "河川" Then
                    '河川
                    AddLayerFile2Map(BasePath & "河川.lyr")

                End If
                AddLayerFile2Map(BasePath & "基盤.lyr")

                ' Adds the accepted feature classes, after the layer files so they are added to
                ' the map after them.
                Call basArcCommon.AddGeodatabaseToMap(vLayerSets)

                'レイヤファイルの適用（メッシュ）
                AddLayerFile2Map_Mesh(BasePath & "３次メッシュ.lyr", "Mesh3")
                ' Same order as in CreateGDB, giving Mesh2 above Mesh3.
                AddLayerFile2Map_Mesh(BasePath & "２次メッシュ.lyr", "Mesh2")

                '座標系の設定
                For I = 0 To HensyuTaisyo_List.GetUpperBound(0)
                    ' NewOld takes column 2 of the last row whose category and version match the
                    ' loaded settings; with no match it keeps its earlier value, which
                    ' SetCoordinateSys then uses.
                    If HensyuTaisyo_List(I, 1) = KUBUN And HensyuTaisyo_List(I, 3) = VER Then NewOld = HensyuTaisyo_List(I, 2)
                Next
                ' SOKUCHIKEI is the zone number from the geodatabase's saved settings.
                SetCoordinateSys(SOKUCHIKEI)

                ' The form is hidden and disposed before the map is rescaled to the full extent.
                MsgBox(READRESULT_Text, MsgBoxStyle.Information, READRESULT_Title)
                Me.Hide()           'フォームを非表示
                Me.Dispose()        'リソースの解放

                '全画面
                Call MapRescale()

            Catch E As Exception
                MsgBox(E.Message, MsgBoxStyle.Critical, "ジオデータベースへの初期設定作業")
            End Try

        Catch E As Exception
            ' Rethrown to btnCreateGDB_Click; early exits and thrown errors skip the log check
            ' below.
            Throw E

        End Try

        ' ERRLOGFlg is cleared in btnCreateGDB_Click before each run, so Notepad shows this run's
        ' log only when the flag was set during it.
        If ERRLOGFlg Then
            System.Diagnostics.Process.Start("Notepad", ERRLOGFileName)
        End If

    End Sub

End Class

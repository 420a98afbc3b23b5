Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry

''' <summary>新規作成: the CreateGDB command and frmCreateGDB; GetGDBPath's branches.</summary>
Public Class CreateGDBTests
    Inherits HostTest

    ''' <summary>
    ''' Each row is one run of the create form: the three form choices, the file the geodatabase is
    ''' made as, the expected spatial reference text of the メッシュ dataset, the DefSetting values, the
    ''' map's spatial reference code, and any groups the map tree gains after the common ones.
    ''' </summary>
    <Theory>
    <InlineData(0, 1, 1, "RiverCensusDB.gdb", "4612", "基盤図|9", 2451, "")>
    <InlineData(2, 0, 0, "RiverCensusDB.mdb", "4301", "ダム|12", 30172, ",ダム環境{動植物プランクトン{}}")>
    Public Sub CreateMakesRiverGeodatabaseAndAddsItsLayers(type As Integer, suikei As Integer, kind As Integer, gdbFile As String, datum As String, setting As String, srCode As Integer, more As String)
        Dim tmp = TestEnv.NewInstall()
        Dim msgs = TestEnv.CreateThroughForm(tmp, type, suikei, kind)

        Assert.Equal("新規作成が完了しました", msgs.Last())
        ' The create run sets GDBNAME to the new geodatabase path, and its backslashes are turned
        ' into slashes before the compare.
        Assert.Equal(IO.Path.Combine(tmp, gdbFile), GDBNAME.Replace("\", "/"))
        Dim ds = TestEnv.ReadGdb(IO.Path.Combine(tmp, gdbFile))
        Assert.Equal("河川図|流域図|ダム環境|メッシュ|河川環境", ds.ExtendedProperties("FeatureDatasets"))
        Assert.Equal(datum, ds.ExtendedProperties("SR:メッシュ"))
        Assert.Equal(7, ds.Tables("ZUSIKIBUNRUI").Rows.Count)
        ' Both tables start empty, and adding the two counts checks both at once because neither
        ' count can be negative.
        Assert.Equal(0, ds.Tables("LAYERKANRI").Rows.Count + ds.Tables("ZUYOU_KIJYUTSU").Rows.Count)
        Dim def = ds.Tables("DefSetting").Rows.Cast(Of DataRow).Single()
        ' The single DefSetting row's columns 1 to 3 are joined, and the third column is the same
        ' for every row of the theory.
        Assert.Equal(setting & "|H18-8", def(1) & "|" & def(2) & "|" & def(3))
        Assert.Equal("メッシュ|メッシュ", ds.Tables("Mesh2").ExtendedProperties("FeatureDataset") & "|" & ds.Tables("Mesh3").ExtendedProperties("FeatureDataset"))

        Assert.Equal("メッシュ{２次メッシュ,３次メッシュ},基盤{河川図{},流域図{}}" & more, TestEnv.MapTree())
        Assert.Equal(srCode, GeometryBridge.SpatialReferenceCode(TestEnv.Map.SpatialReference))
    End Sub

    <Fact>
    Public Sub SecondCreateIntoTheSameFolderIsRefused()
        Dim tmp = TestEnv.NewInstall()
        TestEnv.CreateThroughForm(tmp, 0, 1, 1)
        ' The write time of gdb.xml is kept so the test can show that the refused second run did
        ' not rewrite the geodatabase.
        Dim made = File.GetLastWriteTimeUtc(IO.Path.Combine(tmp, "RiverCensusDB.gdb", "gdb.xml"))
        ' A new map and an empty GDBNAME clear what the first run left, so the refusal comes from
        ' the existing folder and not from the layers-already-added check that
        ' GetGDBPathFindsMeshLayerOrMasterLayerOrNone shows.
        CType(TestEnv.Host.Application.Document, ESRI.ArcGIS.ArcMapUI.MxDocument).NewMap()
        GDBNAME = ""

        ' After the refusal the form stays open, so the extra step presses its cancel button.
        Dim msgs = TestEnv.CreateThroughForm(tmp, 0, 1, 1, Sub(f) CType(f, frmCreateGDB).btnCancel.PerformClick())

        Assert.Equal("すでにジオデータベースが存在します。" & vbNewLine & "別のフォルダーを指定して下さい。", msgs.Last())
        Assert.Equal(made, File.GetLastWriteTimeUtc(IO.Path.Combine(tmp, "RiverCensusDB.gdb", "gdb.xml")))
        Assert.Equal(0, TestEnv.Map.LayerCount)
    End Sub

    <Fact>
    Public Sub EmptyMasterShowsMasterNotFound()
        Dim tmp = TestEnv.NewInstall()
        Dim mdb = IO.Path.Combine(tmp, "src", "SoldaDor", "RiverCensus", "data", "Master.mdb")
        ' The master's bytes are kept so that the Finally can put the file back even when the
        ' modal run throws.
        Dim ds = TestEnv.ReadGdb(mdb), kept = File.ReadAllBytes(mdb)
        ds.Tables("編集対象マスター").Rows.Clear()
        ds.WriteXml(mdb, XmlWriteMode.WriteSchema)
        Dim msgs As New List(Of String)

        ' the form closes and disposes itself in its constructor, and the command then does not show it
        Try
            TestEnv.RunModal(Sub() TestEnv.Host.Click("CreateGDB"), TestEnv.Ok(msgs))
        Finally
            File.WriteAllBytes(mdb, kept)
        End Try

        Assert.Equal({"マスターデータベースが見つかりません"}, msgs)
    End Sub

    <Fact>
    Public Sub GetGDBPathFindsMeshLayerOrMasterLayerOrNone()
        Dim tmp = TestEnv.NewInstall()
        Dim msgs As New List(Of String)
        Dim p = "", found As Boolean
        ' none: create mode goes on; import mode says the layers are not ready
        Assert.True(InitLoadBaseSetting(0))
        Assert.True(GetGDBPath(p, 0))
        TestEnv.RunModal(Sub() found = GetGDBPath(p, 1), TestEnv.Ok(msgs))
        Assert.False(found)
        Assert.Equal("レイヤーの準備ができていません" & vbCrLf & "新規作成から新たにジオデータベースを作成して下さい。", msgs.Single())

        ' a mesh layer in the map: its geodatabase, and the create command refuses to start
        TestEnv.CreateThroughForm(tmp, 0, 1, 1)
        Dim gdb = GDBNAME
        ' Both cases below share this check: p is cleared first so a stale path cannot pass the
        ' compare, and msgs is cleared so Single sees only the create command's refusal.
        Dim findsGdbAndCreateRefuses =
            Sub()
                p = ""
                Assert.True(GetGDBPath(p, 1))
                Assert.Equal(gdb.Replace("\", "/"), p.Replace("\", "/"))
                msgs.Clear()
                TestEnv.RunModal(Sub() TestEnv.Host.Click("CreateGDB"), TestEnv.Ok(msgs))
                Assert.StartsWith("すでに河川ツールの対象レイヤーが ArcMap に追加されているようです。", msgs.Single())
            End Sub
        findsGdbAndCreateRefuses()

        ' a layer named by a レイヤマスター FileName that is also its feature class's name: that geodatabase too
        Assert.True(CopyFeatureClass(MASTERGDB, gdb, "K_SUIIKI_PGN", "河川図"))
        Dim master = TestEnv.ReadGdb(MASTERMDB)
        ' Renaming the master's FileName for ksuiiki.pgn to the feature class name lets the added
        ' layer's name match a レイヤマスター entry.
        master.Tables("レイヤマスター").Select("FileName = 'ksuiiki.pgn'")(0)("FileName") = "K_SUIIKI_PGN"
        master.WriteXml(MASTERMDB, XmlWriteMode.WriteSchema)
        ' A new map drops the mesh layers, so this one layer is the only way GetGDBPath can reach
        ' the geodatabase.
        CType(TestEnv.Host.Application.Document, ESRI.ArcGIS.ArcMapUI.MxDocument).NewMap()
        Dim fl As New FeatureLayer With {.Name = "K_SUIIKI_PGN"}
        fl.FeatureClass = CType(Workspace.Open(gdb), IFeatureWorkspace).OpenFeatureClass("K_SUIIKI_PGN")
        TestEnv.Map.AddLayer(fl)
        findsGdbAndCreateRefuses()
    End Sub

    <Fact>
    Public Sub DatasetAndTableCopyFailuresAreReported()
        Dim tmp = TestEnv.NewInstall()
        TestEnv.CreateThroughForm(tmp, 0, 1, 1)
        Dim msgs As New List(Of String), done = True

        ' the five feature datasets are there already
        TestEnv.RunModal(Sub() done = New CreateGDB().CreateDataset(tmp & "/", "RiverCensusDB", 1, "新測地"), TestEnv.Ok(msgs))
        Assert.False(done)
        Assert.Equal("フィーチャデータセットを作成できませんでした。" & vbCrLf & "エラー番号： 109", msgs.Single())

        ' a master table with a field name the geodatabase cannot take is not copied
        Dim master = TestEnv.ReadGdb(MASTERGDB)
        master.Tables("ZUSIKIBUNRUI").Columns(2).ColumnName = "レイヤー 名"
        master.WriteXml(MASTERGDB, XmlWriteMode.WriteSchema)
        ' GDBTableCopy returns False and leaves no ZUSIKIBUNRUI2 table behind.
        Assert.False(New CreateGDB().GDBTableCopy(MASTERGDB, "ZUSIKIBUNRUI", 0, GDBNAME, "ZUSIKIBUNRUI2", 1))
        Assert.False(TestEnv.ReadGdb(GDBNAME).Tables.Contains("ZUSIKIBUNRUI2"))
    End Sub
End Class

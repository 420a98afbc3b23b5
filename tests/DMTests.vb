''' <summary>
''' DM files: the readers on good and bad files; インポート (mesh folders, kankyo.ctl,
''' 新規レイヤー追加) through frmImportGDB; エクスポート through frmExportGDB and the export→import round trip.
''' </summary>
Public Class DMTests
    Inherits HostTest

    ''' <summary>
    ''' Every DM file these tests write or read back goes through this code page, so the Japanese
    ''' attribute values survive the round trip.
    ''' </summary>
    Private Shared ReadOnly SJis As Text.Encoding = Text.Encoding.GetEncoding("shift_jis")
    ''' <summary>
    ''' One LAYERKANRI code for each layer that WriteMeshFolder fills: the kchusin arcs, the ksuiiki
    ''' arcs, the ksuiiki polygons, the rkansoku points and the rsohan mesh.
    ''' </summary>
    Private Shared ReadOnly LayerKanriRows() As String = {"KL1001", "KL1002", "KA1003", "RP2001", "RA2002"}

    ''' <summary>Writes a Shift_JIS DM file dir/name and returns its path.</summary>
    Private Shared Function Dm(dir As String, name As String, ParamArray lines() As String) As String
        ' CreateDirectory does nothing when the folder already exists, so many files can go into
        ' one folder and a file can be rewritten by name.
        Directory.CreateDirectory(dir)
        File.WriteAllLines(Path.Combine(dir, name), lines, SJis)
        Return Path.Combine(dir, name)
    End Function

    ''' <summary>
    ''' Writes the input mesh folder 533945 (a new temp folder when dir is not given): a line, a polygon from two arcs,
    ''' a point, a 2x2 flood mesh, their attributes. Returns the folder.
    ''' </summary>
    Private Shared Function WriteMeshFolder(Optional dir As String = Nothing) As String
        ' Each call gets a fresh GUID folder, so separate calls never read each other's files.
        dir = If(dir, Path.Combine(Path.GetTempPath(), "dm-" & Guid.NewGuid().ToString("N")))
        ' In each header, the count after the file name is the number of lines in the whole file,
        ' header included: 1 header, 1 record and 2 points give 4. A record line gives the code,
        ' the number and the point count.
        Dm(dir, "kchusin.arc", "FH,533945,kchusin.arc,4,001", "KL1001,00100001,2,0", "1000.00,2000.00", "9000.00,8000.00")
        Dm(dir, "kchusin.atr", "FH,533945,kchusin.atr,2,001", "KL1001,00100001,1,多摩川")
        ' Two arcs of 3 points each give 1 + (1 + 3) × 2 = 9 lines.
        Dm(dir, "ksuiiki.arc", "FH,533945,ksuiiki.arc,9,002", "KL1002,00200001,3,0", "2000.00,2000.00", "2000.00,4000.00", "4000.00,4000.00",
           "KL1002,00200002,3,0", "2000.00,2000.00", "4000.00,2000.00", "4000.00,4000.00")
        ' A polygon record lists its arcs by number, one per line, and a leading minus marks an
        ' arc taken in reverse.
        Dm(dir, "ksuiiki.pgn", "FH,533945,ksuiiki.pgn,4,003", "KA1003,00001,2,0", "00200001", "-00200002")
        Dm(dir, "ksuiiki.atr", "FH,533945,ksuiiki.atr,2,003", "KA1003,00001,1,本川水域")
        ' The point record's fourth value, 7, is read as the point's Id.
        Dm(dir, "rkansoku.pnt", "FH,533945,rkansoku.pnt,3,004", "RP2001,00001,1,7", "5000.00,5000.00")
        Dm(dir, "rkansoku.atr", "FH,533945,rkansoku.atr,2,004", "RP2001,00001,2,石原,8305010001")
        ' The import takes 図名 from the first line, 項目11 as g5, 項目12 as h and 項目21 as i9, and the
        ' tenth line names the sheet file itself.
        Dm(dir, "533945.txt", "533945", "b", "c", "d", "e", "f", "g1,g2,g3,g4,g5", "h", "i1,i2,i3,i4,i5,i6,i7,i8,i9", "533945.txt")
        ' The four attribute names follow the 2 columns, the 2 rows and the name count 4. Each
        ' cell line gives the code, the cell number and the four values.
        Dm(dir, "rsohan.msh", "MH,533945,rsohan.msh,5,0,0,0,0,10000,10000,10000,10000,0,2,2,4,湛水深,メッシュ番号,氾濫条件,河川コード",
           "RA2002,1,0.5,1,A,8305010001", "RA2002,2,1.5,2,B,8305010001", "RA2002,3,0,3,A,8305010001", "RA2002,4,2,4,C,8305010001")
        Return dir
    End Function

    ''' <summary>A fresh install with a river geodatabase made by the create command (河川, 多摩川, .gdb); returns tmp.</summary>
    Private Shared Function NewRiverGdb() As String
        Dim tmp = TestEnv.NewInstall()
        TestEnv.CreateThroughForm(tmp, 1, 1, 1)
        Return tmp
    End Function

    ''' <summary>
    ''' Clicks インポート, picks folder through the folder button (its dialog is closed, keeping the folder), selects
    ''' entries, runs onForm on the form and presses the import button; notes the message and presses OK; then runs
    ''' more. Returns the messages shown.
    ''' </summary>
    Private Shared Function ImportThroughForm(folder As String, entries() As String, Optional onForm As Action(Of frmImportGDB) = Nothing,
                                              Optional more As Action(Of Form) = Nothing) As List(Of String)
        Dim msgs As New List(Of String)
        ' The steps are taken in order, one for each modal window, as the summary lists them.
        Dim steps As New List(Of Action(Of Form)) From {
            Sub(f)
                Dim frm = CType(f, frmImportGDB)
                frm.labInputFolder.Text = folder
                ' BeginInvoke holds the click until this step has returned, so the folder dialog
                ' that the click opens is met as a window of its own.
                frm.BeginInvoke(Sub() frm.btnFolderSelect.PerformClick())
            End Sub,
            Sub(d) d.Close(),
            Sub(f)
                Dim frm = CType(f, frmImportGDB)
                For i = 0 To frm.lstImportFolderList.Items.Count - 1
                    ' Each listed entry is selected and every other entry is cleared, so an empty
                    ' array leaves nothing selected.
                    frm.lstImportFolderList.SetSelected(i, entries.Contains(CStr(frm.lstImportFolderList.Items(i))))
                Next
                ' onForm runs before the queued import press, so it can press import itself, and
                ' the queued press then becomes the second one.
                If onForm IsNot Nothing Then onForm(frm)
                frm.BeginInvoke(Sub() frm.btnImport.PerformClick())
            End Sub,
            TestEnv.Ok(msgs)}
        ' more is answered after the OK, for a form that stays open after its message.
        If more IsNot Nothing Then steps.Add(more)
        TestEnv.RunModal(Sub() TestEnv.Host.Click("ImportGDB"), steps.ToArray())
        Return msgs
    End Function

    ''' <summary>Clicks エクスポート, fills the form and presses エクスポート; then runs more. Returns the messages shown.</summary>
    Private Shared Function ExportThroughForm(outDir As String, meshes As String, ParamArray more() As Action(Of Form)) As List(Of String)
        Dim msgs As New List(Of String)
        Dim steps As New List(Of Action(Of Form)) From {
            Sub(f)
                Dim frm = CType(f, frmExportGDB)
                frm.txtOutputFolder.Text = outDir
                frm.txtMeshCd.Text = meshes
                frm.BeginInvoke(Sub() frm.btnExport.PerformClick())
            End Sub,
            TestEnv.Ok(msgs)}
        ' The extra steps follow the OK of the export message.
        steps.AddRange(more)
        TestEnv.RunModal(Sub() TestEnv.Host.Click("ExportGDB"), steps.ToArray())
        Return msgs
    End Function

    ''' <summary>A feature class's rows as text: fields after OBJECTID, the shape normalized, numbers rounded to 7 places.</summary>
    Private Shared Function Rows(gdb As String, fc As String) As List(Of String)
        Dim reader As New NetTopologySuite.IO.WKTReader()
        Dim result As New List(Of String)
        For Each r As DataRow In TestEnv.ReadGdb(gdb).Tables(fc).Rows
            ' Shape holds WKT. Normalize puts each geometry into canonical vertex order, so a ring
            ' that starts at another vertex or runs the other way still compares equal.
            Dim g = reader.Read(CStr(r("Shape")))
            g.Normalize()
            ' Skip(2) drops OBJECTID and Shape, and DBNull becomes an empty string.
            Dim s = g.AsText() & "|" & String.Join("|", r.ItemArray.Skip(2).Select(Function(v) CStr(If(IsDBNull(v), "", v))))
            ' Every decimal number, exponent included, is rounded to 7 places, so
            ' 35.708333333333336 becomes 35.7083333 and tiny floating differences between export
            ' and import do not count.
            result.Add(Text.RegularExpressions.Regex.Replace(s, "-?\d+\.\d+(E-?\d+)?", Function(m) Math.Round(Double.Parse(m.Value), 7).ToString()))
        Next
        ' Sorting makes the list independent of row order.
        result.Sort()
        Return result
    End Function

    '----- readers -----

    <Fact>
    Public Sub ArcReaderFillsArcsWithASpareSlotAndRefusesAShortFile()
        Dim dir = WriteMeshFolder()
        ' The readers return False when the file is read and True when it is refused, and they
        ' fill shared module arrays. Arc 1 fills points 0 to 2, arc 2 fills points 3 to 5, and a
        ' spare third head past the end holds position 6.
        Assert.False(fncArcFileRead(Path.Combine(dir, "ksuiiki.arc")))
        Assert.Equal(3, ptHeadArc.Length)
        Assert.Equal("00200002|3|3|KL1002", ptHeadArc(1).sOrgNum & "|" & ptHeadArc(1).lRecCnt & "|" & ptHeadArc(1).lPosition & "|" & ptHeadArc(1).sBunruiCd)
        Assert.Equal(6, ptHeadArc(2).lPosition)
        Assert.Equal(4000.0, ptPointArc(5).dX)

        ' the header counts more lines than the file holds; a record whose points run past the end
        Assert.True(fncArcFileRead(Dm(dir, "bad.arc", "FH,533945,bad.arc,5,001", "KL1001,1,2,0", "1,2", "3,4")))
        Assert.True(fncArcFileRead(Dm(dir, "bad.arc", "FH,533945,bad.arc,3,001", "KL1001,1,2,0", "1,2")))
        ' After both refusals, the arrays still hold the second arc of ksuiiki.arc.
        Assert.Equal("00200002", ptHeadArc(1).sOrgNum)
    End Sub

    <Fact>
    Public Sub PointReaderReadsIdAndRefusesAnUnreadableCoordinate()
        Dim dir = WriteMeshFolder()
        Assert.False(fncPntFileRead(Path.Combine(dir, "rkansoku.pnt")))
        Assert.Equal("00001|7|5000|5000", ptHeadPnt(0).sOrgNum & "|" & ptHeadPnt(0).lID & "|" & ptPointPnt(0).dX & "|" & ptPointPnt(0).dY)

        ' A semicolon in place of the comma leaves the coordinate unreadable.
        Assert.True(fncPntFileRead(Dm(dir, "bad.pnt", "FH,533945,bad.pnt,3,004", "RP2001,00001,1,0", "5000.00;5000.00")))
    End Sub

    <Fact>
    Public Sub PolygonReaderGivesArcNumbersPerPolygonAndRefusesAnotherHeader()
        Dim dir = WriteMeshFolder()
        Assert.False(fncPgnFileRead(Path.Combine(dir, "ksuiiki.pgn")))
        Assert.Equal("00001", ptHeadPgn(0).sOrgNum)
        ' Arc numbers are kept as text with their sign, keyed by the polygon number.
        Assert.Equal({"00200001", "-00200002"}, ptDictionaryOfPolygonAndArcNo("00001"))

        ' A header that starts LH instead of FH is refused, and so is a file that does not exist.
        Assert.True(fncPgnFileRead(Dm(dir, "bad.pgn", "LH,533945,bad.pgn,4,003", "KA1003,00001,2,0", "00200001", "-00200002")))
        Assert.True(fncPgnFileRead(Path.Combine(dir, "missing.pgn")))
    End Sub

    <Fact>
    Public Sub AttributeReaderIndexesRecordsAndRefusesAWrongValueCount()
        Dim dir = WriteMeshFolder()
        Assert.False(fncAtrFileRead(Path.Combine(dir, "rkansoku.atr")))
        ' ptHeadAtrIndex maps a record number to its head, and lPosition and lRecCnt mark the
        ' slice of the flat ptAtrMen array that holds that record's values.
        Dim i = ptHeadAtrIndex("00001")
        Assert.Equal(2, ptHeadAtr(i).lRecCnt)
        Assert.Equal({"石原", "8305010001"}, ptAtrMen.Skip(ptHeadAtr(i).lPosition).Take(2))

        Assert.True(fncAtrFileRead(Dm(dir, "bad.atr", "FH,533945,bad.atr,2,004", "RP2001,00001,3,石原,8305010001")))
    End Sub

    <Fact>
    Public Sub MeshReaderKeysTheCellValuesByNumberAndRefusesTooFewCells()
        Dim dir = WriteMeshFolder()
        Assert.False(fncMeshFileRead(Path.Combine(dir, "rsohan.msh"), "533945"))
        ' Mesh values are keyed by cell number, so cell 2's line gives 1.5, 2, B and the river
        ' code.
        Assert.Equal({"1.5", "2", "B", "8305010001"}, ptAtrMen.Skip(ptHeadAtr(ptHeadAtrIndex("2")).lPosition).Take(4))

        ' 1 column x 2 rows cannot hold 3 cells
        Assert.True(fncMeshFileRead(Dm(dir, "bad.msh", "MH,533945,bad.msh,4,0,0,0,0,10000,10000,10000,10000,0,1,2,4,a,b,c,d",
                                       "RA2002,1,0,1,A,x", "RA2002,2,0,2,A,x", "RA2002,3,0,3,A,x"), "533945"))
    End Sub

    '----- jobs -----

    <Fact>
    Public Sub ImportReadsTheMeshFolderIntoItsFeatureClassesAtThePlace()
        Dim tmp = NewRiverGdb()
        WriteMeshFolder(Path.Combine(tmp, "in", "533945"))

        Dim msgs = ImportThroughForm(Path.Combine(tmp, "in"), {"533945"})

        Assert.Equal({"インポートが終了しました。"}, msgs)
        Dim reader As New NetTopologySuite.IO.WKTReader()
        Dim pnt = TestEnv.ReadGdb(GDBNAME).Tables("R_KANSOKU_PNT").Rows.Cast(Of DataRow).Single()
        Dim p = reader.Read(CStr(pnt("Shape"))).Coordinate
        ' Local units map into degrees. From the polygon below, 2000 units is 0.025° east and
        ' about 0.016667° north, counted from 139.625 E and 35.666667 N, so (5000, 5000) lands at
        ' 139.6875, 35.708333.
        Assert.Equal(139.6875, p.X, 9)
        Assert.Equal(35.708333333, p.Y, 8)
        Assert.Equal("7|石原|8305010001|533945", pnt("Id") & "|" & pnt("観測所名") & "|" & pnt("河川コード") & "|" & pnt("Mesh_Cd"))
        Dim arc = TestEnv.ReadGdb(GDBNAME).Tables("K_CHUSIN_ARC").Rows.Cast(Of DataRow).Single()
        ' The arc carries its name from kchusin.atr and the mesh code 533945.
        Assert.Equal("多摩川|>|533945", arc("河川名") & "|" & arc("Arrow_Id") & "|" & arc("Mesh_Cd"))
        Dim pgn = TestEnv.ReadGdb(GDBNAME).Tables("K_SUIIKI_PGN").Rows.Cast(Of DataRow).Single()
        Dim env = reader.Read(CStr(pgn("Shape"))).EnvelopeInternal
        ' The square from 2000 to 4000 becomes 139.65–139.675 E by 35.68333–35.7 N.
        Assert.Equal("139.65,35.68333,139.675,35.7|本川水域", String.Join(",", {env.MinX, env.MinY, env.MaxX, env.MaxY}.Select(Function(v) Math.Round(v, 5))) & "|" & pgn("水域名"))
        Assert.Equal(2, Rows(GDBNAME, "K_SUIIKI_ARC").Count)
        Dim cells = Rows(GDBNAME, "R_SOHAN_MSH")
        Assert.Equal(4, cells.Count)
        ' Cell 2 is the east half of the south half of the 10000 × 10000 mesh, 139.6875–139.75 E
        ' by 35.6666667–35.7083333 N, and it carries its four values and the mesh code.
        Assert.Contains(cells, Function(c) c.StartsWith("POLYGON ((139.6875 35.6666667, 139.6875 35.7083333, 139.75 35.7083333, 139.75 35.6666667, 139.6875 35.6666667))|0|1.5|2|B|8305010001|533945"))
        ' Layers are named with their code in brackets and grouped under 河川図.
        Assert.Contains("河川図{河川中心線(KL1001),水域界(KL1002),水域(KA1003)}", TestEnv.MapTree())
        Dim sheet = TestEnv.ReadGdb(GDBNAME).Tables("ZUYOU_KIJYUTSU").Rows.Cast(Of DataRow).Single()
        Assert.Equal("533945|g5|h|i9", sheet("図名") & "|" & sheet("項目11") & "|" & sheet("項目12") & "|" & sheet("項目21"))
    End Sub

    <Fact>
    Public Sub ImportGoesOnAfterAPolygonWithoutArcsAndClosesAnOpenRingWithAReversedArc()
        ' polygon 1 names only a missing arc; polygon 2 lists its arcs so that the ring stays open until the
        ' reversed arc at its head is added once more (a square 2000-4000)
        Dim tmp = NewRiverGdb()
        Dim dir = Path.Combine(tmp, "in", "533945")
        ' Arc 1 runs up the west side, arc 2 runs across the top and down the east side, and arc 3
        ' runs back along the bottom.
        Dm(dir, "ksuiiki.arc", "FH,533945,ksuiiki.arc,11,002", "KL1002,00200001,2,0", "2000.00,2000.00", "2000.00,4000.00",
           "KL1002,00200002,3,0", "2000.00,4000.00", "4000.00,4000.00", "4000.00,2000.00", "KL1002,00200003,2,0", "4000.00,2000.00", "2000.00,2000.00")
        ' Polygon 1 names arc 00209999, which the arc file lacks, and polygon 2 lists arc 3
        ' reversed before arcs 1 and 2.
        Dm(dir, "ksuiiki.pgn", "FH,533945,ksuiiki.pgn,7,003", "KA1003,00001,1,0", "00209999", "KA1003,00002,3,0", "-00200003", "00200001", "00200002")
        Dm(dir, "ksuiiki.atr", "FH,533945,ksuiiki.atr,3,003", "KA1003,00001,1,a", "KA1003,00002,1,b")

        Assert.Equal({"インポートが終了しました。"}, ImportThroughForm(Path.Combine(tmp, "in"), {"533945"}))

        ' Single shows that polygon 1 gave no feature, while the import still finished polygon 2,
        ' whose attribute is b.
        Dim pgn = TestEnv.ReadGdb(GDBNAME).Tables("K_SUIIKI_PGN").Rows.Cast(Of DataRow).Single()
        Dim env = New NetTopologySuite.IO.WKTReader().Read(CStr(pgn("Shape"))).EnvelopeInternal
        Assert.Equal("139.65,35.68333,139.675,35.7|b", String.Join(",", {env.MinX, env.MinY, env.MaxX, env.MaxY}.Select(Function(v) Math.Round(v, 5))) & "|" & pgn("水域名"))
    End Sub

    <Fact>
    Public Sub ImportOfKankyoCtlFillsLayerKanriAndTheGridThenTheSecondPressEnds()
        Dim tmp = NewRiverGdb()
        Dm(Path.Combine(tmp, "in"), "kankyo.ctl", "LH,kankyo.ctl,2", "KL1001,2010,a,b,2500,2011,c,d,2500,x")
        Dim grid As DataGridView = Nothing, shown = ""

        ' the first press shows the file in the grid; the second one ends
        Dim msgs = ImportThroughForm(Path.Combine(tmp, "in"), {"kankyo.ctl"},
            Sub(frm)
                frm.btnImport.PerformClick()
                grid = frm.dbgLayerkanri
                ' Cells 0 and 9 hold the first and last values of the ctl line.
                shown = grid.Rows(0).Cells(0).Value & "|" & grid.Rows(0).Cells(9).Value
            End Sub)

        Assert.Equal({"インポートが終了しました。"}, msgs)
        Assert.Equal("KL1001|x", shown)
        Dim row = TestEnv.ReadGdb(GDBNAME).Tables("LAYERKANRI").Rows.Cast(Of DataRow).Single()
        ' The stored row keeps the code, the first year and the last value as 備考.
        Assert.Equal("KL1001|2010|x", row("図式分類コード") & "|" & row("原図作成年次") & "|" & row("備考"))
        ' the second press reads no mesh folder
        Assert.DoesNotContain("kankyo.ctl", TestEnv.Host.Application.StatusBar.ProgressBar.Message & "")
    End Sub

    <Fact>
    Public Sub ImportOfAKankyoCtlWithAnotherHeaderSaysItFailed()
        Dim tmp = NewRiverGdb()
        ' The line is the same as in the good file, but the header starts with FH where kankyo.ctl
        ' needs LH.
        Dm(Path.Combine(tmp, "in"), "kankyo.ctl", "FH,kankyo.ctl,2", "KL1001,2010,a,b,2500,2011,c,d,2500,x")

        Dim msgs = ImportThroughForm(Path.Combine(tmp, "in"), {"kankyo.ctl"})

        Assert.Equal({"インポートに失敗しました。" & vbCrLf & "レイヤー管理ファイルを読み込めませんでした。"}, msgs)
        Assert.Equal(0, TestEnv.ReadGdb(GDBNAME).Tables("LAYERKANRI").Rows.Count)
    End Sub

    <Fact>
    Public Sub LayerAddMakesEmptyLayersFromTheMasterInTheirGroup()
        NewRiverGdb()

        ' LayerAddThroughForm picks the layer by its list name and imports no data, so the feature
        ' class is made empty.
        Dim msgs = TestEnv.LayerAddThroughForm("水域(KA1003)")

        Assert.Equal({"インポートが終了しました。"}, msgs)
        Assert.Contains("河川図{水域(KA1003)}", TestEnv.MapTree())
        Assert.Equal(0, TestEnv.ReadGdb(GDBNAME).Tables("K_SUIIKI_PGN").Rows.Count)
    End Sub

    <Fact>
    Public Sub ImportOfNothingEndsWithTheCodesMessages()
        Dim tmp = NewRiverGdb()
        Directory.CreateDirectory(Path.Combine(tmp, "in", "533946"))
        Dim before = TestEnv.MapTree()

        ' With nothing selected, the form reports it and stays open, so more presses cancel; a
        ' mesh folder with no files ends normally.
        Dim none = ImportThroughForm(Path.Combine(tmp, "in"), {}, more:=Sub(f) CType(f, frmImportGDB).btnCancel.PerformClick())
        Dim empty = ImportThroughForm(Path.Combine(tmp, "in"), {"533946"})

        Assert.Equal({"ファイルまたはフォルダーが選択されていません"}, none)
        Assert.Equal({"インポートが終了しました。"}, empty)
        ' Neither run added a layer to the map.
        Assert.Equal(before, TestEnv.MapTree())
    End Sub

    <Fact>
    Public Sub ExportWritesTheMeshFolderAndItsImportGivesBackTheSameFeatures()
        Dim tmp = NewRiverGdb()
        WriteMeshFolder(Path.Combine(tmp, "in", "533945"))
        ImportThroughForm(Path.Combine(tmp, "in"), {"533945"})
        For Each code In LayerKanriRows
            ' Each row starts with an empty first column, then the code and nine more values. The
            ' export writes from the code on, so the empty last value leaves a trailing comma.
            InsertGDBTable("LAYERKANRI", "", {"", code, "2010", "a", "b", "2500", "2011", "c", "d", "2500", ""})
        Next
        Dim gdbA = GDBNAME, outDir = Path.Combine(tmp, "out")
        Directory.CreateDirectory(outDir)

        Dim msgs = ExportThroughForm(outDir, "533945")

        Assert.Equal({"エクスポートが終了しました。"}, msgs)
        ' The LH count 6 is the header plus the five LAYERKANRI rows.
        Assert.Equal({"LH,kankyo.ctl,6", "KL1001,2010,a,b,2500,2011,c,d,2500,"}, File.ReadAllLines(Path.Combine(outDir, "kankyo.ctl"), SJis).Take(2))
        Dim mesh = Path.Combine(outDir, "533945")
        ' The files are listed in ordinal order, and the export adds kchusin.nod and kchusin.tie,
        ' which the input folder lacked.
        Assert.Equal({"533945.txt", "kchusin.arc", "kchusin.atr", "kchusin.nod", "kchusin.tie", "ksuiiki.arc", "ksuiiki.atr", "ksuiiki.pgn", "rkansoku.atr", "rkansoku.pnt", "rsohan.msh"},
                     Directory.GetFiles(mesh).Select(Function(f) Path.GetFileName(f)).OrderBy(Function(f) f, StringComparer.Ordinal))
        Assert.Equal({"FH,533945,rkansoku.pnt,3,004", "RP2001,00001,1,7", "5000.00,5000.00"}, File.ReadAllLines(Path.Combine(mesh, "rkansoku.pnt"), SJis))
        Assert.Equal({"FH,533945,ksuiiki.pgn,4,003", "KA1003,00001,2,0"}, File.ReadAllLines(Path.Combine(mesh, "ksuiiki.pgn"), SJis).Take(2))
        ' The centre line's tie record names its two nodes, 00100001 and 00100002.
        Assert.Equal({"FH,533945,kchusin.tie,4,001", "KL1001,00100001,2,0", "00100001", "00100002"}, File.ReadAllLines(Path.Combine(mesh, "kchusin.tie"), SJis))
        ' Skipping the header and the first node with its point leaves the second node at the
        ' line's end, 9000, 8000.
        Assert.Equal({"KL1001,00100002,1,10", "9000.00,8000.00"}, File.ReadAllLines(Path.Combine(mesh, "kchusin.nod"), SJis).Skip(3))
        Assert.Contains("ksuiiki.pgn", File.ReadAllLines(Path.Combine(mesh, "533945.txt"), SJis))

        ' A second fresh geodatabase moves GDBNAME, which is why gdbA was kept.
        Dim tmpB = NewRiverGdb()
        Dim msgsB = ImportThroughForm(outDir, {"533945"})

        Assert.Equal({"インポートが終了しました。"}, msgsB)
        For Each fc In {"K_CHUSIN_ARC", "K_SUIIKI_ARC", "K_SUIIKI_PGN", "R_KANSOKU_PNT", "R_SOHAN_MSH"}
            ' Rows rounds and normalizes, so equal lists show that the round trip gave back the
            ' same features.
            Assert.Equal(Rows(gdbA, fc), Rows(GDBNAME, fc))
        Next
    End Sub

    ''' <summary>Per spec "FC|layer name|group|wkt|wkt…": makes the master feature class in GDBNAME, its map layer and the features (no Mesh_Cd).</summary>
    Private Shared Sub AddFeatures(ParamArray specs() As String)
        Dim ws = CType(ESRI.ArcGIS.Geodatabase.Workspace.Open(GDBNAME), ESRI.ArcGIS.Geodatabase.IFeatureWorkspace)
        For Each spec In specs
            Dim v = spec.Split("|"c)
            ' CopyFeatureClass returns True on success, the opposite of the DM readers.
            Assert.True(CopyFeatureClass(MASTERGDB, GDBNAME, v(0), v(2)))
            ' The layer goes into the map under its group, so the export finds this class.
            CreateLayerFromGeodatabaseName(GDBNAME, v(0), v(1), v(2))
            Dim cls = ws.OpenFeatureClass(v(0))
            For Each wkt In v.Skip(3)
                Dim f = cls.CreateFeature()
                ' FromWkt builds the shape in the class's own spatial reference, and Mesh_Cd stays
                ' empty.
                f.Shape = ESRI.ArcGIS.Geometry.GeometryBridge.FromWkt(wkt, cls.ShapeType, CType(cls, ESRI.ArcGIS.Geodatabase.IGeoDataset).SpatialReference)
                f.Store()
            Next
        Next
    End Sub

    <Fact>
    Public Sub ExportCutsAPolygonAtTheMeshEdgeAndWritesItWithTheEdgeArc()
        ' a square 139.74-139.76 E, 35.70-35.72 N over the east edge of 533945, bounded by two arcs; then a flood mesh
        ' cell over the same edge, whose layer has no arc layer; no Mesh_Cd yet
        Dim tmp = NewRiverGdb()
        AddFeatures("K_SUIIKI_ARC|水域界(KL1002)|河川図|LINESTRING (139.74 35.70, 139.74 35.72, 139.76 35.72)|LINESTRING (139.74 35.70, 139.76 35.70, 139.76 35.72)",
                    "K_SUIIKI_PGN|水域(KA1003)|河川図|POLYGON ((139.74 35.70, 139.74 35.72, 139.76 35.72, 139.76 35.70, 139.74 35.70))",
                    "R_SOHAN_MSH|想定氾濫区域メッシュ(RA2002)|流域図|POLYGON ((139.745 35.69, 139.745 35.695, 139.755 35.695, 139.755 35.69, 139.745 35.69))")
        For Each code In {"KL1002", "KA1003", "RA2002"}
            ' Each LAYERKANRI row carries only the code, one row per layer to export.
            InsertGDBTable("LAYERKANRI", "", {"", code})
        Next

        Assert.Equal({"エクスポートが終了しました。"}, ExportThroughForm(tmp, "533945"))

        Dim mesh = Path.Combine(tmp, "533945")
        ' Skip(8) passes the header and the two cut arcs of 1 + 3 lines each. The new arc runs
        ' along the east edge x = 10000 from 6400 (35.72 N) to 4000 (35.70 N) and takes the next
        ' number, 00200003.
        Assert.Equal({"KL1002,00200003,2,5", "10000.00,6400.00", "10000.00,4000.00"}, File.ReadAllLines(Path.Combine(mesh, "ksuiiki.arc"), SJis).Skip(8))
        ' The written polygon closes its ring with the edge arc, then arc 2 reversed, then arc 1.
        Assert.Equal({"KA1003,00001,3,0", "00200003", "-00200002", "00200001"}, File.ReadAllLines(Path.Combine(mesh, "ksuiiki.pgn"), SJis).Skip(1))
        ' The edge arc is also stored as a third row in the geodatabase.
        Assert.Equal(3, TestEnv.ReadGdb(GDBNAME).Tables("K_SUIIKI_ARC").Rows.Count)
        ' The cell over the edge, whose layer has no arc layer, ends as one row carrying Mesh_Cd
        ' 533945.
        Assert.Equal({"533945"}, TestEnv.ReadGdb(GDBNAME).Tables("R_SOHAN_MSH").Rows.Cast(Of DataRow).Select(Function(r) CStr(r("Mesh_Cd"))))
    End Sub

    <Fact>
    Public Sub ExportKeepsAPolygonOverTheMeshEdgeWhenItsArcLayerIsNotInTheMap()
        Dim tmp = NewRiverGdb()
        AddFeatures("K_SUIIKI_PGN|水域(KA1003)|河川図|POLYGON ((139.74 35.70, 139.74 35.72, 139.76 35.72, 139.76 35.70, 139.74 35.70))")
        InsertGDBTable("LAYERKANRI", "", {"", "KA1003"})

        ExportThroughForm(tmp, "533945")

        ' the original stays, uncut
        Assert.True(IsDBNull(TestEnv.ReadGdb(GDBNAME).Tables("K_SUIIKI_PGN").Rows.Cast(Of DataRow).Single()("Mesh_Cd")))
    End Sub

    <Fact>
    Public Sub ExportJobTakesACodeListedTwiceAndWritesEachMeshItsOwnSheetFile()
        Dim tmp = NewRiverGdb()
        WriteMeshFolder(Path.Combine(tmp, "in", "533945"))
        ImportThroughForm(Path.Combine(tmp, "in"), {"533945"})
        InsertGDBTable("ZUYOU_KIJYUTSU", "", {"", "533946", "b2"})
        ' gDir is the output root with a trailing backslash, and each mesh is written into gDir
        ' plus its code, so both folders are made first.
        gDir = Path.Combine(tmp, "out") & "\"
        Directory.CreateDirectory(Path.Combine(tmp, "out", "533945"))
        Directory.CreateDirectory(Path.Combine(tmp, "out", "533946"))
        ' This is a 1 × 10 LAYERKANRI table in which only the code KL1001 is set.
        Dim kanri(0, 9) As String
        kanri(0, 0) = "KL1001"
        ' The code is listed twice, and Execute still returns True and writes the folder.
        Dim export As New ExportDMFiles With {.strAllMeshCds = {"533945", "533945"}}
        export.SetLayerKanri(1, kanri)

        Assert.True(export.Execute())
        Assert.True(File.Exists(Path.Combine(tmp, "out", "533945", "kchusin.arc")))

        Assert.Equal(0, export.ZuyoukijyutuFileOut("533945,533946", New ArrayList From {"kchusin.arc"}))
        For Each mesh In {"533945", "533946"}
            Dim lines = File.ReadAllLines(Path.Combine(tmp, "out", mesh, mesh & ".txt"), SJis)
            Assert.Equal(mesh & "|" & mesh & ".txt|kchusin.arc", lines(0) & "|" & lines(9) & "|" & lines(10))
        Next
        ' The second line of 533946's sheet comes from its ZUYOU_KIJYUTSU row.
        Assert.Equal("b2", File.ReadAllLines(Path.Combine(tmp, "out", "533946", "533946.txt"), SJis)(1))
        ' no folder 533947 to write into
        Assert.Equal(1, export.ZuyoukijyutuFileOut("533947", New ArrayList))
    End Sub

    <Fact>
    Public Sub ExportRefusesAMeshCodeThatIsNotSixDigits()
        Dim tmp = NewRiverGdb()
        InsertGDBTable("LAYERKANRI", "", {"", "KL1001"})

        ' 53394 has five digits, so the form refuses before writing anything, and cancel then
        ' closes it.
        Dim msgs = ExportThroughForm(tmp, "533945,53394", Sub(f) CType(f, frmExportGDB).btnCancel.PerformClick())

        Assert.Equal({"２次メッシュコードは6桁の数字をカンマで区切って入力してください。"}, msgs)
        Assert.False(File.Exists(Path.Combine(tmp, "kankyo.ctl")))
    End Sub
End Class

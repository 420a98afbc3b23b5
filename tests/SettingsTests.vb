''' <summary>動作設定: the ConverterSetting command and frmIniSetting; cIni against an ini file.</summary>
Public Class SettingsTests
    Inherits HostTest

    ''' <summary>Clicks the command, sets 矢印サイズ and エラーログ on the settings form and presses button; returns the values it showed.</summary>
    Private Shared Function OpenSettings(arrowSize As Integer, errlog As Boolean, button As String) As String
        Dim shown = ""
        ' The only step runs on the settings form that the click opens. It reads the values before
        ' changing them, so shown is what the form loaded.
        TestEnv.RunModal(Sub() TestEnv.Host.Click("ConverterSetting"),
                         Sub(f)
                             Dim s = CType(f, frmIniSetting)
                             ' The order is arrow size, DMOut, mesh folder name, mesh border cut,
                             ' error log, edit tip text, which is the order of the expected
                             ' strings below.
                             shown = String.Join(",", s.nudArrowSize.Value, s.nudDMOut.Value, s.chkMeshFolderName.Checked, s.chkMeshBorderCut.Checked, s.chkErrlog.Checked, s.chkEditTipText.Checked)
                             s.nudArrowSize.Value = arrowSize
                             s.chkErrlog.Checked = errlog
                             TestEnv.Click(s, button)
                         End Sub)
        Return shown
    End Function

    <Fact>
    Public Sub SettingsShowTheIniAndOkSavesThemWhileCancelSavesNothing()
        Dim tmp = TestEnv.NewInstall()
        ' NewInstall points XDG_CONFIG_HOME at tmp/appdata, so the settings ini lands under this
        ' path.
        Dim ini = Path.Combine(tmp, "appdata", "SoldaDor", "OBVOZOArcGISRiverCensus", "RiverCensus.ini")
        Try
            Dim first = OpenSettings(5, True, "btnOK")

            ' A fresh install has no ini, so the form shows defaults. OK then writes all six keys
            ' under [View], with ArrowSize=5 and Errlog=True.
            Assert.Equal("3,2,False,False,False,False", first)
            Assert.Equal({"[View]", "ArrowSize=5", "DMOut=2", "MeshFolderName=False", "MeshBorderCut=False", "Errlog=True", "EditTipText=False"}, File.ReadAllLines(ini))
            Assert.Equal(5L, gvlArrowHyoujiSize)
            Dim saved = File.ReadAllText(ini)
            ' Reopening shows the saved 5 and True. Cancel leaves both the file text and the
            ' global arrow size unchanged.
            Dim second = OpenSettings(9, False, "btnCancel")
            Assert.Equal("5,2,False,False,True,False", second)
            Assert.Equal(saved, File.ReadAllText(ini))
            Assert.Equal(5L, gvlArrowHyoujiSize)
        Finally
            ' Clearing this shared global in Finally keeps it false for later tests, even when an
            ' assertion fails.
            gLogDMChk = False
        End Try
    End Sub

    <Fact>
    Public Sub IniFileGivesDefaultsCreatesTheFileAndReplacesValuesInPlace()
        Dim dir = Path.Combine(Path.GetTempPath(), "rc-ini-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(dir)
        Dim ini As New cIni(dir & "\settings.ini")      ' the code's paths end in backslashes

        Assert.Equal("3", ini.GetIniString("View", "ArrowSize", "3"))
        ' Reading a missing key returns the default without creating the file.
        Assert.False(File.Exists(Path.Combine(dir, "settings.ini")))
        Assert.True(ini.SetIniString("View", "ArrowSize", "5"))
        Assert.True(ini.SetIniString("View", "DMOut", "2"))
        ' The same key under another section becomes a new [Other] section and does not overwrite
        ' [View].
        Assert.True(ini.SetIniString("Other", "ArrowSize", "7"))
        ' Rewriting an existing key replaces its line in place, so the line order stays the same.
        Assert.True(ini.SetIniString("View", "ArrowSize", "6"))

        Assert.Equal({"[View]", "ArrowSize=6", "DMOut=2", "[Other]", "ArrowSize=7"}, File.ReadAllLines(Path.Combine(dir, "settings.ini")))
        ' Lookups ignore the case of section and key names.
        Assert.Equal("6|2|7", ini.GetIniString("view", "arrowsize", "0") & "|" & ini.GetIniString("View", "DMOut", "0") & "|" & ini.GetIniString("Other", "ArrowSize", "0"))
        ' A missing key or a missing section yields the caller's default.
        Assert.Equal("0|x", ini.GetIniString("View", "Errlog", "0") & "|" & ini.GetIniString("None", "DMOut", "x"))
    End Sub
End Class

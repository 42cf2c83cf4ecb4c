Public Class StartTests

    <Fact>
    Public Sub Start_ReadsSettingsOpensDatabaseAndWritesDefinition()
        Seed(20261201)
        Start()
        Try
            Assert.Equal(ConnectionState.Open, gobjCommDB.mcnnMate.State)
            Assert.Equal(1, gintIni店舗)
            Assert.Equal(99999, gintIni処理店舗)
            Assert.Equal("サンプル商事", gstrSysNM)
            Assert.Equal("SK0422移動入荷リスト", UI(Function() Dlg.Text))

            Dim strDef As String = File.ReadAllText(Path.Combine(AppPath, "INI", "SK0422_移動入荷リスト.xml"), Encoding.GetEncoding("Shift_JIS"))
            Assert.Contains("encoding=""shift_jis""", strDef)
            Assert.Contains("移動先店舗*:", strDef)
        Finally
            Finish()
        End Try
    End Sub

End Class

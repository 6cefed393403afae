''' <summary>
''' The jobs of frm_MM and clsUpd on the sample main DB of stubs/MainDB.sql, reached through the
''' connection entry of the test config (the stub config: a relative SQLite file, made here in a
''' fresh working folder).
''' </summary>
Public Class UpdateTests
    ''' <summary>
    ''' Kept closed between uses: each test opens it around its own queries and hands it closed to
    ''' RunUpdate.
    ''' </summary>
    Private ReadOnly cnn As Common.DbConnection

    Public Sub New()
        ' xUnit builds a new instance for each test, so each test gets its own temp folder, and
        ' the relative SQLite file named in the config resolves there.
        Environment.CurrentDirectory = IO.Directory.CreateDirectory(IO.Path.Combine(IO.Path.GetTempPath(), IO.Path.GetRandomFileName())).FullName
        ' Pooling=False lets this setup connection really close when the Using block ends, instead
        ' of staying in a pool.
        Using xSetup As New SqliteConnection("Data Source=Main-DB.sqlite;Pooling=False")
            xSetup.Open()
            Dim xCmd As SqliteCommand = xSetup.CreateCommand
            xCmd.CommandText = IO.File.ReadAllText(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "MainDB.sql"))
            xCmd.ExecuteNonQuery()
        End Using
        ' InitConnection returns the connection closed, or Nothing if the config entry or its
        ' provider is missing.
        cnn = clsCnn.InitConnection()
    End Sub

    ''' <summary>
    ''' Needs cnn open; returns the first column of the first row, and SQLite hands counts back as
    ''' Int64, hence the L literals below.
    ''' </summary>
    Private Function Query(strSQL As String) As Object
        Dim xCmd As Common.DbCommand = cnn.CreateCommand
        xCmd.CommandText = strSQL
        Return xCmd.ExecuteScalar
    End Function

    <Fact>
    Public Sub Start_ShowsMainDBAndEnablesUpdate()
        Using frm As New frm_MM
            frm.Show()
            Assert.Equal("MAIN-DB: Main-DB.sqlite", frm.Controls("lblDBPath").Text)
            Assert.True(frm.Controls("btnStartUpdate").Enabled)
        End Using
    End Sub

    <Fact>
    Public Sub RunUpdate_WritesRulesAndMovesArticles()
        cnn.Open()
        ' The MVASI check would show a MsgBox.
        Query("UPDATE Art SET ArtST=1 WHERE ArtPZN=16517047")
        cnn.Close()

        Assert.True(New clsUpd With {.cnn = cnn}.RunUpdate())

        cnn.Open()
        ' Eight distinct rules with 0.5 for each substance, and none of the old rows left.
        Assert.Equal(32L, Query("SELECT COUNT(DISTINCT STID*8+Patentschutz*4+AnzAnbiet1*2+AutIdem) FROM TaxTypSTCond WHERE TaxTypID=1102 AND STID IN (1,2,3,4) AND RabFakt=0.5"))
        ' Equal to the distinct count above, this proves there are no duplicates or leftovers; the
        ' key STID*8+Patentschutz*4+AnzAnbiet1*2+AutIdem numbers each combination, e.g. STID 2
        ' with only Patentschutz true gives 20, so STIDs 1 to 4 fill 8 to 39.
        Assert.Equal(32L, Query("SELECT COUNT(*) FROM TaxTypSTCond WHERE TaxTypID=1102 AND STID<>0"))
        ' The STID 0 rows: seven combinations keep 1, and the all-false one, checked next, holds
        ' 0.5.
        Assert.Equal(7L, Query("SELECT COUNT(*) FROM TaxTypSTCond WHERE TaxTypID=1102 AND STID=0 AND RabFakt=1"))
        Assert.Equal(0.5, Query("SELECT RabFakt FROM TaxTypSTCond WHERE TaxTypID=1102 AND STID=0 AND Patentschutz=FALSE AND AnzAnbiet1=FALSE AND AutIdem=FALSE"))
        ' One joined row per PZN, with both Art and ArtLager moved to the new substance.
        Assert.Equal(2L, Query("SELECT COUNT(*) FROM Art INNER JOIN ArtLager ON Art.ArtID=ArtLager.ArtID " &
                               "WHERE (ArtPZN=16628396 AND Art.ArtST=3 AND ArtLager.ArtST=3) OR (ArtPZN=15658107 AND Art.ArtST=4 AND ArtLager.ArtST=4)"))
        cnn.Close()

        ' The backup holds the two old rules of STID 1.
        Dim dsBackup As New DataSet
        ' Single fails on zero or several matches, so this relies on the fresh folder.
        dsBackup.ReadXml(IO.Directory.GetFiles(Environment.CurrentDirectory, "*-Backup-TaxTypSTCond-*.xml").Single)
        Assert.Equal(2, dsBackup.Tables("TaxTypSTCond").Rows.Count)
    End Sub

    <Fact>
    Public Sub SetBotendienstPauschale290_WritesTheFee()
        Assert.True(New clsUpd().SetBotendienstPauschale290())
        ' Mono's registry writes a key's file when the key is closed.
        Assert.Contains(">2.90<", IO.File.ReadAllText(IO.Path.Combine(Environment.GetEnvironmentVariable("MONO_REGISTRY_PATH"),
                                                                      "LocalMachine/software/wow6432node/ixlaro/steribase/hack/values.xml")))
    End Sub

    <Fact>
    Public Sub RunUpdate_ClosesConnectionOnWrongVersion()
        cnn.Open()
        Query("UPDATE DBInfo SET DBVer='4.40.001'")
        cnn.Close()
        ' Closes the version message.
        Using tmrOK As New Windows.Forms.Timer With {.Interval = 500, .Enabled = True}
            ' The tick fires while the modal message pumps, closing it after half a second so
            ' RunUpdate can return.
            AddHandler tmrOK.Tick, Sub() Windows.Forms.Application.OpenForms(0).Close()
            Assert.False(New clsUpd With {.cnn = cnn}.RunUpdate())
        End Using
        ' RunUpdate leaves the connection closed even when it fails.
        Assert.Equal(ConnectionState.Closed, cnn.State)
    End Sub

    <Theory>
    <InlineData("4.41.001", True)>
    <InlineData("4.41.1", False)>
    <InlineData("4.42.001", False)>
    Public Sub CheckDBVersion_TakesOnly441WithThreeDigits(strDBVer As String, blnExpected As Boolean)
        ' Unlike RunUpdate, CheckDBVersion is given the connection open.
        cnn.Open()
        Query("UPDATE DBInfo SET DBVer='" & strDBVer & "'")
        Assert.Equal(blnExpected, New clsUpd With {.cnn = cnn}.CheckDBVersion())
        cnn.Close()
    End Sub

    <Fact>
    Public Sub STHTaxIDExistAll_ListsMissingAndDoubledIDs()
        cnn.Open()
        Query("UPDATE ST SET STHTaxID=NULL WHERE STID=3")
        Query("INSERT INTO ST VALUES (6, 'Rituximab', 'Rituximab (bs-1)')")
        Dim strMissingSTList As String = ""
        Assert.False(New clsUpd With {.cnn = cnn}.STHTaxIDExistAll(strMissingSTList))
        ' Each entry is quoted and followed by a comma, the last one included.
        Assert.Equal("'Bevacizumab (bs-3)','Rituximab (bs-1)',", strMissingSTList)
        cnn.Close()
    End Sub
End Class

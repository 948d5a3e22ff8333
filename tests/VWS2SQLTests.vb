<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' The tests share one MySQL table and VWSDll's module state, so the assembly attribute turns off
''' parallel runs.
''' </summary>
Public Class VWS2SQLTests
    ''' <summary>
    ''' GetTempFileName creates the empty file, so Date_fichier finds it before any test writes to
    ''' it.
    ''' </summary>
    Private ReadOnly fichier As String = Path.GetTempFileName()
    ''' <summary>
    ''' Header line of 67 names; the row lists asserted below show it is never stored.
    ''' </summary>
    Private ReadOnly entete As String = String.Join(",", Enumerable.Range(1, 67).Select(Function(i) "col" & i))

    ''' <summary>
    ''' xUnit builds a new instance for each test, so the table and module state are reset before
    ''' every test.
    ''' </summary>
    Public Sub New()
        Requete("DELETE FROM datarecord")
        DB.Old_datarecord = Nothing
        VWSDll.VWSNomFich = fichier
        VWSDll.running = True
    End Sub

    Private Shared Function Requete(sql As String) As Object
        Using cn As New MySqlConnection(ConfigurationManager.ConnectionStrings("VWS2SQL").ConnectionString), cmd As New MySqlCommand(sql, cn)
            cn.Open()
            Return cmd.ExecuteScalar()
        End Using
    End Function

    ''' <summary>
    ''' The stored rows as "packedTime rain", oldest first, separated by ";".
    ''' </summary>
    Private Shared Function Stockes() As String
        Return CStr(Requete("SELECT GROUP_CONCAT(CONCAT_WS(' ', packedTime, rain) ORDER BY packedTime SEPARATOR ';') FROM datarecord"))
    End Function

    ''' <summary>
    ''' A 67-column record: windSpeed (column 3) empty, insideTemp (7) NaN, outsideTemp (8) 1.5, every other column 1.
    ''' </summary>
    Private Shared Function Ligne(dateTZ As String, rain_total As String, Optional UV As String = "1") As String
        ' Date, then 16 fixed or given columns, UV, and 49 more make 67.
        Return dateTZ & ",1,,1,1,1,NaN,1.5,1," & rain_total & ",1,1,1,1,1,1,1," & UV & String.Concat(Enumerable.Repeat(",1", 49))
    End Function

    <Fact>
    Sub Date_fichier_RetriesThroughSleepThenReadsTheDate()
        Dim chrono = Stopwatch.StartNew()
        ' An empty name fails only after about 4.9 s or more of retrying.
        Assert.False(VWSDll.Date_fichier(""))
        Assert.True(chrono.ElapsedMilliseconds >= 4900)
        Assert.False(VWSDll.Date_fichier(fichier & ".absent"))
        Assert.True(VWSDll.Date_fichier(fichier))
        Assert.Equal(File.GetLastWriteTime(fichier), VWSDll.DateFich)
    End Sub

    <Fact>
    Sub Lit_Fichier_StoresEachRecordInUtcWithItsRain()
        File.WriteAllLines(fichier, {entete, Ligne("201501011230", "12.5"), Ligne("201501011300", "13.25")})
        VWSDll.Lit_Fichier()
        ' Local 12:30 and 13:00 are stored as 11:30 and 12:00 UTC; rain is 0 for the first row and
        ' 13.25 − 12.5 = 0.75 for the second.
        Assert.Equal("1420111800 0;1420113600 0.75", Stockes())
        ' The NaN insideTemp and the empty windSpeed are both stored as 0.
        Assert.Equal("201501011130 1.5 0 0", Requete("SELECT CONCAT_WS(' ', recdate, outsideTemp, insideTemp, windSpeed) FROM datarecord WHERE packedTime = 1420111800"))
    End Sub

    <Fact>
    Sub Lit_Fichier_ResumesAfterTheNewestStoredRecord()
        File.WriteAllLines(fichier, {entete, Ligne("201501011230", "12.5")})
        VWSDll.Lit_Fichier()
        ' A second read of the unchanged file adds no duplicate.
        VWSDll.Lit_Fichier()
        Assert.Equal("1420111800 0", Stockes())
        File.AppendAllLines(fichier, {Ligne("201501011300", "13")})
        VWSDll.Lit_Fichier()
        ' The appended row's 0.5 is counted from the stored 12.5.
        Assert.Equal("1420111800 0;1420113600 0.5", Stockes())
    End Sub

    <Fact>
    Sub Lit_Fichier_SkipsBadRowsAndCountsRainFromTheLastStored()
        ' A UV of 300 does not fit the Byte field, and that row is skipped, as is the malformed
        ' 13:15 line, so 13:30 gets 14 − 12.5 = 1.5.
        File.WriteAllLines(fichier, {entete, Ligne("201501011230", "12.5"), Ligne("201501011300", "13", UV:="300"), "201501011315,""1""x", Ligne("201501011330", "14")})
        ' The malformed row's message box is closed as soon as it shows.
        Using fermeMessage As New Windows.Forms.Timer With {.Interval = 200, .Enabled = True}
            ' The WinForms timer keeps ticking inside a modal loop; each tick closes every open
            ' form except formexe.
            AddHandler fermeMessage.Tick, Sub() Application.OpenForms.Cast(Of Form).Where(Function(f) TypeOf f IsNot formexe).ToList().ForEach(Sub(f) f.Close())
            VWSDll.Lit_Fichier()
        End Using
        Assert.Equal("1420111800 0;1420115400 1.5", Stockes())
    End Sub

    <Fact>
    Sub Lit_Fichier_StoresNothingWhenNotRunning()
        File.WriteAllLines(fichier, {entete, Ligne("201501011230", "12.5")})
        VWSDll.running = False
        VWSDll.Lit_Fichier()
        ' COUNT(*) comes back as a 64-bit integer, so the expected value is written 0L for Equal
        ' to match.
        Assert.Equal(0L, Requete("SELECT COUNT(*) FROM datarecord"))
    End Sub

    <Fact>
    Sub Formexe_StartStoresTheFileAndStopStops()
        File.WriteAllLines(fichier, {entete, Ligne("201501011230", "12.5"), Ligne("201501011300", "13")})
        Dim fenetre = Global.VWS2SQL.My.MyProject.Forms.formexe
        fenetre.Show()
        fenetre.TextBoxFichier.Text = fichier
        ' Cleared first so that the click is what sets running.
        VWSDll.running = False
        fenetre.ButtonDemarrer.PerformClick()
        ' PerformClick runs Lecture synchronously, so both rows are stored before these asserts.
        Assert.Equal("1420111800 0;1420113600 0.5", Stockes())
        Assert.Equal("201501011300 201501011200 201501011230", String.Join(" ", fenetre.TextBoxDateFichier.Text, fenetre.TextBoxDateUTC.Text, fenetre.TextBoxDateDB.Text))
        ' Still enabled because running stayed true through the read.
        Assert.True(fenetre.TimerLecture.Enabled)
        fenetre.ButtonArreter.PerformClick()
        Assert.False(VWSDll.running)
        Assert.False(fenetre.TimerLecture.Enabled)
    End Sub
End Class

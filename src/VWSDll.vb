' Reads a comma-delimited weather history file and passes each new timestamped row to DB to be
' computed and stored. Lit_Fichier first takes the newest stored timestamp from DB. It then checks
' through History_exists and Date_fichier that the file can be reached, and parses rows one by one
' into the shared DataRecord. DatUTC2TS and TS2Dat convert between a row's yyyyMMddHHmm text and a
' count of seconds. The shared running flag is tested before reading and after each row, so
' clearing it elsewhere stops the loop. Ouvre_histo separately opens the file into FluxHisto, with
' retries.
Imports System.IO
Public Class VWSDll
    Public Shared DataRecord As DB._DATARECORD
    Public Shared lastTimestamp As String
    Public Shared VWSNomFich As String
    Public Shared VWSLastFichRecTZ As UInt64
    Public Shared VWSLastFichTstamp As UInt64
    Public Shared VWSLastDBTZ As UInt64
    Public Shared VWSLastDBTstamp As UInt64
    Public Shared lastTimestampUnix As UInt64
    ''' <summary>
    ''' Tested by Lit_Fichier before reading and after every row; History_exists sets it False when
    ''' the file cannot be reached.
    ''' </summary>
    Public Shared running As Boolean

    ''' <summary>
    ''' Blocks the calling thread for the given number of milliseconds; used for the one-second
    ''' waits between file retries.
    ''' </summary>
    Declare Sub Sleep Lib "kernel32" (ByVal dwMilliseconds As Integer)


    Private Shared NumOfRows As Integer
    Public Shared DateFich As DateTime
    Public Shared FluxHisto As FileStream

    Public Shared Sub Lit_Fichier()
        Dim Count As Integer
        Try
            ' Newest timestamp already stored; if the query throws, TstampInit keeps whatever
            ' value it held before.
            DB.TstampInit = DB.MaxTstamp_DB()
        Catch ex As Exception

        End Try

        If (DB.TstampInit = 0) Then ' la base de données est vide
            DB.TstampInit = 11111
        End If
        If History_exists(VWSNomFich) = False Then Exit Sub
        If running = False Then Exit Sub
        Using MyReader As New Microsoft.VisualBasic.FileIO.TextFieldParser _
        (VWSNomFich)
            MyReader.TextFieldType = FileIO.FieldType.Delimited

            MyReader.SetDelimiters(",")
            Dim currentRow As String()
            'le fichier texte ne contient pas de date UTC
            While Not MyReader.EndOfData
                ' Reset on every row, so a row counts as new only when it is later than the last
                ' one stored. Rows must therefore come in rising time order, and any row at or
                ' before the newest stored time is passed over.
                DB.LastDBTstamp = DB.TstampInit

                Try
                    currentRow = MyReader.ReadFields()
                Catch ex As Microsoft.VisualBasic.FileIO.MalformedLineException
                    MsgBox("Line " & ex.Message & " is not valid and will be skipped.")
                    Continue While
                End Try

                Dim currentField As String

                Dim s As String()
                ' Fields are stored from index 1, so s(n) is column n. A row with more than 150
                ' fields raises IndexOutOfRangeException outside the Try blocks and ends the
                ' method.
                ReDim s(150)
                ' Count restarts at zero so that the first field lands in s(1).
                Count = 0
                For Each currentField In currentRow

                    Try
                        Count = Count + 1
                        ' Missing readings become "0" and dots become commas before the numeric
                        ' test, e.g. "NaN" gives "0" and "12.5" gives "12,5". A field that CDbl
                        ' still cannot read is replaced by "0", so text such as a header label
                        ' reaches s as "0".
                        If currentField = "NaN" Then currentField = "0"
                        If currentField = "" Then currentField = "0"
                        currentField = currentField.Replace(".", ",")

                        Try
                            Dim F As Double = CDbl(currentField)
                        Catch ex As Exception
                            currentField = "0"
                        End Try


                    Catch ex As Microsoft.VisualBasic.FileIO.MalformedLineException
                        MsgBox("Line " & ex.Message & " is not valid and will be skipped.")
                    End Try
                    s(Count) = currentField
                Next

                Try
                    ' Only rows whose first field has 12 characters (yyyyMMddHHmm) are used; a
                    ' header row, whose label became "0", has length 1 and is skipped.
                    If s(1).Length = 12 Then ' format d'heure UTC
                        DataRecord.recdateTZ = CULng(s(1))
                        DataRecord.packedTime = CULng(DatUTC2TS(s(1)))
                        DataRecord.recdate = TS2Dat(DataRecord.packedTime)
                        If DataRecord.packedTime > DB.LastDBTstamp Then 'si c'est un nouvel enregistrement

                            Dim intervalle As UShort
                            ' Every stored row gets an archive interval of 6.
                            intervalle = 6
                            If intervalle > 255 Then intervalle = 255
                            DataRecord.archiveInterval = CByte(intervalle)


                            DB.DataRecordLive = DataRecord.packedTime

                            ' Columns 2 to 29 and 53 to 67 are mapped by position; columns 30 to
                            ' 52 are not read here. A value out of range for its target type, for
                            ' example above 255 for UV, throws, and the general catch below skips
                            ' the row.
                            DataRecord.windDirection = CShort(s(2))
                            DataRecord.windSpeed = CSng(s(3))
                            DataRecord.hiWindSpeed = CSng(s(4))
                            DataRecord.insideHum = CShort(s(5))
                            DataRecord.outsideHum = CShort(s(6))
                            DataRecord.insideTemp = CSng(s(7))
                            DataRecord.outsideTemp = CSng(s(8))
                            DataRecord.barometer = CSng(s(9))
                            DataRecord.rain_total = CSng(s(10))
                            DataRecord.ch1temperature = CSng(s(11))
                            DataRecord.ch1humidity = CSng(s(12))
                            DataRecord.ch2temperature = CSng(s(13))
                            DataRecord.ch2humidity = CSng(s(14))
                            DataRecord.ch3temperature = CSng(s(15))
                            DataRecord.ch3humidity = CSng(s(16))
                            DataRecord.ET = CSng(s(17))
                            DataRecord.UV = CByte(s(18))
                            DataRecord.solarRad = CShort(s(19))
                            DataRecord.windchill = CSng(s(20))
                            DataRecord.inheatindex = CSng(s(21))
                            DataRecord.outheatindex = CSng(s(22))
                            DataRecord.prose = CSng(s(23))
                            DataRecord.sealevelpressure = CSng(s(24))
                            DataRecord.pressaltitude = CSng(s(25))
                            DataRecord.cloudbase = CSng(s(26))
                            DataRecord.airdensity = CDbl(s(27))
                            DataRecord.virtualtemperature = CDbl(s(28))
                            DataRecord.vaporpressure = CDbl(s(29))
                            DataRecord.rain_daily = CSng(s(53))
                            DataRecord.rain_1hour = CSng(s(54))
                            DataRecord.last24hrrain = CSng(s(55))
                            DataRecord.hiRainRate = CSng(s(56))
                            DataRecord.windrundaily = CSng(s(57))


                            DataRecord.degdaysheatingdaily = CSng(s(58))
                            DataRecord.degdayscoolingdaily = CSng(s(59))

                            DataRecord.moonphase = CSng(s(60))
                            DataRecord.rain_monthly = CSng(s(61))
                            DataRecord.degdaysheatingmonthly = CSng(s(62))
                            DataRecord.degdayscoolingmonthly = CSng(s(63))
                            DataRecord.windrunmonthly = CSng(s(64))
                            DataRecord.degdaysheatingyearly = CSng(s(65))
                            DataRecord.degdayscoolingyearly = CDbl(s(66))
                            DataRecord.windrunyearly = CSng(s(67))

                            ' Rain for this row is the rise in the running total since the
                            ' previous record, e.g. 12.4 minus 12.0 gives 0.4. With no earlier
                            ' total it is 0, and a drop such as a counter reset is clamped to 0
                            ' below.
                            If DB.Old_datarecord.rain_total > 0 Then
                                DataRecord.rain = DataRecord.rain_total - DB.Old_datarecord.rain_total
                            Else
                                DataRecord.rain = 0
                            End If

                            If DataRecord.rain < 0 Then DataRecord.rain = 0
                            ' DB.DataRecord must be set before Calcul_standards and storing.
                            ' TstampInit advances only after charge_DB returns, so a row whose
                            ' storing throws is not marked as stored.
                            DB.DataRecord = DataRecord
                            DB.Calcul_standards()

                            formexe.MaJ_textB()
                            DB.charge_DB()
                            formexe.Affiche_Data()
                            DB.TstampInit = DB.DataRecord.packedTime
                            DB.LastDBTstamp = DataRecord.packedTime
                        End If
                    End If

                Catch ex As MySqlException When ex.IsTransient
                    ' A passing storage error ends this read, so the row is stored at the next one.
                    Exit Sub
                Catch ex As Exception
                    ' Any other conversion or storage error skips only this row, and reading continues.
                End Try
                If running = False Then Exit Sub
            End While


        End Using
    End Sub
    ''' <summary>
    ''' Reads yyyyMMddHHmm by fixed positions, e.g. "202301151230" gives 2023-01-15 12:30:00, with
    ''' seconds always 0. The date is taken as local time, converted to UTC and counted in seconds
    ''' from 1970-01-01, and then the Seconds part of the zone's offset at that instant is added. An
    ''' impossible date such as month 13 throws, and Lit_Fichier catches it and skips that row.
    ''' </summary>
    Private Shared Function DatUTC2TS(recdate As String) As Long

        Dim dt As New Date(CInt(recdate.Substring(0, 4)), CInt(recdate.Substring(4, 2)), CInt(recdate.Substring(6, 2)), CInt(recdate.Substring(8, 2)), CInt(recdate.Substring(10, 2)), 0)
        Dim UTCTime As Date = dt.ToUniversalTime()
        Dim TZ As TimeZone = TimeZone.CurrentTimeZone

        Dim toff As TimeSpan = TZ.GetUtcOffset(UTCTime)

        Dim epoch As Date
        epoch = New DateTime(1970, 1, 1)
        Dim sinceEpoch As TimeSpan = UTCTime - epoch
        Dim total As Double

        'Increment total by toff
        total = sinceEpoch.TotalSeconds + toff.Seconds

        Return CLng(total)
    End Function

    ''' <summary>
    ''' Counts TS seconds from 1970-01-01 with no zone conversion and formats the result as
    ''' yyyyMMddHHmm, e.g. 86400 gives "197001020000"; seconds are dropped.
    ''' </summary>
    Private Shared Function TS2Dat(ByVal TS As UInt64) As String
        Dim dt As Date = New DateTime(1970, 1, 1)
        Return dt.AddSeconds(TS).ToString("yyyyMMddHHmm")

    End Function
    ''' <summary>
    ''' Opens the file into FluxHisto, which stays open for the caller. After a first failure it
    ''' retries up to five times, one second apart. It returns True on success; when all retries
    ''' fail it shows a message and returns False with FluxHisto left Nothing.
    ''' </summary>
    Private Shared Function Ouvre_histo(fichier As String) As Boolean
        FluxHisto = Nothing
        Ouvre_histo = False
        Try
            FluxHisto = File.Open(fichier, FileMode.Open)
            Ouvre_histo = True
        Catch ex As Exception
            Dim i As Int16
            For i = 1 To 5
                Sleep(1000)
                Try
                    FluxHisto = File.Open(fichier, FileMode.Open)
                    Ouvre_histo = True
                    Exit For
                Catch ex1 As Exception

                End Try
            Next
            ' i is 6 here only when the loop ran through without Exit For, meaning every retry
            ' failed.
            If i > 5 Then
                MsgBox("Problème : " & vbCr & "Le fichier est indisponible après 5 essais" & vbCr & "Vous pouvez choisir un autre fichier" & vbCr & " voulez-vous continuer ?", MsgBoxStyle.YesNo, "Problème sur " & fichier & "  :")
                Exit Function

            End If
        End Try
    End Function

    ''' <summary>
    ''' DateFich is cleared. If the file date cannot be read, running is set to False, which stops
    ''' Lit_Fichier.
    ''' </summary>
    Public Shared Function History_exists(NomFich As String) As Boolean

        History_exists = False
        DateFich = Nothing
        If Date_fichier(NomFich) = False Then
            running = False
            MsgBox("Fichier " & NomFich & "inaccessible !" & vbCr & "Terminer ?", MsgBoxStyle.YesNo, "Terminer ?")
            Exit Function
        Else
            ' True only when Date_fichier found the file, whose last write time is then in
            ' DateFich.
            History_exists = True
        End If

    End Function

    ''' <summary>
    ''' Tries up to five times to read the file's last write time into DateFich, waiting one second
    ''' after each failed try. An absent file therefore costs about five seconds before False is
    ''' returned.
    ''' </summary>
    Public Shared Function Date_fichier(NomFich As String) As Boolean
        Date_fichier = False

        For i As Int16 = 1 To 5

            Try

                Dim f As New FileInfo(NomFich)
                If Not f.Exists Then Throw New FileNotFoundException(NomFich)
                DateFich = f.LastWriteTime
                Date_fichier = True
                Exit For
            Catch ex As Exception

            End Try

            ' Reached only after a failed try, since a success leaves the loop first.
            Sleep(1000)

        Next
    End Function
End Class

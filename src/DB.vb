''' <summary>
''' Holds the current weather record and writes it to the MySQL table datarecord. The INSERT text is
''' built once from the fields of _DATARECORD by reflection, and the form reuses the same field list
''' to show them. charge_DB inserts DataRecord, then keeps it as Old_datarecord and hands its times
''' to VWSDll's DB-side fields. Calcul_standards hands the same times to VWSDll's file-side fields.
''' </summary>
Public Module DB
    Public Structure _DATARECORD
        ''' <summary>
        ''' In the tests recdateTZ holds local time as digits, e.g. 201501011300, packedTime the
        ''' Unix seconds in UTC (1420113600) and recdate the UTC digits "201501011200".
        ''' </summary>
        Public recdateTZ As UInt64
        Public packedTime As UInt64
        Public recdate As String
        Public archiveInterval As Byte
        Public windDirection As Short
        Public windSpeed As Single
        Public hiWindSpeed As Single
        Public insideHum As Short
        Public outsideHum As Short
        Public insideTemp As Single
        Public outsideTemp As Single
        Public barometer As Single
        Public rain_total As Single
        Public ch1temperature As Single
        Public ch1humidity As Single
        Public ch2temperature As Single
        Public ch2humidity As Single
        Public ch3temperature As Single
        Public ch3humidity As Single
        Public ET As Single
        Public UV As Byte
        Public solarRad As Short
        Public windchill As Single
        Public inheatindex As Single
        Public outheatindex As Single
        Public prose As Single
        Public sealevelpressure As Single
        Public pressaltitude As Single
        Public cloudbase As Single
        Public airdensity As Double
        Public virtualtemperature As Double
        Public vaporpressure As Double
        Public rain_daily As Single
        Public rain_1hour As Single
        Public last24hrrain As Single
        Public hiRainRate As Single
        Public windrundaily As Single
        Public degdaysheatingdaily As Single
        Public degdayscoolingdaily As Single
        Public moonphase As Single
        Public rain_monthly As Single
        Public degdaysheatingmonthly As Single
        Public degdayscoolingmonthly As Single
        Public windrunmonthly As Single
        Public degdaysheatingyearly As Single
        Public degdayscoolingyearly As Double
        Public windrunyearly As Single
        ''' <summary>
        ''' Tests expect the rise of rain_total since the previous stored record, 0 for the first:
        ''' 12.5 then 13.25 gives 0 and 0.75.
        ''' </summary>
        Public rain As Single
    End Structure

    Public TstampInit As UInt64
    Public LastDBTstamp As UInt64
    Public DataRecordLive As UInt64
    Public DataRecord As _DATARECORD
    Public Old_datarecord As _DATARECORD

    ''' <summary>
    ''' Returns an open connection that the caller must dispose, as each Using here does.
    ''' </summary>
    Private Function Connexion() As MySqlConnection
        Dim cn As New MySqlConnection(ConfigurationManager.ConnectionStrings("VWS2SQL").ConnectionString)
        cn.Open()
        Return cn
    End Function

    ''' <summary>
    ''' The newest packedTime stored, 0 when the table is empty.
    ''' </summary>
    Public Function MaxTstamp_DB() As UInt64
        Using cn As MySqlConnection = Connexion(), cmd As New MySqlCommand("SELECT IFNULL(MAX(packedTime), 0) FROM datarecord", cn)
            ' The boxed MAX result is converted so it compares directly with packedTime.
            Return Convert.ToUInt64(cmd.ExecuteScalar())
        End Using
    End Function

    Public Sub Calcul_standards()
        VWSDll.lastTimestamp = DataRecord.recdate
        VWSDll.lastTimestampUnix = DataRecord.packedTime
        VWSDll.VWSLastFichRecTZ = DataRecord.recdateTZ
        VWSDll.VWSLastFichTstamp = DataRecord.packedTime
    End Sub

    ''' <summary>
    ''' Declared before sql because module fields initialise in order and sql reads champs.
    ''' </summary>
    Friend ReadOnly champs As Reflection.FieldInfo() = GetType(_DATARECORD).GetFields()
    Private ReadOnly sql As String = "INSERT INTO datarecord (" & String.Join(",", champs.Select(Function(c) c.Name)) &
        ") VALUES (" & String.Join(",", champs.Select(Function(c) "@" & c.Name)) & ")"

    ''' <summary>
    ''' Stores DataRecord as one row, one column for each field of _DATARECORD.
    ''' </summary>
    Public Sub charge_DB()
        ' A fresh command per call, so parameters are never added twice.
        Using cn As MySqlConnection = Connexion(), cmd As New MySqlCommand(sql, cn)
            For Each c In champs
                cmd.Parameters.AddWithValue("@" & c.Name, c.GetValue(DataRecord))
            Next
            cmd.ExecuteNonQuery()
        End Using
        ' Reached only after a successful insert, so these values always describe a stored row.
        Old_datarecord = DataRecord
        VWSDll.VWSLastDBTZ = DataRecord.recdateTZ
        VWSDll.VWSLastDBTstamp = DataRecord.packedTime
    End Sub
End Module

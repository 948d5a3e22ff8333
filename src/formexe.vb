''' <summary>
''' Drives the reading of the weather file from a window. Start saves the file name, sets
''' VWSDll.running, starts TimerLecture and reads at once, and each tick reads again. Stop clears
''' both. MaJ_textB and Affiche_Data show the last times and every field of DB.DataRecord.
''' </summary>
Public Class formexe
    Private enLecture As Boolean

    Private Sub ButtonDemarrer_Click(sender As Object, e As EventArgs) Handles ButtonDemarrer.Click
        VWSDll.VWSNomFich = TextBoxFichier.Text
        VWSDll.running = True
        TimerLecture.Start()
        Lecture()
    End Sub

    Private Sub ButtonArreter_Click(sender As Object, e As EventArgs) Handles ButtonArreter.Click
        VWSDll.running = False
        TimerLecture.Stop()
    End Sub

    Private Sub TimerLecture_Tick(sender As Object, e As EventArgs) Handles TimerLecture.Tick
        Lecture()
    End Sub

    ''' <summary>
    ''' One read at a time: a tick or a click during a read is ignored.
    ''' </summary>
    Private Sub Lecture()
        ' Application.DoEvents in Affiche_Data can dispatch ticks and clicks re-entrantly; this
        ' flag turns them away.
        If enLecture Then Exit Sub
        enLecture = True
        Try
            VWSDll.Lit_Fichier()
        Finally
            enLecture = False
        End Try
        ' Running may be cleared during the read, so the timer stops here too.
        If VWSDll.running = False Then TimerLecture.Stop()
    End Sub

    Public Sub MaJ_textB()
        TextBoxDateFichier.Text = VWSDll.VWSLastFichRecTZ.ToString()
        TextBoxDateUTC.Text = VWSDll.lastTimestamp
        TextBoxDateDB.Text = VWSDll.VWSLastDBTZ.ToString()
    End Sub

    Public Sub Affiche_Data()
        Dim texte As New System.Text.StringBuilder()
        For Each c In DB.champs
            texte.AppendLine(c.Name & " = " & CStr(c.GetValue(DB.DataRecord)))
        Next
        TextBoxData.Text = texte.ToString()
        Application.DoEvents()
    End Sub
End Class

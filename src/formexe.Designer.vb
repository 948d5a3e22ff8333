<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class formexe
    Inherits System.Windows.Forms.Form

    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.LabelFichier = New System.Windows.Forms.Label()
        Me.TextBoxFichier = New System.Windows.Forms.TextBox()
        Me.ButtonDemarrer = New System.Windows.Forms.Button()
        Me.ButtonArreter = New System.Windows.Forms.Button()
        Me.LabelDateFichier = New System.Windows.Forms.Label()
        Me.TextBoxDateFichier = New System.Windows.Forms.TextBox()
        Me.LabelDateUTC = New System.Windows.Forms.Label()
        Me.TextBoxDateUTC = New System.Windows.Forms.TextBox()
        Me.LabelDateDB = New System.Windows.Forms.Label()
        Me.TextBoxDateDB = New System.Windows.Forms.TextBox()
        Me.TextBoxData = New System.Windows.Forms.TextBox()
        Me.TimerLecture = New System.Windows.Forms.Timer(Me.components)
        Me.SuspendLayout()
        '
        'LabelFichier
        '
        Me.LabelFichier.Location = New System.Drawing.Point(12, 15)
        Me.LabelFichier.Size = New System.Drawing.Size(130, 20)
        Me.LabelFichier.Text = "Fichier historique :"
        '
        'TextBoxFichier
        '
        Me.TextBoxFichier.Location = New System.Drawing.Point(150, 12)
        Me.TextBoxFichier.Size = New System.Drawing.Size(300, 20)
        '
        'ButtonDemarrer
        '
        Me.ButtonDemarrer.Location = New System.Drawing.Point(460, 10)
        Me.ButtonDemarrer.Size = New System.Drawing.Size(80, 24)
        Me.ButtonDemarrer.Text = "Démarrer"
        '
        'ButtonArreter
        '
        Me.ButtonArreter.Location = New System.Drawing.Point(550, 10)
        Me.ButtonArreter.Size = New System.Drawing.Size(80, 24)
        Me.ButtonArreter.Text = "Arrêter"
        '
        'LabelDateFichier
        '
        Me.LabelDateFichier.Location = New System.Drawing.Point(12, 50)
        Me.LabelDateFichier.Size = New System.Drawing.Size(130, 20)
        Me.LabelDateFichier.Text = "Date du fichier :"
        '
        'TextBoxDateFichier
        '
        Me.TextBoxDateFichier.Location = New System.Drawing.Point(150, 47)
        Me.TextBoxDateFichier.ReadOnly = True
        Me.TextBoxDateFichier.Size = New System.Drawing.Size(150, 20)
        '
        'LabelDateUTC
        '
        Me.LabelDateUTC.Location = New System.Drawing.Point(12, 80)
        Me.LabelDateUTC.Size = New System.Drawing.Size(130, 20)
        Me.LabelDateUTC.Text = "Date UTC :"
        '
        'TextBoxDateUTC
        '
        Me.TextBoxDateUTC.Location = New System.Drawing.Point(150, 77)
        Me.TextBoxDateUTC.ReadOnly = True
        Me.TextBoxDateUTC.Size = New System.Drawing.Size(150, 20)
        '
        'LabelDateDB
        '
        Me.LabelDateDB.Location = New System.Drawing.Point(12, 110)
        Me.LabelDateDB.Size = New System.Drawing.Size(130, 20)
        Me.LabelDateDB.Text = "Dernière date en base :"
        '
        'TextBoxDateDB
        '
        Me.TextBoxDateDB.Location = New System.Drawing.Point(150, 107)
        Me.TextBoxDateDB.ReadOnly = True
        Me.TextBoxDateDB.Size = New System.Drawing.Size(150, 20)
        '
        'TextBoxData
        '
        Me.TextBoxData.Location = New System.Drawing.Point(12, 140)
        Me.TextBoxData.Multiline = True
        Me.TextBoxData.ReadOnly = True
        Me.TextBoxData.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.TextBoxData.Size = New System.Drawing.Size(618, 400)
        '
        'TimerLecture
        '
        Me.TimerLecture.Interval = 60000
        '
        'formexe
        '
        Me.ClientSize = New System.Drawing.Size(642, 552)
        Me.Controls.Add(Me.LabelFichier)
        Me.Controls.Add(Me.TextBoxFichier)
        Me.Controls.Add(Me.ButtonDemarrer)
        Me.Controls.Add(Me.ButtonArreter)
        Me.Controls.Add(Me.LabelDateFichier)
        Me.Controls.Add(Me.TextBoxDateFichier)
        Me.Controls.Add(Me.LabelDateUTC)
        Me.Controls.Add(Me.TextBoxDateUTC)
        Me.Controls.Add(Me.LabelDateDB)
        Me.Controls.Add(Me.TextBoxDateDB)
        Me.Controls.Add(Me.TextBoxData)
        Me.Text = "VWS2SQL : historique de la station vers MariaDB"
        Me.ResumeLayout(False)
        Me.PerformLayout()
    End Sub

    Friend WithEvents LabelFichier As System.Windows.Forms.Label
    Friend WithEvents TextBoxFichier As System.Windows.Forms.TextBox
    Friend WithEvents ButtonDemarrer As System.Windows.Forms.Button
    Friend WithEvents ButtonArreter As System.Windows.Forms.Button
    Friend WithEvents LabelDateFichier As System.Windows.Forms.Label
    Friend WithEvents TextBoxDateFichier As System.Windows.Forms.TextBox
    Friend WithEvents LabelDateUTC As System.Windows.Forms.Label
    Friend WithEvents TextBoxDateUTC As System.Windows.Forms.TextBox
    Friend WithEvents LabelDateDB As System.Windows.Forms.Label
    Friend WithEvents TextBoxDateDB As System.Windows.Forms.TextBox
    Friend WithEvents TextBoxData As System.Windows.Forms.TextBox
    Friend WithEvents TimerLecture As System.Windows.Forms.Timer
End Class

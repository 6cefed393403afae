''' <summary>
''' Main window that gets a connection from clsCnn.InitConnection on load and keeps it for the
''' form's lifetime. It hands that connection to a new clsUpd for each update run. The second button
''' writes only the registry value and needs no connection.
''' </summary>
Public Class frm_MM
    Private cnn As Common.DbConnection

    Protected Overrides Sub OnLoad(e As EventArgs)
        cnn = clsCnn.InitConnection()
        ' Without a connection the start button stays disabled, so RunUpdate never runs with cnn
        ' unset.
        If cnn IsNot Nothing Then
            lblDBPath.Text = "MAIN-DB: " & cnn.DataSource
            btnStartUpdate.Enabled = True
            Me.Text = "SteriBase-Update " & My.Application.Info.AssemblyName & " (v" & My.Application.Info.Version.ToString & ")"
        Else
            lblDBPath.Text = "Fehler beim Initialisieren der Verbindung zur SteriBase-Main-DB!"
            btnStartUpdate.Enabled = False
        End If

        MyBase.OnLoad(e)
    End Sub

    ''' <summary>
    ''' The button is disabled after every run, successful or not, so the update can run once per
    ''' form session. Finally restores the cursor even if something throws.
    ''' </summary>
    Private Sub btnStartUpdate_Click(sender As Object, e As EventArgs) Handles btnStartUpdate.Click
        Dim xU As New clsUpd
        Try
            Me.Cursor = Cursors.WaitCursor
            xU.cnn = cnn
            xU.MainForm = Me
            Dim blnResult As Boolean = xU.RunUpdate()

            btnStartUpdate.Enabled = False

            If blnResult Then
                MsgBox("OK  - Update beendet.", MsgBoxStyle.Information, "Fertig")
            Else
                MsgBox("FEHLER BEIM UPDATE", MsgBoxStyle.Critical, "FEHLER")
            End If
        Catch ex As Exception
            MsgBox(ex.ToString)
        Finally
            Me.Cursor = Cursors.Default
        End Try


    End Sub

    ''' <summary>
    ''' SetBotendienstPauschale290 uses only the registry, so no connection is assigned here.
    ''' </summary>
    Private Sub btnBotendienst_Click(sender As Object, e As EventArgs) Handles btnBotendienst.Click
        Dim xu As New clsUpd
        If xu.SetBotendienstPauschale290 Then
            MsgBox("OK - Botendienstpauschale gesetzt.")
        Else
            MsgBox("Botendienstpauschle konnte nicht gesetzt werden.", MsgBoxStyle.Critical)
        End If
    End Sub
End Class

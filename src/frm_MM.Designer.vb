<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frm_MM
    Inherits System.Windows.Forms.Form

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frm_MM))
        Me.btnStartUpdate = New System.Windows.Forms.Button()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.lblDBPath = New System.Windows.Forms.Label()
        Me.btnBotendienst = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'btnStartUpdate
        '
        Me.btnStartUpdate.Font = New System.Drawing.Font("Tahoma", 11.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnStartUpdate.Location = New System.Drawing.Point(64, 189)
        Me.btnStartUpdate.Margin = New System.Windows.Forms.Padding(4)
        Me.btnStartUpdate.Name = "btnStartUpdate"
        Me.btnStartUpdate.Size = New System.Drawing.Size(567, 78)
        Me.btnStartUpdate.TabIndex = 0
        Me.btnStartUpdate.Text = "Update starten"
        Me.btnStartUpdate.UseVisualStyleBackColor = True
        '
        'Label1
        '
        Me.Label1.Font = New System.Drawing.Font("Tahoma", 14.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(60, 41)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(571, 58)
        Me.Label1.TabIndex = 1
        Me.Label1.Text = "SteriBase-Software / Update für Hilfstaxe Anlage 3 zum 01.10.2020" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "(Abschläge für Bi" &
    "osimilars)"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(61, 99)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(365, 54)
        Me.Label2.TabIndex = 2
        Me.Label2.Text = "Bitte führen Sie dieses Update an einem Rechner aus, " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "auf dem SteriBase installiert ist " &
    Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "und den Sie aktuell auch in Verwendung haben."
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(61, 364)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(502, 108)
        Me.Label3.TabIndex = 3
        Me.Label3.Text = resources.GetString("Label3.Text")
        '
        'lblDBPath
        '
        Me.lblDBPath.ForeColor = System.Drawing.Color.Maroon
        Me.lblDBPath.Location = New System.Drawing.Point(61, 295)
        Me.lblDBPath.Name = "lblDBPath"
        Me.lblDBPath.Size = New System.Drawing.Size(570, 48)
        Me.lblDBPath.TabIndex = 4
        Me.lblDBPath.Text = "---"
        '
        'btnBotendienst
        '
        Me.btnBotendienst.Location = New System.Drawing.Point(64, 514)
        Me.btnBotendienst.Name = "btnBotendienst"
        Me.btnBotendienst.Size = New System.Drawing.Size(261, 77)
        Me.btnBotendienst.TabIndex = 5
        Me.btnBotendienst.Text = "Botendienst auf 2,90 € (Brutto)"
        Me.btnBotendienst.UseVisualStyleBackColor = True
        '
        'frm_MM
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 18.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(709, 603)
        Me.Controls.Add(Me.btnBotendienst)
        Me.Controls.Add(Me.lblDBPath)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.btnStartUpdate)
        Me.Font = New System.Drawing.Font("Tahoma", 11.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ForeColor = System.Drawing.Color.Navy
        Me.Margin = New System.Windows.Forms.Padding(4)
        Me.Name = "frm_MM"
        Me.Text = "SteriBase-Update  (v1.0)"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents btnStartUpdate As Button
    Friend WithEvents Label1 As Label
    Friend WithEvents Label2 As Label
    Friend WithEvents Label3 As Label
    Friend WithEvents lblDBPath As Label
    Friend WithEvents btnBotendienst As Button
End Class

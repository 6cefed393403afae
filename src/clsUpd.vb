''' <summary>
''' Applies an update to the rebate conditions in TaxTypSTCond and then runs follow-up checks and
''' corrections on the shared connection cnn. RunUpdate opens cnn and stops early if the version
''' check or the substance lookup fails. Otherwise it backs up the current rows as XML, then inserts
''' the rows of the embedded TaxTypSTCond resource and a default rule in one transaction. After the
''' commit it reports user tax types, reassigns substances on fixed articles, checks two article
''' groups and writes a registry value. The helpers build their substance IN list from the same
''' resource through GetSTIDList.
''' </summary>
Public Class clsUpd
    Public Property MainForm As frm_MM

    Public Property cnn As Common.DbConnection

    Public Function RunUpdate() As Boolean
        Dim ta As Common.DbTransaction = Nothing
        Dim xCmd As Common.DbCommand
        Dim strFilePath As String = ""
        Dim strSQL As String = ""

        Try
            Try
                ' Any exception while opening, including on a connection that is already open,
                ' ends the update with False before anything is read or written.
                cnn.Open()
                xCmd = cnn.CreateCommand
            Catch ex As Exception
                MsgBox("Die Connection zur SteriBase-MAIN-DB kann nicht hergestellt werden!")
                Return False
            End Try

            'Prüfung ob die aktuelle DB 4.41.xxx ist.
            If Not CheckDBVersion() Then
                MsgBox("Die aktuelle SteriBase-Datenbank hat nicht die passende Version für dieses Update!" & vbCrLf & "Erforderlich ist 4.41.xxx")
                ' Each early exit closes cnn itself, because the outer Catch is reached only on
                ' exceptions.
                cnn.Close()
                Return False
            End If


            'Check ob alle relevanten Stoffe über ihre INN-ID existieren
            Dim strMissingSTList As String = ""

            ' Each resource row's STHTaxID must match exactly one ST row. The ones that don't come
            ' back as a comma-separated list of their SQL literals.
            If Not STHTaxIDExistAll(strMissingSTList) Then
                MsgBox("Es konnten nicht alle für das Update relevanten Wirkstoffe in der Datenbank über deren SteriBase-Hilfstaxen-ID gefunden werden." & vbCrLf &
                       "Bitte prüfen Sie die Hilfstaxen-ID dieser Stoffe bzw. legen Sie diese ggf. an." & vbCrLf & vbCrLf &
                       "Üblicherweise werden die relevanten Stoffe über die INN-Updates angelegt." & vbCrLf &
                       "Haben Sie das aktuellste INN-Update schon eingelesen?",
                       MsgBoxStyle.Critical)
                MainForm.btnStartUpdate.Enabled = False
                MsgBox("Nicht gefunden werden konnte:" & vbCrLf &
                       strMissingSTList, MsgBoxStyle.Critical)
                My.Computer.Clipboard.SetText("Fehlende Stoffe für HT-2020-03:" & vbCrLf & strMissingSTList)
                ' The list is written next to the database, in the folder taken from
                ' cnn.DataSource, which therefore has to be a file path.
                strFilePath = IO.Path.Combine(IO.Path.GetDirectoryName(cnn.DataSource), _
                My.Application.Info.AssemblyName & "-Fehlende-Stoffe.txt")
                My.Computer.FileSystem.WriteAllText(strFilePath,
                                             "Fehlende Stoffe:" & vbCrLf & strMissingSTList, False)
                MsgBox("Die Liste der nicht gefundenen relevanten Stoffe wurde in die Zwischenablage kopiert und in die Datei " & strFilePath & " geschrieben.", MsgBoxStyle.Critical)

                ' The quotes keep notepad from splitting a path that contains spaces.
                Process.Start("notepad.exe", Chr(34) & strFilePath & Chr(34))
                cnn.Close()
                Return False
            End If


            ' The backup is taken before the transaction starts. It holds the current 1102 rows
            ' for the resource's substances plus the STID=0 default. Its name has minute
            ' resolution, so two runs within the same minute write to the same file.
            Dim dtTaxTypSTCond As DataTable = LogExistingTaxTypSTCond()
            ' WriteXml needs a table name, and that name also becomes the element name of each
            ' backed-up row.
            dtTaxTypSTCond.TableName = "TaxTypSTCond"
            strFilePath = IO.Path.Combine(IO.Path.GetDirectoryName(cnn.DataSource), _
                My.Application.Info.AssemblyName & "-Backup-TaxTypSTCond-" & Now.ToString("yyyy-MM-dd-HH-mm") & ".xml")
            dtTaxTypSTCond.WriteXml(strFilePath, XmlWriteMode.IgnoreSchema)

            ' Only the matrix inserts and the default-rule correction run in this transaction, so
            ' a failure in any of them rolls all of them back through the outer Catch.
            ta = cnn.BeginTransaction
            Dim xDoc As Xml.XmlDocument = LoadTaxTypSTCondXmlDoc()
            For Each xNode As Xml.XmlNode In xDoc.DocumentElement.ChildNodes
                ' Each child of the resource root must have TaxTypID, STHTaxID and RabFakt. If one
                ' is missing, SelectSingleNode returns Nothing, InnerText throws and the
                ' transaction is rolled back.
                Dim intTaxTypID As Integer = Integer.Parse(xNode.SelectSingleNode("TaxTypID").InnerText)
                Dim intSTID As Integer = clsST.GetSTIDFromSTHTaxID(cnn, xNode.SelectSingleNode("STHTaxID").InnerText, ta)
                ' With the invariant culture, a resource value of 0.5 is read as 0.5 even under a
                ' German locale, which uses the comma as its decimal separator.
                Dim dblRabFakt As Double = Double.Parse(xNode.SelectSingleNode("RabFakt").InnerText, System.Globalization.CultureInfo.InvariantCulture)
                clsTax.InsertTaxTypSTCondMatrix(cnn, intTaxTypID, intSTID, dblRabFakt, True, ta)
            Next

            'default rule erzeugen
            clsTax.InsertTaxTypSTCondMatrix(cnn, 1102, 0, 1, True, ta)

            'Fehler ggf. beheben, wenn der User das Update mehrfach versucht hat.
            strSQL = "UPDATE TaxTypSTCond SET RabFakt=0.5 WHERE TaxTypID=1102 AND STID=0 AND Patentschutz=FALSE AND AnzAnbiet1=FALSE AND AutIdem=FALSE"
            ' Sets RabFakt to 0.5 on the 1102 default row (STID=0) whose three flags are all
            ' False. A repeated run therefore ends with that value whatever the insert before it
            ' left there.
            xCmd.CommandText = strSQL
            ' The command was created before BeginTransaction, so it has to be enlisted
            ' explicitly; providers generally refuse commands that are not enlisted while a
            ' transaction is pending.
            xCmd.Transaction = ta
            xCmd.ExecuteNonQuery()

            ta.Commit()
            ' Clearing ta keeps the outer Catch from calling Rollback on a committed transaction
            ' if a later step throws.
            ta = Nothing

            'check, ob der local-user eigene Regeln für die relevanten Stoffe erstellt hat.
            'Der User muss ggf. entscheiden, welche bei ihm gelten sollen.
            Dim strResult As String = ""
            ' Runs after the commit and without a transaction. Each row gives TaxTypID, TaxTypBez
            ' and STBezINN, written tab-separated below a header line.
            Dim dt As Data.DataTable = CheckTaxTypSTCond_UsrTaxTyp()
            If dt.Rows.Count > 0 Then
                For Each xRow As Data.DataRow In dt.Rows
                    strResult = strResult & xRow(0).ToString & vbTab & xRow(1).ToString & vbTab & xRow(2) & vbCrLf
                Next
                strResult = "Check-Liste User-TaxTypen mit Rabattmatrix für die betreffenden Stoffe" & vbCrLf &
                    "TaxTypID" & vbTab & "TaxTypBez" & vbTab & "STBezINN" & vbCrLf & strResult

                strFilePath = IO.Path.Combine(IO.Path.GetDirectoryName(cnn.DataSource), _
                                        My.Application.Info.AssemblyName &
                                        "-User-TaxTyp-CheckList.txt")
                My.Computer.FileSystem.WriteAllText(strFilePath, strResult, False)

                Process.Start("notepad.exe", Chr(34) & strFilePath & Chr(34))
            End If


            'Der Vollständigkeit halber wird noch die ST bei ZirABev und Mvasi angepasst.
            'Diese ist bei diesen Produkten falsch hinterlegt, welches in der DB 4.41.001/HF zum Problem führen kann
            Dim intNewSTID As Integer = clsST.GetSTIDFromSTHTaxID(cnn, "Bevacizumab (bs-3)", Nothing)
            ' A lookup result of 0 or less counts as not found and skips both reassignments.
            If intNewSTID > 0 Then
                ' xCmd still references the committed transaction, so a new command without one is
                ' used.
                xCmd = cnn.CreateCommand
                strSQL = "UPDATE Art SET ArtST=" & intNewSTID.ToString & " WHERE ArtPZN IN(16628396,16628404)"
                xCmd.CommandText = strSQL
                xCmd.ExecuteNonQuery()
                ' ArtLager rows are matched through the ArtID of the same two articles, so they
                ' receive the same substance as the Art rows updated just before.
                strSQL = "UPDATE ArtLager SET ArtST=" & intNewSTID.ToString & " WHERE ArtID IN(SELECT ArtID FROM Art WHERE ArtPZN IN(16628396,16628404))"
                xCmd.CommandText = strSQL
                xCmd.ExecuteNonQuery()
            End If

            'Beim Rituximab (bs-1) ist nun auch eine ST (...-1 bis ...-3) vorhanden. bis hierhin wurde der bs-1 unrichtigerweise nicht immer allen Rituximab zugeordnet
            intNewSTID = clsST.GetSTIDFromSTHTaxID(cnn, "Rituximab (bs-1)", Nothing)
            If intNewSTID > 0 Then
                xCmd = cnn.CreateCommand
                strSQL = "UPDATE Art SET ArtST=" & intNewSTID.ToString & " WHERE ArtPZN IN(15658107,15658099)"
                xCmd.CommandText = strSQL
                xCmd.ExecuteNonQuery()
                strSQL = "UPDATE ArtLager SET ArtST=" & intNewSTID.ToString & " WHERE ArtID IN(SELECT ArtID FROM Art WHERE ArtPZN IN(15658107,15658099))"
                xCmd.CommandText = strSQL
                xCmd.ExecuteNonQuery()
            End If

            'Anpassung HT gemäß Meinung der DAV - Bevacizumab (BS-2)
            Dim strMsg As String = ""
            ' Unlike the reassignments above, these two checks only count mismatching articles and
            ' report them; Art stays unchanged.
            Dim intExpectedSTID As Integer = clsST.GetSTIDFromSTHTaxID(cnn, "Bevacizumab (bs-1)", Nothing)
            xCmd = cnn.CreateCommand
            strSQL = "SELECT COUNT(*) FROM Art WHERE ArtST<>" & intExpectedSTID.ToString & " AND ArtPZN IN(16517030, 16517047)" '16517030 / MVASI EU - 25 ml - 16517047 / MVASI EU - 100 ml -- für den Wirkstoff Bevacizumab (bs-2)
            xCmd.CommandText = strSQL
            If xCmd.ExecuteScalar > 0 Then
                strMsg &= "Falsche Wirkstoffzuordnung für MVASI(R) gefunden. Bevacizumab (bs-1) ist für SteriBase vorgesehen."
            End If

            intExpectedSTID = clsST.GetSTIDFromSTHTaxID(cnn, "Bevacizumab (bs-2)", Nothing)
            xCmd = cnn.CreateCommand
            strSQL = "SELECT COUNT(*) FROM Art WHERE ArtST<>" & intExpectedSTID.ToString & " AND ArtPZN IN(15657444, 16818889, 15657450, 16818895)" '15657444 / 8800588 / ZIRABEV EU - 4 ml und 8800588 ZIRABEV Inj Lsg 4 ml - die anderen -vom Bevacizumab (bs-3) dann ohne 8..
            xCmd.CommandText = strSQL
            If xCmd.ExecuteScalar > 0 Then
                strMsg &= "Falsche Wirkstoffzuordnung für ZIRABEV(R) gefunden. Bevacizumab (bs-2) ist für SteriBase vorgesehen."
            End If

            ' The file has a fixed name, so each run that finds a mismatch overwrites the previous
            ' list.
            If Not String.IsNullOrEmpty(strMsg) Then
                MsgBox(strMsg, MsgBoxStyle.Exclamation)

                strFilePath = IO.Path.Combine(IO.Path.GetDirectoryName(cnn.DataSource), _
                                My.Application.Info.AssemblyName & "-Zirabev-Mvasi-CheckList.txt")
                My.Computer.FileSystem.WriteAllText(strFilePath, "Bitte korrigieren!" & vbCrLf & strMsg, False)

                Process.Start("notepad.exe", Chr(34) & strFilePath & Chr(34))
            End If

            'Botendienstpauschale erhöhen
            If Not SetBotendienstPauschale290() Then
                ' A failed registry write is only reported and does not change the True result.
                MsgBox("Die Botendienstpauschale konnte NICHT auf 2.90 gesetzt werden!", MsgBoxStyle.Critical)
            End If

            cnn.Close()

            Return True
        Catch ex As Exception
            ' Rollback applies only between BeginTransaction and Commit. Everything done after the
            ' commit stays in place when a later step fails.
            If ta IsNot Nothing Then ta.Rollback()
            cnn.Close()
            MsgBox(ex.ToString)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Writes the string "2.90" under HKEY_LOCAL_MACHINE, creating the key if needed, and reads it
    ''' back. The result is True only if the read value equals that string. Writing there usually
    ''' needs administrator rights; any exception is shown and gives False.
    ''' </summary>
    Public Function SetBotendienstPauschale290() As Boolean
        Try
            Using xKey As Microsoft.Win32.RegistryKey = My.Computer.Registry.LocalMachine.CreateSubKey("SOFTWARE\Wow6432Node\IXLARO\SteriBase\Hack", True)
                xKey.SetValue("BotendienstPauschale", "2.90")
                If xKey.GetValue("BotendienstPauschale") = "2.90" Then
                    Return True
                End If
                Return False
            End Using
        Catch ex As Exception
            MsgBox(ex.ToString)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Like treats # as exactly one digit. For example, 4.41.001 passes, while 4.41.01 and 4.42.001
    ''' fail. A failing query or conversion also returns False.
    ''' </summary>
    Public Function CheckDBVersion() As Boolean
        Dim strDBVer As String

        Try
            Dim xCmd As Common.DbCommand = cnn.CreateCommand
            xCmd.CommandText = "SELECT DBVer FROM DBInfo"
            strDBVer = CStr(xCmd.ExecuteScalar)
            If Not strDBVer Like "4.41.###" Then
                Return False
            End If
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    Public Function LoadTaxTypSTCondXmlDoc() As Xml.XmlDocument
        Dim xDoc As New Xml.XmlDocument
        ' Every helper loads the same embedded resource string, so all of them see the same rows
        ' in the same order.
        xDoc.LoadXml(My.Resources.TaxTypSTCond)
        Return xDoc
    End Function

    ''' <summary>
    ''' Returns one STID per resource row, in resource order, with duplicates kept.
    ''' </summary>
    Public Function GetSTIDList(Optional ta As Common.DbTransaction = Nothing) As List(Of Integer)
        Dim xDoc As Xml.XmlDocument = LoadTaxTypSTCondXmlDoc()
        Dim lstID As New List(Of Integer)
        For Each xNode As Xml.XmlNode In xDoc.DocumentElement.ChildNodes
            Dim intSTID As Integer = clsST.GetSTIDFromSTHTaxID(cnn, xNode.SelectSingleNode("STHTaxID").InnerText, ta)
            lstID.Add(intSTID)
        Next

        Return lstID
    End Function


    Public Function STHTaxIDExistAll(ByRef strMissingSTList As String) As Boolean
        Dim xCmd As Common.DbCommand = cnn.CreateCommand
        Dim strSTHTaxID As String = ""

        strMissingSTList = ""
        Dim xDoc As Xml.XmlDocument = LoadTaxTypSTCondXmlDoc()
        For Each xNode As Xml.XmlNode In xDoc.DocumentElement.ChildNodes
            ' The literal built here is the text that goes into the missing list.
            strSTHTaxID = clsSQL.CreateSQLText(xNode.SelectSingleNode("STHTaxID").InnerText, "NULL")
            xCmd.CommandText = "SELECT COUNT(*) FROM ST WHERE STHTaxID=" & strSTHTaxID
            ' Any count other than 1, whether none or duplicates, marks the substance as missing.
            ' The last entry keeps its trailing comma.
            If xCmd.ExecuteScalar <> 1 Then
                strMissingSTList &= strSTHTaxID & ","
            End If
        Next

        If strMissingSTList.Length = 0 Then
            Return True
        Else
            Return False
        End If

    End Function

    ''' <summary>
    ''' Selects every column of the 1102 rows for the resource substances plus the default. For
    ''' example, STIDs 12 and 15 give TaxTypID=1102 AND (STID IN (12,15) OR STID=0).
    ''' </summary>
    Public Function LogExistingTaxTypSTCond(Optional ta As Common.DbTransaction = Nothing) As DataTable
        Dim xCmd As Common.DbCommand = cnn.CreateCommand
        Dim dt As New DataTable
        Dim xReader As Common.DbDataReader
        Dim strSQL As String = ""
        If ta IsNot Nothing Then
            xCmd.Transaction = ta
        End If
        strSQL = GetSTIDCritSqlIn(ta)

        strSQL = "TaxTypID=1102 AND  (STID " & strSQL & "  OR STID=0)"
        xCmd.CommandText = "SELECT * FROM TaxTypSTCond WHERE " & strSQL
        xReader = xCmd.ExecuteReader
        dt.Load(xReader)

        Return dt
    End Function

    ''' <summary>
    ''' Für die vom Update betroffenen Stoffe wird geprüft, ob der User (im local-Mode bzw. Multiuser) eigene Bedingungen angelegt hat.
    ''' Der User muß sich beim Update dann entscheiden, welche davon er nun nutzen möchte. Ggf. sind Löschungen erforderlich.
    ''' 
    ''' Relevant sind nur User-TaxTypen mit einer TaxTypID kleiner 0, da diese den mit dem Update erzeugten, relevanten TaxTyos entsprechen.
    ''' </summary>
    ''' <returns></returns>
    Public Function CheckTaxTypSTCond_UsrTaxTyp(Optional ta As Common.DbTransaction = Nothing) As DataTable
        Dim strSQL As String = GetSTIDCritSqlIn(ta)
        Dim xCmd As Common.DbCommand = cnn.CreateCommand
        If ta IsNot Nothing Then
            xCmd.Transaction = ta
        End If

        ' DISTINCT lists each tax type and substance pair once. GueltBis IS NULL keeps only tax
        ' types with no end date.
        xCmd.CommandText = "SELECT DISTINCT TaxTyp.TaxTypID, TaxTyp.TaxTypBez, ST.STBezINN " &
                            "FROM (TaxTyp INNER JOIN TaxTypSTCond ON TaxTyp.TaxTypID=TaxTypSTCond.TaxTypID) INNER JOIN ST ON TaxTypSTCond.STID= ST.STID  " &
                            "WHERE TaxTyp.TaxTypID<0 AND TaxTyp.GueltBis IS NULL AND TaxTypSTCond.STID " & strSQL
        Dim dt As New DataTable("TaxTyp")
        Dim xReader As Common.DbDataReader
        xReader = xCmd.ExecuteReader
        dt.Load(xReader)

        Return dt
    End Function

    ''' <summary>
    ''' For example, STIDs 12, 15 and 12 give " IN (12,15,12)". Duplicates stay, and the Trim
    ''' removes the trailing comma.
    ''' </summary>
    Public Function GetSTIDCritSqlIn(Optional ta As Common.DbTransaction = Nothing) As String
        Dim strSQL As String = ""


        Dim lstSTID As List(Of Integer) = GetSTIDList(ta)
        For Each intSTID As Integer In lstSTID
            strSQL &= intSTID.ToString & ","
        Next

        Return " IN (" & strSQL.Trim(" "c, ","c) & ")"
    End Function


End Class

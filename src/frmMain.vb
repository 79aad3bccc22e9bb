' Windows Forms screen that moves every reference to one VAT id over to another in a SQL Server
' database. On load, and again whenever the user commits a new choice of connection, CaricaCombo
' reads connection rows for the current Windows user from an XML file next to the executable. It
' then builds the connection string into cnnString and fills the two VAT combos from that
' database. btnStart_Click reads cnnString and the two selected VAT ids, and runs all its updates
' in one transaction. So a Start press depends on CaricaCombo having last succeeded for the
' connection shown.
Imports nxQsGestioneErrori.Interfaccia

Public Class frmMain

    ''' <summary>
    ''' Connection string for the selected entry, written only by CaricaCombo after a matching row
    ''' is found. If CaricaCombo exits early, it keeps its previous value, or Nothing on the first
    ''' run.
    ''' </summary>
    Public cnnString As String

    ''' <summary>
    ''' Asked on every close, including the one started by btnAnnulla; answering No sets e.Cancel so
    ''' the form stays open.
    ''' </summary>
    Private Sub frmMain_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        If MsgBox("Si vuole uscire dal programma ? ", MsgBoxStyle.YesNo) = MsgBoxResult.No Then
            e.Cancel = True
        End If
    End Sub

    ''' <summary>
    ''' Errors while loading are passed to H.Display rather than left to stop the form. Finally puts
    ''' back the cursor that was active before, whether or not CaricaCombo threw.
    ''' </summary>
    Private Sub frmMain_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim H As New nxQsGestioneErrori.Interfaccia
        Dim CurApp As Cursor = System.Windows.Forms.Cursor.Current
        Try
            Cursor.Current = Cursors.WaitCursor
            CaricaCombo()
        Catch ex As Exception
            H.Display(ex)
        Finally
            Cursor.Current = CurApp
        End Try

    End Sub

    Private Sub CaricaCombo()
        Try
            Dim oNx As New nxwkdbInterface.nxwkdbInterface
            ' The name returned here is compared with the Utente column, so a user only sees the
            ' connection rows listed under that name.
            Dim InternalUserName As String = nxwkdbInterface.nxwkdbInterface.GetUserNameWindows
            ' Static locals keep their values between calls. The XML is read only on the first
            ' successful call, and later calls reuse dsConfigurazione for the lookup below.
            Static dsConfigurazione As New DataSet
            Static dvConnessioni As DataView

            ' The XML is read and bound only while the connection combo has no items. Once bound
            ' rows fill it, later calls go straight to reloading the VAT lists for whatever entry
            ' is selected.
            If cmbConnessione.Items.Count = 0 Then
                ' The file is looked for only in the executable's own folder; if it is missing,
                ' the method returns with nothing bound and cnnString untouched.
                If Not (IO.File.Exists(My.Application.Info.DirectoryPath & "\configurazioneWL.xml")) Then
                    MsgBox("File di configurazione non trovato, assicurarsi di aver copiato l'eseguibile di questa applicazione nella Directory dove risiede l'applicazione Workland CRM")
                    Exit Sub
                End If

                dsConfigurazione.ReadXml(My.Application.Info.DirectoryPath & "\configurazioneWL.xml")
                dvConnessioni = dsConfigurazione.Tables(0).DefaultView
                ' Single quotes in the user name are doubled so the filter expression stays valid;
                ' for example, O'Neil becomes 'O''Neil'.
                dvConnessioni.RowFilter = "Utente = " & "'" & Replace(InternalUserName, "'", "''") & "'"
                ' Descending DefaultValue puts the flagged default row first, and a newly bound
                ' combo starts on its first row, so that connection is preselected.
                dvConnessioni.Sort = "DefaultValue DESC"
                cmbConnessione.DataSource = dvConnessioni
                cmbConnessione.DisplayMember = "Descrizione"
                cmbConnessione.ValueMember = "DbName"
            End If


            ' No selection means no row matched this user; stopping here leaves the VAT combos and
            ' cnnString as they were.
            If IsNothing(cmbConnessione.SelectedItem) Then
                MsgBox("Non è stata specificata nessuna connessione, specificare almeno una connessione e riprovare")
                Exit Sub
            End If

            ' DataSource is cleared before Items.Clear because WinForms refuses to modify Items
            ' while a DataSource is set.
            cmbFromIVA.DataSource = Nothing
            CmbToIva.DataSource = Nothing


            cmbFromIVA.Items.Clear()
            CmbToIva.Items.Clear()

            ' Hides any success or failure marks from an earlier Start, so they never appear next
            ' to a newly chosen connection.
            imgUpdate1OK.Visible = False
            imgUpdate2OK.Visible = False
            imgUpdate1Wrong.Visible = False
            imgUpdate2Wrong.Visible = False

            ' Finds the configuration row behind the selected item by user, description and DbName
            ' together. Only the first match is used. If nothing matches, oRow(0) throws, and the
            ' exception is rethrown to the caller.
            Dim oRow() As DataRow = dsConfigurazione.Tables(0).Select("Utente = " & "'" & Replace(InternalUserName, "'", "''") & "'" & " and Descrizione = " & "'" & Replace(cmbConnessione.Text, "'", "''") & "'" & " and DbName = " & "'" & cmbConnessione.SelectedValue & "'")
            ' With ServerName SRV1 and DbName DB1, this gives "server=SRV1;database=DB1;integrated
            ' security=SSPI;..." The connection uses Windows authentication and allows 120 seconds
            ' to connect.
            cnnString = "server=" & oRow(0).Item("ServerName") & ";database=" & oRow(0).Item("DbName") & ";integrated security=SSPI;persist security info=True;workstation id=" & Environment.MachineName & ";packet size=4096" & ";connect timeout = 120"
            Dim cn1 As New SqlClient.SqlConnection(cnnString)
            ' Ordering by defaultvalue descending puts the default VAT first, so it is what each
            ' combo shows after binding.
            cmbFromIVA.DataSource = oNx.GetTable("select idIva,DexIva from IVA order by defaultvalue desc", "IvaFrom", cn1, Nothing)
            cmbFromIVA.DisplayMember = "DexIva"
            cmbFromIVA.ValueMember = "idIva"

            ' A second query gives this combo its own result to bind to. Two combos bound to the
            ' same source share one position, so picking in one would move the other.
            CmbToIva.DataSource = oNx.GetTable("select idIva,DexIva from IVA order by defaultvalue desc", "IvaTo", cn1, Nothing)
            CmbToIva.DisplayMember = "DexIva"
            CmbToIva.ValueMember = "idIva"

        Catch ex As Exception

            ' The new exception carries ex.ToString as its message, so the caller's handler shows
            ' the full original text and stack trace, but the original exception type is not kept.
            Throw New Exception(ex.ToString)

        Finally


        End Try

    End Sub

    Private Sub btnAnnulla_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAnnulla.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' SelectionChangeCommitted fires only on a user's choice, not when CaricaCombo rebinds a
    ''' DataSource, so reloading here does not call itself again.
    ''' </summary>
    Private Sub cmbConnessione_SelectionChangeCommitted(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbConnessione.SelectionChangeCommitted
        Dim H As New nxQsGestioneErrori.Interfaccia
        Dim CurApp As Cursor = System.Windows.Forms.Cursor.Current
        Try
            Cursor.Current = Cursors.WaitCursor
            CaricaCombo()
        Catch ex As Exception
            H.Display(ex)
        Finally
            Cursor.Current = CurApp
        End Try
    End Sub

    ''' <summary>
    ''' Moves every reference to the old VAT id over to the new one, in articles, company options
    ''' and fiscal printer departments. All the updates share one transaction, so none of them
    ''' becomes permanent unless Commit is reached; a failure rolls it back and closes the connection.
    ''' </summary>
    Private Sub btnStart_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnStart.Click
        Dim H As New nxQsGestioneErrori.Interfaccia
        Dim CurApp As Cursor = System.Windows.Forms.Cursor.Current
        Dim oCN As System.Data.SqlClient.SqlConnection = Nothing
        Dim myTransaction As System.Data.SqlClient.SqlTransaction = Nothing
        Try
            Cursor.Current = Cursors.WaitCursor
            ' Exit Sub inside the Try still runs Finally, so the cursor is restored on these early
            ' returns too.
            If IsNothing(cmbFromIVA.SelectedItem) Or IsNothing(CmbToIva.SelectedItem) Then
                MsgBox("Selezionare correttamente le nuove impostazioni prima di continuare, seguire i passi 1, 2 e 3 prima di cliccare su Avvia")
                Exit Sub
            End If

            ' Nothing is written to the database until the user confirms here.
            If MsgBox("Si vuole salvare  le nuove impostazioni ?", MsgBoxStyle.YesNo) = MsgBoxResult.No Then
                Exit Sub
            End If

            ' Uses the string built by the last successful CaricaCombo, so the updates go to the
            ' database currently shown in the connection combo.
            oCN = New System.Data.SqlClient.SqlConnection(cnnString)

            oCN.Open()
            ' Every command below gets this transaction assigned. SqlClient refuses to run a
            ' command on a connection that has a pending local transaction unless the command is
            ' enlisted in it.
            myTransaction = oCN.BeginTransaction

            '************** reperisce parametro e connessione selezionata sulla combo
            Dim intIdFromIva As Integer = cmbFromIVA.SelectedValue
            ' SelectedValue is an Object holding the idIva of the chosen row, converted here to
            ' Integer; for example, a selected idIva of 7 gives 7.
            Dim intIdToIva As Integer = CmbToIva.SelectedValue

            ' The numbers in these names do not follow the order of execution; the ExecuteNonQuery
            ' sequence further down decides that.
            Dim oCmd1 As New System.Data.SqlClient.SqlCommand
            Dim oCmd2 As New System.Data.SqlClient.SqlCommand
            Dim oCmd3 As New System.Data.SqlClient.SqlCommand
            Dim oCmd4 As New System.Data.SqlClient.SqlCommand
            Dim oCmd5 As New System.Data.SqlClient.SqlCommand
            Dim oCmd6 As New System.Data.SqlClient.SqlCommand
            Dim oCmd7 As New System.Data.SqlClient.SqlCommand
            Dim oCmd8 As New System.Data.SqlClient.SqlCommand
            Dim oCmd9 As New System.Data.SqlClient.SqlCommand
            Dim oCmd10 As New System.Data.SqlClient.SqlCommand
            Dim oCmd11 As New System.Data.SqlClient.SqlCommand
            Dim oCmd12 As New System.Data.SqlClient.SqlCommand
            Dim oCmd13 As New System.Data.SqlClient.SqlCommand
            Dim oCmd14 As New System.Data.SqlClient.SqlCommand
            Dim oCmd15 As New System.Data.SqlClient.SqlCommand
            Dim oCmd16 As New System.Data.SqlClient.SqlCommand
            Dim oCmd17 As New System.Data.SqlClient.SqlCommand
            Dim oCmd18 As New System.Data.SqlClient.SqlCommand
            Dim oCmd19 As New System.Data.SqlClient.SqlCommand
            Dim oCmd20 As New System.Data.SqlClient.SqlCommand
            Dim oCmd22 As New System.Data.SqlClient.SqlCommand
            Dim oCmd24 As New System.Data.SqlClient.SqlCommand
            Dim oCmd25 As New System.Data.SqlClient.SqlCommand
            Dim oCmd26 As New System.Data.SqlClient.SqlCommand
            Dim oCmd27 As New System.Data.SqlClient.SqlCommand
            Dim oCmd28 As New System.Data.SqlClient.SqlCommand

            oCmd1.Connection = oCN
            oCmd1.Transaction = myTransaction
            ' Both ids are Integers, so the SQL text holds only digits. With old id 4 and new id
            ' 7, this reads "update Articolo set IdIvaVendita = 7 where IdIvaVendita = 4".
            oCmd1.CommandText = "update Articolo set IdIvaVendita = " & intIdToIva & " where IdIvaVendita = " & intIdFromIva

            oCmd2.Connection = oCN
            oCmd2.Transaction = myTransaction
            oCmd2.CommandText = "update Articolo set IdIvaAcquisto = " & intIdToIva & " where IdIvaAcquisto = " & intIdFromIva

            oCmd3.Connection = oCN
            oCmd3.Transaction = myTransaction
            ' Each OpzioneAzienda command changes one option row (181, 44, 43, 42, 41, 40, 39),
            ' and only when its ValoreNumerico still equals the old id, so options holding other
            ' values stay as they are.
            oCmd3.CommandText = "update OpzioneAzienda set ValoreNumerico = " & intIdToIva & " where idOpzioneAzienda = 181 and ValoreNumerico = " & intIdFromIva

            oCmd4.Connection = oCN
            oCmd4.Transaction = myTransaction
            oCmd4.CommandText = "update OpzioneAzienda set ValoreNumerico = " & intIdToIva & " where idOpzioneAzienda = 44 and ValoreNumerico = " & intIdFromIva

            oCmd5.Connection = oCN
            oCmd5.Transaction = myTransaction
            oCmd5.CommandText = "update OpzioneAzienda set ValoreNumerico = " & intIdToIva & " where idOpzioneAzienda = 43 and ValoreNumerico = " & intIdFromIva

            oCmd6.Connection = oCN
            oCmd6.Transaction = myTransaction
            oCmd6.CommandText = "update OpzioneAzienda set ValoreNumerico = " & intIdToIva & " where idOpzioneAzienda = 42 and ValoreNumerico = " & intIdFromIva

            oCmd7.Connection = oCN
            oCmd7.Transaction = myTransaction
            oCmd7.CommandText = "update OpzioneAzienda set ValoreNumerico = " & intIdToIva & " where idOpzioneAzienda = 41 and ValoreNumerico = " & intIdFromIva

            oCmd8.Connection = oCN
            oCmd8.Transaction = myTransaction
            oCmd8.CommandText = "update OpzioneAzienda set ValoreNumerico = " & intIdToIva & " where idOpzioneAzienda = 40 and ValoreNumerico = " & intIdFromIva

            oCmd9.Connection = oCN
            oCmd9.Transaction = myTransaction
            oCmd9.CommandText = "update OpzioneAzienda set ValoreNumerico = " & intIdToIva & " where idOpzioneAzienda = 39 and ValoreNumerico = " & intIdFromIva

            oCmd10.Connection = oCN
            oCmd10.Transaction = myTransaction
            ' Rep1 through rep20 each get their own command with the same pattern. Only the
            ' columns that held the old id change on each RegistratoreFiscale row.
            oCmd10.CommandText = "update RegistratoreFiscale set Rep1 = " & intIdToIva & " where Rep1 =  " & intIdFromIva

            oCmd22.Connection = oCN
            oCmd22.Transaction = myTransaction
            oCmd22.CommandText = "update RegistratoreFiscale set rep2 = " & intIdToIva & " where rep2 =  " & intIdFromIva

            oCmd24.Connection = oCN
            oCmd24.Transaction = myTransaction
            oCmd24.CommandText = "update RegistratoreFiscale set rep3 = " & intIdToIva & " where rep3 =  " & intIdFromIva

            oCmd26.Connection = oCN
            oCmd26.Transaction = myTransaction
            oCmd26.CommandText = "update RegistratoreFiscale set rep4 = " & intIdToIva & " where rep4 =  " & intIdFromIva

            oCmd27.Connection = oCN
            oCmd27.Transaction = myTransaction
            oCmd27.CommandText = "update RegistratoreFiscale set rep5 = " & intIdToIva & " where rep5 =  " & intIdFromIva

            oCmd28.Connection = oCN
            oCmd28.Transaction = myTransaction
            oCmd28.CommandText = "update RegistratoreFiscale set rep6 = " & intIdToIva & " where rep6 =  " & intIdFromIva

            Dim oCmd29 As New System.Data.SqlClient.SqlCommand
            oCmd29.Connection = oCN
            oCmd29.Transaction = myTransaction
            oCmd29.CommandText = "update RegistratoreFiscale set rep7 = " & intIdToIva & " where rep7 =  " & intIdFromIva

            Dim oCmd30 As New System.Data.SqlClient.SqlCommand
            oCmd30.Connection = oCN
            oCmd30.Transaction = myTransaction
            oCmd30.CommandText = "update RegistratoreFiscale set rep8 = " & intIdToIva & " where rep8 =  " & intIdFromIva

            Dim oCmd31 As New System.Data.SqlClient.SqlCommand
            oCmd31.Connection = oCN
            oCmd31.Transaction = myTransaction
            oCmd31.CommandText = "update RegistratoreFiscale set rep9 = " & intIdToIva & " where rep9 =  " & intIdFromIva

            oCmd11.Connection = oCN
            oCmd11.Transaction = myTransaction
            oCmd11.CommandText = "update RegistratoreFiscale set rep10 = " & intIdToIva & " where rep10 =  " & intIdFromIva

            oCmd12.Connection = oCN
            oCmd12.Transaction = myTransaction
            oCmd12.CommandText = "update RegistratoreFiscale set rep11 = " & intIdToIva & " where rep11 =  " & intIdFromIva

            oCmd13.Connection = oCN
            oCmd13.Transaction = myTransaction
            oCmd13.CommandText = "update RegistratoreFiscale set rep12 = " & intIdToIva & " where rep12 =  " & intIdFromIva

            oCmd14.Connection = oCN
            oCmd14.Transaction = myTransaction
            oCmd14.CommandText = "update RegistratoreFiscale set rep13 = " & intIdToIva & " where rep13 =  " & intIdFromIva

            oCmd15.Connection = oCN
            oCmd15.Transaction = myTransaction
            oCmd15.CommandText = "update RegistratoreFiscale set rep14 = " & intIdToIva & " where rep14 =  " & intIdFromIva

            oCmd16.Connection = oCN
            oCmd16.Transaction = myTransaction
            oCmd16.CommandText = "update RegistratoreFiscale set rep15 = " & intIdToIva & " where rep15 =  " & intIdFromIva

            oCmd17.Connection = oCN
            oCmd17.Transaction = myTransaction
            oCmd17.CommandText = "update RegistratoreFiscale set rep16 = " & intIdToIva & " where rep16 =  " & intIdFromIva

            oCmd18.Connection = oCN
            oCmd18.Transaction = myTransaction
            oCmd18.CommandText = "update RegistratoreFiscale set rep17 = " & intIdToIva & " where rep17 =  " & intIdFromIva

            oCmd19.Connection = oCN
            oCmd19.Transaction = myTransaction
            oCmd19.CommandText = "update RegistratoreFiscale set rep18 = " & intIdToIva & " where rep18 =  " & intIdFromIva

            oCmd20.Connection = oCN
            oCmd20.Transaction = myTransaction
            oCmd20.CommandText = "update RegistratoreFiscale set rep19 = " & intIdToIva & " where rep19 =  " & intIdFromIva

            oCmd25.Connection = oCN
            oCmd25.Transaction = myTransaction
            oCmd25.CommandText = "update RegistratoreFiscale set rep20 = " & intIdToIva & " where rep20 =  " & intIdFromIva

            ' Runs in order inside the transaction. The first command that throws skips the rest
            ' and goes to Catch, where everything already run is rolled back.
            oCmd1.ExecuteNonQuery()
            oCmd2.ExecuteNonQuery()
            oCmd3.ExecuteNonQuery()
            oCmd4.ExecuteNonQuery()
            oCmd5.ExecuteNonQuery()
            oCmd6.ExecuteNonQuery()
            oCmd7.ExecuteNonQuery()
            oCmd8.ExecuteNonQuery()
            oCmd9.ExecuteNonQuery()
            oCmd10.ExecuteNonQuery()
            oCmd22.ExecuteNonQuery()
            oCmd24.ExecuteNonQuery()
            oCmd26.ExecuteNonQuery()
            oCmd27.ExecuteNonQuery()
            oCmd28.ExecuteNonQuery()
            oCmd29.ExecuteNonQuery()
            oCmd30.ExecuteNonQuery()
            oCmd31.ExecuteNonQuery()
            oCmd11.ExecuteNonQuery()
            oCmd12.ExecuteNonQuery()
            oCmd13.ExecuteNonQuery()
            oCmd14.ExecuteNonQuery()
            oCmd15.ExecuteNonQuery()
            oCmd16.ExecuteNonQuery()
            oCmd17.ExecuteNonQuery()
            oCmd18.ExecuteNonQuery()
            oCmd19.ExecuteNonQuery()
            oCmd20.ExecuteNonQuery()
            oCmd25.ExecuteNonQuery()

            ' Commit must come before Close; closing a connection with a pending transaction rolls
            ' that transaction back.
            myTransaction.Commit()
            oCN.Close()

            ' The green marks are shown only after Commit has succeeded.
            imgUpdate1OK.Visible = True
            imgUpdate2OK.Visible = True
            imgUpdate1Wrong.Visible = False
            imgUpdate2Wrong.Visible = False
            MsgBox("Nuove impostazioni salvate")
        Catch ex As Exception
            ' A transaction that the server has already ended has no connection left.
            If Not IsNothing(myTransaction) AndAlso Not IsNothing(myTransaction.Connection) Then myTransaction.Rollback()
            ' The connection is closed after the rollback attempt, since the rollback needs the
            ' connection still open.
            If Not IsNothing(oCN) Then oCN.Close()
            ' Failure marks replace the success ones so the screen shows the result of this run
            ' only.
            imgUpdate1OK.Visible = False
            imgUpdate2OK.Visible = False
            imgUpdate1Wrong.Visible = True
            imgUpdate2Wrong.Visible = True
            H.Display(ex)
        Finally
            ' Runs after the early returns, the success path and the error path alike, restoring
            ' the cursor saved at the start.
            Cursor.Current = CurApp
        End Try
    End Sub
End Class

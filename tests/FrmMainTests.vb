''' <summary>
''' Drives frmMain as the program builds it: its configurazioneWL.xml beside the program, its
''' databases on the SQL Server stand-in, its message boxes answered as a user would.
''' </summary>
Public Class FrmMainTests
    Implements IDisposable

    ''' <summary>
    ''' One file shared by all tests in the program's folder, so each test that depends on it writes
    ''' or deletes it itself.
    ''' </summary>
    Private Shared ReadOnly ConfigPath As String = IO.Path.Combine(New ApplicationServices.ApplicationBase().Info.DirectoryPath, "configurazioneWL.xml")
    ''' <summary>
    ''' Only connections whose Utente equals this are shown, since the nxwkdbInterface stub reports
    ''' Environment.UserName as the Windows user.
    ''' </summary>
    Private ReadOnly User As String = Environment.UserName
    Private ReadOnly Messages As New List(Of String)
    Private ReadOnly Answers As New Queue(Of DialogResult)
    ''' <summary>
    ''' A Windows Forms timer ticks on the UI thread, and a modal message box keeps that thread's
    ''' message loop running, so ticks still arrive while the form waits on MsgBox.
    ''' </summary>
    Private WithEvents Answerer As Timer
    Private Form As CambiaIva.frmMain

    ''' <summary>A timer keeps ticking while a message box is open: it reads the box and answers it, OK when no answer is queued.</summary>
    Private Sub Answerer_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles Answerer.Tick
        ' Copied into a list first so that forms opening or closing during the loop do not disturb
        ' the enumeration.
        For Each box As Form In Application.OpenForms.Cast(Of Form)().ToList()
            ' An answered box may not have closed by the next 50 ms tick; skipping it keeps its
            ' text from being recorded twice and a second answer from being dequeued.
            If box.GetType().Name = "MessageBoxForm" AndAlso box.DialogResult = DialogResult.None Then
                Messages.Add(CStr(box.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(box)))
                box.DialogResult = If(Answers.Count > 0, Answers.Dequeue(), DialogResult.OK)
            End If
        Next
    End Sub

    ''' <summary>Stops the answering timer, so that it cannot take the next test's message boxes, and drops the form unasked.</summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        Answerer?.Dispose()
        Form?.Dispose()
    End Sub

    Private Function Control(ByVal name As String) As Object
        ' Returns Object, so callers reach Visible, Items or PerformClick late bound;
        ' Form.Controls finds only direct children of the form.
        Return Form.Controls(name)
    End Function

    Private Sub Open()
        ' Started before the form exists, so a box raised during loading, such as the
        ' missing-configuration one, is answered instead of blocking Show.
        Answerer = New Timer With {.Interval = 50}
        Answerer.Start()
        Form = New CambiaIva.frmMain
        Form.Show()
    End Sub

    ''' <summary>Writes configurazioneWL.xml; each connection is {Utente, Descrizione, DbName, DefaultValue}.</summary>
    Private Sub WriteConfig(ParamArray connections As String()())
        ' ServerName is always localhost, where TdsServer listens; for example WriteConfig({User,
        ' "Prova", db, "1"}) gives one Connessione element.
        Dim xml = <configurazione><%= From c In connections Select <Connessione><Utente><%= c(0) %></Utente><Descrizione><%= c(1) %></Descrizione><DbName><%= c(2) %></DbName><ServerName>localhost</ServerName><DefaultValue><%= c(3) %></DefaultValue></Connessione> %></configurazione>
        xml.Save(ConfigPath)
    End Sub

    ''' <summary>Makes a database on the stand-in from the shipped schema and sample rows, then runs sql on it.</summary>
    Private Function MakeDatabase(Optional ByVal sql As String = Nothing) As String
        ' Format "N" gives 32 hex digits without hyphens and the T makes the name start with a
        ' letter; a fresh name keeps tests from sharing a database.
        Dim name As String = "T" & Guid.NewGuid().ToString("N")
        ' TdsServer refuses a login to a database with no file, so an empty one is made first;
        ' CAMBIAIVA_DATA must name the server's data folder.
        IO.File.Create(IO.Path.Combine(Environment.GetEnvironmentVariable("CAMBIAIVA_DATA"), name & ".db")).Close()
        ' schema.sql is sent from beside the test assembly as one batch, so it must be SQL that
        ' SQLite accepts.
        Execute(name, IO.File.ReadAllText(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "schema.sql")))
        If sql IsNot Nothing Then Execute(name, sql)
        Return name
    End Function

    Private Function Connect(ByVal database As String) As SqlClient.SqlConnection
        Return New SqlClient.SqlConnection("server=localhost;database=" & database & ";integrated security=SSPI")
    End Function

    Private Sub Execute(ByVal database As String, ByVal sql As String)
        Using cn = Connect(database)
            cn.Open()
            Call New SqlClient.SqlCommand(sql, cn).ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>The rows of a query as text: values joined by ",", rows by ";".</summary>
    Private Function Rows(ByVal database As String, ByVal sql As String) As String
        Dim table As New DataTable
        ' Fill opens the closed connection itself and closes it again afterwards.
        Call New SqlClient.SqlDataAdapter(sql, Connect(database)).Fill(table)
        ' For example, three Articolo rows give "1,2,2;2,4,4;3,3,2"; a DBNull value joins as an
        ' empty string.
        Return String.Join(";", table.Rows.Cast(Of DataRow).Select(Function(r) String.Join(",", r.ItemArray)))
    End Function

    Private Function Icons() As String
        ' Order is 1OK, 2OK, 1Wrong, 2Wrong: a successful Avvia gives "True,True,False,False".
        Return String.Join(",", {"imgUpdate1OK", "imgUpdate2OK", "imgUpdate1Wrong", "imgUpdate2Wrong"}.Select(Function(n) Control(n).Visible))
    End Function

    Private Function Rates(ByVal combo As String) As String
        Return String.Join(",", CType(Control(combo), ComboBox).Items.Cast(Of DataRowView).Select(Function(r) r("DexIva")))
    End Function

    <Fact>
    Public Sub WithoutConfigurationFileLoadingSaysSoAndAvviaAsksForRates()
        IO.File.Delete(ConfigPath)
        Open()
        Assert.StartsWith("File di configurazione non trovato", Messages.Single())
        Assert.Equal(0, Control("cmbConnessione").Items.Count)
        Control("btnStart").PerformClick()
        Assert.StartsWith("Selezionare correttamente", Messages.Last())
        Assert.Equal(2, Messages.Count)
    End Sub

    <Fact>
    Public Sub WithoutConnectionsOfTheUserLoadingSaysSo()
        WriteConfig({"someone else", "Altra", "Altra", "1"})
        Open()
        Assert.StartsWith("Non è stata specificata nessuna connessione", Messages.Single())
        Assert.Equal("", Rates("cmbFromIVA") & Rates("CmbToIva"))
    End Sub

    <Fact>
    Public Sub LeavingAsksFirst()
        IO.File.Delete(ConfigPath)
        Open()
        ' Queued before the click, so it answers the exit question that the click raises.
        Answers.Enqueue(DialogResult.No)
        Control("btnAnnulla").PerformClick()
        Assert.StartsWith("Si vuole uscire dal programma", Messages.Last())
        Assert.True(Form.Visible)
        Answers.Enqueue(DialogResult.Yes)
        ' Closing asks again, the third message; Yes lets it close, and a form shown with Show is
        ' disposed when it closes.
        Form.Close()
        Assert.Equal(3, Messages.Count)
        Assert.True(Form.IsDisposed)
    End Sub

    ''' <summary>Opens a configuration with two connections of the user, the one with the higher DefaultValue listed last, and one of another user.</summary>
    Private Function OpenTwoConnections() As String()
        ' The update makes the second database's rates come out in another order, "IVA 10%" first,
        ' which tells its rates apart after the reload.
        Dim first As String = MakeDatabase(), second As String = MakeDatabase("UPDATE IVA SET defaultvalue = 2 WHERE idIva = 3")
        ' Written out of order, with another user's entry holding the highest DefaultValue, so
        ' "Prima,Seconda" and the first database being selected hold only if the form keeps the
        ' user's entries, highest DefaultValue first.
        WriteConfig({User, "Seconda", second, "0"}, {"someone else", "Altra", second, "2"}, {User, "Prima", first, "1"})
        Open()
        Return {first, second}
    End Function

    <Fact>
    Public Sub LoadingListsTheUsersConnectionsAndTheRatesOfTheDefaultOne()
        Dim first As String = OpenTwoConnections()(0)
        Assert.Empty(Messages)
        Dim connections As ComboBox = Control("cmbConnessione")
        Assert.Equal("Prima,Seconda", String.Join(",", connections.Items.Cast(Of DataRowView).Select(Function(r) r("Descrizione"))))
        Assert.Equal(first, connections.SelectedValue)
        Assert.Equal("IVA 21%,IVA 20%,IVA 10%,IVA 4%", Rates("cmbFromIVA"))
        Assert.Equal(Rates("cmbFromIVA"), Rates("CmbToIva"))
    End Sub

    <Fact>
    Public Sub PickingTheOtherConnectionReloadsTheRatesAndHidesTheIcons()
        OpenTwoConnections()
        Control("imgUpdate1OK").Visible = True
        Control("imgUpdate2Wrong").Visible = True
        Dim connections As ComboBox = Control("cmbConnessione")
        connections.SelectedIndex = 1
        ' As a user's pick raises it; setting SelectedIndex alone does not.
        connections.GetType().GetMethod("OnSelectionChangeCommitted", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(connections, {EventArgs.Empty})
        Assert.Empty(Messages)
        Assert.Equal("IVA 10%,IVA 21%,IVA 20%,IVA 4%", Rates("cmbFromIVA"))
        Assert.Equal(Rates("cmbFromIVA"), Rates("CmbToIva"))
        Assert.Equal("False,False,False,False", Icons())
    End Sub

    ''' <summary>Opens the database, picks rate 2 to be replaced by rate 1 and clicks Avvia with the given answer.</summary>
    Private Sub Avvia(ByVal database As String, ByVal answer As DialogResult)
        WriteConfig({User, "Prova", database, "1"})
        Open()
        ' Values are idIva keys: rate 2 is to be replaced by rate 1.
        Control("cmbFromIVA").SelectedValue = 2
        Control("CmbToIva").SelectedValue = 1
        Answers.Enqueue(answer)
        Control("btnStart").PerformClick()
    End Sub

    <Fact>
    Public Sub AvviaMovesEveryReferenceToTheNewRate()
        Dim database As String = MakeDatabase()
        Avvia(database, DialogResult.Yes)
        Assert.Equal({"Si vuole salvare  le nuove impostazioni ?", "Nuove impostazioni salvate"}, Messages)
        Assert.Equal("True,True,False,False", Icons())
        ' Before the run the rows are "1,2,2;2,4,4;3,3,2"; every reference to rate 2 becomes 1,
        ' giving "1,1,1;2,4,4;3,3,1".
        Assert.Equal("1,1,1;2,4,4;3,3,1", Rows(database, "select idArticolo, IdIvaVendita, IdIvaAcquisto from Articolo order by idArticolo"))
        Assert.Equal("39,1;40,1;41,3;42,1;43,1;44,1;181,1;200,2", Rows(database, "select * from OpzioneAzienda order by idOpzioneAzienda"))
        Assert.Equal("1,1,3,4,1,1,1,1,1,1,1,1,1,1,1,1,1,1,1,1,1", Rows(database, "select * from RegistratoreFiscale"))
    End Sub

    <Fact>
    Public Sub AvviaAnsweredNoLeavesTheDatabaseAlone()
        Dim database As String = MakeDatabase()
        Avvia(database, DialogResult.No)
        Assert.Single(Messages)
        Assert.Equal("1,2,2;2,4,4;3,3,2", Rows(database, "select idArticolo, IdIvaVendita, IdIvaAcquisto from Articolo order by idArticolo"))
        Assert.Equal("False,False,False,False", Icons())
    End Sub

    <Fact>
    Public Sub AvviaFailingPartWayCommitsNothing()
        ' Without rep20 the run fails part way, so unchanged Articolo rows show that nothing of it
        ' was committed.
        Dim database As String = MakeDatabase("ALTER TABLE RegistratoreFiscale DROP COLUMN rep20")
        Avvia(database, DialogResult.Yes)
        Assert.Contains("rep20", Messages.Last())
        Assert.Equal("False,False,True,True", Icons())
        Assert.Equal("1,2,2;2,4,4;3,3,2", Rows(database, "select idArticolo, IdIvaVendita, IdIvaAcquisto from Articolo order by idArticolo"))
        ' The failed run holds no lock: another connection can write at once.
        Execute(database, "update Articolo set IdIvaVendita = 4 where idArticolo = 1")
    End Sub

    <Fact>
    Public Sub LoadingADatabaseThatCannotBeOpenedShowsTheError()
        ' No NessunDatabase.db exists, so TdsServer answers the login with error 4060 and its
        ' message, which the form shows in a box.
        WriteConfig({User, "Sparita", "NessunDatabase", "1"})
        Open()
        Assert.Contains("Cannot open database ""NessunDatabase""", Messages.Single())
        Assert.Equal("", Rates("cmbFromIVA") & Rates("CmbToIva"))
    End Sub

End Class

Imports ObdaBex.Database
Imports LegalDocumentSign

Public Class TransactionManagerTests

    ''' <summary>
    ''' xUnit makes a new instance per test, so each test loads its own schema. The row counts
    ''' asserted below assume signer_group starts empty.
    ''' </summary>
    Private ReadOnly Db As DatabaseLayer = DatabaseFixture.LoadSchema()

    <Fact>
    Public Sub NewSelectSave_OnTheGroupForm()
        Dim key As String
        Using f As New frmGroup
            f.TM.Common = Db
            ' Command_New prepares an empty record before the form shows. The first Save inserts
            ' it.
            f.TM.Command(TransactionManager.CommandType.Command_New)
            f.Show()
            f.Naziv.Text = "Ugovor"
            f.Uvjet.Text = "spis LIKE 'P-%'"
            f.TM.Command(TransactionManager.CommandType.Command_Save)
            f.Naziv.Text = "Ugovori"
            ' The second Save runs inside Ui.Drive, so any message box fails the test. A return of
            ' 0 means the save went through.
            Ui.Drive(Sub() Assert.Equal(0, f.TM.Command(TransactionManager.CommandType.Command_Save)))
            ' After saving, PrimaryKeyValue holds the new row's guid, which the next form uses to
            ' reload it.
            key = f.TM.PrimaryKeyValue
        End Using
        Assert.True(Guid.TryParse(key, Nothing))

        Using f As New frmGroup
            f.TM.Common = Db
            f.TM.PrimaryKeyValue = key
            ' Select with a key fills the bound controls from that row, so Naziv shows the last
            ' saved name.
            f.TM.Command(TransactionManager.CommandType.Command_Select)
            f.Show()
            Assert.Equal("Ugovori", f.Naziv.Text)
            f.Naziv.Text = "Punomoći"
            f.TM.Command(TransactionManager.CommandType.Command_Save)
        End Using
        Dim row = Db.GetDataRow("signer_group", key, "guid")
        Assert.Equal("Punomoći", row("naziv"))
        Assert.Equal("spis LIKE 'P-%'", row("uvjet"))
        ' One row with the original uvjet shows that every later Save updated the record rather
        ' than inserting a new one.
        Assert.Equal(1, Db.GetRowCount("signer_group"))
    End Sub

    <Fact>
    Public Sub Select_NeedsAKeyToUpdateAndDeletesByKey()
        ' Two rows are inserted, reusing the @uvjet parameter for both.
        Db.ExecuteSQL("INSERT INTO signer_group (naziv, uvjet) VALUES (@a, @uvjet), (@b, @uvjet)", DatabaseFixture.Values("@a", "Ugovori", "@b", "Tužbe", "@uvjet", "spis LIKE 'P-%'"))
        Dim key = Db.GetSingleValue("SELECT guid FROM signer_group WHERE naziv = @a", DatabaseFixture.Values("@a", "Ugovori")).ToString()
        Using f As New frmGroup
            f.TM.Common = Db
            f.TM.PrimaryKeyValue = key
            f.TM.Command(TransactionManager.CommandType.Command_View)
            ' With an empty key, Select builds its query with no WHERE clause.
            f.TM.PrimaryKeyValue = ""
            f.TM.Command(TransactionManager.CommandType.Command_Select)
            Assert.DoesNotContain("WHERE", f.TM.DataQuery)

            ' With no key, Save refuses with a message mentioning WHERE and returns -1. Nothing
            ' named "Svi" is written.
            f.TM.PrimaryKeyValue = Nothing
            f.TM.Command(TransactionManager.CommandType.Command_Select)
            f.Show()
            f.Naziv.Text = "Svi"
            Dim result As Integer
            Ui.Drive(Sub() result = f.TM.Command(TransactionManager.CommandType.Command_Save), Ui.Answer(DialogResult.OK, Sub(text) Assert.Contains("WHERE", text)))
            Assert.Equal(-1, result)
            Assert.Equal(0, Db.GetRowCount("signer_group", "naziv = @a", DatabaseFixture.Values("@a", "Svi")))

            f.TM.PrimaryKeyValue = key
            f.TM.Command(TransactionManager.CommandType.Command_Select)
            ' The TM_Pre_Save handler deletes the loaded row in the dataset, so Save removes
            ' "Ugovori" by key and leaves only "Tužbe".
            AddHandler f.TM.TM_Pre_Save, Sub(sender, e) e.CompleteDataset.Tables(0).Rows(0).Delete()
            f.TM.Command(TransactionManager.CommandType.Command_Save)
        End Using
        Assert.Equal(0, Db.GetRowCount("signer_group", "naziv = @a", DatabaseFixture.Values("@a", "Ugovori")))
        Assert.Equal(1, Db.GetRowCount("signer_group"))

        Using f As New frmGroup
            f.TM.Common = Db
            f.TM.Command(TransactionManager.CommandType.Command_Copy)
            Dim changes As Boolean
            ' The handler adds a row so that HasChanges reports true. It then sets e.Cancel so the
            ' Save writes nothing.
            AddHandler f.TM.TM_Pre_Save, Sub(sender, e)
                                             e.CompleteDataset.Tables(0).Rows.Add(e.CompleteDataset.Tables(0).NewRow())
                                             changes = f.TM.HasChanges()
                                             e.Cancel = True
                                         End Sub
            f.TM.Command(TransactionManager.CommandType.Command_Save)
            Assert.True(changes)
        End Using
    End Sub

    <Fact>
    Public Sub PropertyDialog_WritesTheSettingsBackOnSpremi()
        Using f As New frmGroup
            ' The dialog edits TransactionManager settings for the Naziv control. It starts with
            ' column "naziv".
            Using dialog As New frmTransactionManagerProperty(f.TM, f.Naziv)
                dialog.Show()
                Assert.Equal("naziv", dialog.txtColumnName.Text)
                dialog.txtColumnName.Text = "opis"
                dialog.txtNullValue.Text = "-"
                dialog.txtUseInUpdate.Checked = False
                ' Clicking pb_spremi writes the changed column name, null value and update flag
                ' back to f.TM for Naziv, and closes the dialog with OK.
                dialog.pb_spremi.PerformClick()
                Assert.Equal(DialogResult.OK, dialog.DialogResult)
            End Using
            Assert.Equal("opis", f.TM.GettmColumnName(f.Naziv))
            Assert.Equal("-", f.TM.GettmNullValue(f.Naziv))
            Assert.False(f.TM.GettmUseInUpdate(f.Naziv))
        End Using
    End Sub

End Class

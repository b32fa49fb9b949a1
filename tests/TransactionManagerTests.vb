Imports ObdaBex.Database
Imports LegalDocumentSign

Public Class TransactionManagerTests

    Private ReadOnly Db As DatabaseLayer = DatabaseFixture.LoadSchema()

    <Fact>
    Public Sub NewSelectSave_OnTheGroupForm()
        Dim key As String
        Using f As New frmGroup
            f.TM.Common = Db
            f.TM.Command(TransactionManager.CommandType.Command_New)
            f.Show()
            f.Naziv.Text = "Ugovori"
            f.Uvjet.Text = "spis LIKE 'P-%'"
            f.TM.Command(TransactionManager.CommandType.Command_Save)
            key = f.TM.PrimaryKeyValue
        End Using
        Assert.True(Guid.TryParse(key, Nothing))

        Using f As New frmGroup
            f.TM.Common = Db
            f.TM.PrimaryKeyValue = key
            f.TM.Command(TransactionManager.CommandType.Command_Select)
            f.Show()
            Assert.Equal("Ugovori", f.Naziv.Text)
            f.Naziv.Text = "Punomoći"
            f.TM.Command(TransactionManager.CommandType.Command_Save)
        End Using
        Dim row = Db.GetDataRow("signer_group", key, "guid")
        Assert.Equal("Punomoći", row("naziv"))
        Assert.Equal("spis LIKE 'P-%'", row("uvjet"))
        Assert.Equal(1, Db.GetRowCount("signer_group"))
    End Sub

    <Fact>
    Public Sub PropertyDialog_WritesTheSettingsBackOnSpremi()
        Using f As New frmGroup
            Using dialog As New frmTransactionManagerProperty(f.TM, f.Naziv)
                dialog.Show()
                Assert.Equal("naziv", dialog.txtColumnName.Text)
                dialog.txtColumnName.Text = "opis"
                dialog.txtNullValue.Text = "-"
                dialog.txtUseInUpdate.Checked = False
                dialog.pb_spremi.PerformClick()
                Assert.Equal(DialogResult.OK, dialog.DialogResult)
            End Using
            Assert.Equal("opis", f.TM.GettmColumnName(f.Naziv))
            Assert.Equal("-", f.TM.GettmNullValue(f.Naziv))
            Assert.False(f.TM.GettmUseInUpdate(f.Naziv))
        End Using
    End Sub

End Class

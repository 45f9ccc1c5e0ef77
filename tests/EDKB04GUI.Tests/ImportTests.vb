''' <summary>
''' Runs the program's import end to end on the example XML replies. Each test passes a file, either
''' as it is or as a copy edited by Changed, to Gui.Import, checks the German log lines the import
''' writes, and then reads the rows back with Gui.Query through the connection string in Globals.
''' Most tests import the same record twice, to show that a second import updates the existing rows
''' instead of adding new ones. The tests run one at a time (set in Gui.vb) and share the one form,
''' its log box and the database; nothing is cleaned up, so each first-import check for "insert"
''' needs its partner number to be absent beforehand.
''' </summary>
Public Class ImportTests
    <Fact>
    Public Sub NaturalPersonIsInsertedThenUpdatedInPlace()
        ' The import reads a temporary copy whose nationality is DE instead of CH; the example
        ' file itself stays unchanged.
        Dim log As String = Import(Changed("partnerNat.xml", "<nationalitaet>CH</nationalitaet>", "<nationalitaet>DE</nationalitaet>"))
        ' On this first import each of the five tables must log an insert for 100001, while the
        ' main address already logs an update, as checked just below.
        For Each table As String In {"partner", "etparn", "EtPar0", "partner_Hauptadresse", "edoka_etbez0"}
            Assert.Contains("PartnerNat " & table & ": 100001 insert erfolgreich", log)
        Next
        Assert.Contains("Hauptadresse Hauptadresse : 100001 update erfolgreich", log)
        Assert.Contains("DB Abgleich ENDE", log)
        Dim partner As DataRow = Query("select * from partner where nrpar00 = 100001").Rows(0)
        Assert.False(CBool(partner("saldiert")))
        Assert.True(CBool(partner("CDVSA00")))
        Assert.Equal("Hans Muster, Zürich", partner("BKPAR00"))
        Dim etparn As DataRow = Query("select * from etparn where nrpar00 = 100001").Rows(0)
        Assert.Equal({1, 2, 1970}, {etparn("NRSEX00"), etparn("SAREC00"), etparn("DMGEBJJ")})
        Assert.Equal(New DateTime(1970, 3, 15), etparn("DMGEB00"))
        ' The log line names this table EtPar0, but the row is read from edoka_EtPar0.
        Dim etpar0 As DataRow = Query("select * from edoka_EtPar0 where nrpar00 = 100001").Rows(0)
        ' BKPARSQ holds the name as written and CDPARSQ holds it in upper case.
        Assert.Equal({"Hans Muster", "HANS MUSTER"}, {etpar0("BKPARSQ"), etpar0("CDPARSQ")})
        Assert.Equal({756, 276}, {etpar0("NRDOM00"), etpar0("NRNAT01")})
        Dim address As DataRow = Query("select * from partner_Hauptadresse where nrpar00 = 100001").Rows(0)
        Assert.Equal({1, 756, 2}, {address("NRTTV00"), address("NRLND00"), address("SAREC00")})

        ' This second import of the same partner changes only the surname. The partner must now
        ' log an update rather than an insert, and the main address must stay a single row that
        ' carries the new name.
        log = Import(Changed("partnerNat.xml", "<nachname>Muster</nachname>", "<nachname>Meier</nachname>"))
        Assert.Contains("PartnerNat partner: 100001 update erfolgreich", log)
        Assert.Contains("Hauptadresse Hauptadresse : 100001 update erfolgreich", log)
        Assert.Contains("DB Abgleich ENDE", log)
        Dim addresses As DataTable = Query("select * from partner_Hauptadresse where nrpar00 = 100001")
        Assert.Equal(1, addresses.Rows.Count)
        Assert.Equal("Meier", addresses.Rows(0)("BENNM01"))
        ' The edoka_etbez0 row from the first import must not be duplicated by the second one.
        Assert.Equal(1, Query("select * from edoka_etbez0 where NRPAR00 = 100001").Rows.Count)
    End Sub

    <Fact>
    Public Sub LegalPersonIsInsertedThenUpdatedWithItsOwnFields()
        Dim log As String = Import(Example("partnerJur.xml"))
        For Each table As String In {"partner", "Etparu", "EtPar0", "partner_Hauptadresse"}
            Assert.Contains("PartnerJur " & table & ": 200002 insert erfolgreich", log)
        Next
        Assert.Contains("DB Abgleich ENDE", log)
        Dim etparu As DataRow = Query("select * from Etparu where nrpar00 = 200002").Rows(0)
        Assert.Equal({1995, 2}, {etparu("DMGRDJJ"), etparu("SAREC00")})
        ' For a legal person the company name is expected in BENNMZ1 of the main address.
        Assert.Equal("Muster Holding AG", Query("select * from partner_Hauptadresse where nrpar00 = 200002").Rows(0)("BENNMZ1"))
        Assert.Equal(1, Query("select * from partner where nrpar00 = 200002").Rows.Count)
        Dim etpar0 As DataRow = Query("select * from edoka_EtPar0 where nrpar00 = 200002").Rows(0)
        Assert.Equal({"Muster Holding", "MUSTER HOLDING"}, {etpar0("BKPARSQ"), etpar0("CDPARSQ")})

        ' The search text includes the following partnerNummer tag, so only the status element
        ' just before it changes, not any other <status>1</status> in the file.
        log = Import(Changed("partnerJur.xml", "<status>1</status>" & vbLf & "      <partnerNummer>", "<status>9</status>" & vbLf & "      <partnerNummer>"))
        Assert.Contains("PartnerJur EtPar0: 200002 update erfolgreich", log)
        Assert.Contains("DB Abgleich ENDE", log)
        ' Status 9 in the file must come out as SAREC00 7 in edoka_EtPar0.
        Assert.Equal(7, Query("select * from edoka_EtPar0 where nrpar00 = 200002").Rows(0)("SAREC00"))
    End Sub

    <Fact>
    Public Sub PartnerWithoutStatusIsStillInserted()
        ' Changed is applied twice: first the partner number becomes 100005 (200005 further down),
        ' a number no other test uses, and then that status element is emptied.
        Dim status As String = "<status>1</status>" & vbLf & "      <partnerNummer>"
        Dim noStatus As String = "<status></status>" & vbLf & "      <partnerNummer>"
        Dim log As String = Import(Changed(Changed("partnerNat.xml", "100001", "100005"), status, noStatus))
        ' Unlike the first natural-person test, no partner_Hauptadresse insert is checked here.
        For Each table As String In {"partner", "etparn", "EtPar0", "edoka_etbez0"}
            Assert.Contains("PartnerNat " & table & ": 100005 insert erfolgreich", log)
        Next
        Assert.Contains("DB Abgleich ENDE", log)
        log = Import(Changed(Changed("partnerJur.xml", "200002", "200005"), status, noStatus))
        For Each table As String In {"partner", "Etparu", "EtPar0"}
            Assert.Contains("PartnerJur " & table & ": 200005 insert erfolgreich", log)
        Next
        Assert.Contains("DB Abgleich ENDE", log)
    End Sub

    <Fact>
    Public Sub VvGetsTheNextKeyAndIsFoundAgainByExterneNr()
        ' The count is taken first because the shared database may already hold vv rows from
        ' earlier imports.
        Dim before As Integer = Query("select * from vv").Rows.Count
        Dim log As String = Import(Example("vv.xml"))
        Assert.Contains("vv vv: 1234-567890.01 insert erfolgreich", log)
        Dim rows As DataTable = Query("select * from vv order by NRVVG00")
        Assert.Equal(before + 1, rows.Rows.Count)
        Dim vv As DataRow = rows.Rows(rows.Rows.Count - 1)
        Assert.Equal({"CH93007620116238", "Privatkonto Hans Muster"}, {vv("NEVVG00"), vv("TXRBK00")})
        ' The new key must be the largest earlier NRVVG00 plus one; with old keys 5 and 7 it must
        ' be 8. The check applies only when rows existed before.
        If before > 0 Then Assert.Equal(CInt(rows.Rows(before - 1)("NRVVG00")) + 1, vv("NRVVG00"))

        ' A second import with product 130 must match the existing row instead of inserting: the
        ' count stays at before + 1, and the row found by NEVVG00 now has NRPRD00 130.
        log = Import(Changed("vv.xml", "<produkt>120</produkt>", "<produkt>130</produkt>"))
        Assert.Contains("vv vv: 1234-567890.01 update erfolgreich", log)
        Assert.Equal(before + 1, Query("select * from vv").Rows.Count)
        Assert.Equal(130, Query("select * from vv where NEVVG00 = 'CH93007620116238'").Rows(0)("NRPRD00"))
    End Sub

    <Fact>
    Public Sub MainAddressWithoutObjektRefNrEndsInError()
        ' The objektRefNr element is removed entirely, so the import must log the reference error
        ' and end with ERROR instead of ENDE.
        Dim log As String = Import(Changed("partnerNat.xml", "<objektRefNr>100001</objektRefNr>", ""))
        Assert.Contains("Referenz zu Partner nicht gefunden", log)
        Assert.Contains("DB Abgleich ERROR", log)
    End Sub
End Class

''' <summary>
''' Synchronises one set of partner data held in _rs into the edoka SQL Server database, one table
''' at a time: it reads the existing row for the key, then either adds a new row or changes fields
''' on the row it found. Init must run first, because every public function reads the module-level
''' _rs. partnerNat, partnerJur, partnerHauptadresse and VV each use their own sub-object of
''' _rs._ResultContent, and each returns True only when every table step it ran succeeded. Each
''' table step is its own Fill, modify, SqlCommandBuilder and Update sequence inside a separate Try,
''' so a failing table is logged through Form1.Log and flagged while the following tables are still
''' written. The private hlp_ functions supply derived values: a dispatch flag from ams_versandart,
''' a copy count from ams_exemplare, and new keys computed as the current maximum plus one.
''' </summary>
Module DBHandling
    ''' <summary>
    ''' Shared input for all public functions. Only Init sets it, and the others read partner,
    ''' address and vv values from its _ResultContent.
    ''' </summary>
    Private _rs As Stammdaten

    ''' <summary>
    ''' Keeps the passed Stammdaten for later calls and creates a DB_Connection. The result is True
    ''' unless the DB_Connection constructor throws, in which case the exception reaches the caller.
    ''' </summary>
    Public Function Init(ByRef rs As Stammdaten) As Boolean
        Dim ec As DB_Connection
        Init = True
        ' Has to happen before partnerNat, partnerJur, partnerHauptadresse or VV are called,
        ' because they read their input only from this field.
        _rs = rs
        ec = New DB_Connection
    End Function

    ''' <summary>
    ''' Datensatz der Tabelle Partner, etparn und edoka_EtPa0 eintragen oder updaten
    ''' </summary>
    Public Function partnerNat() As Boolean
        ' Writes a natural person to seven tables in a fixed order: partner, etparn, edoka_EtPar0,
        ' partner_Hauptadresse, edoka_etbez0, etmia0, edoka_etvip0. Every step looks up rows by
        ' _partnerNat._partnerNummer. A step that throws only clears partnerNatOk, so earlier
        ' tables keep their committed changes and later ones still run. For example, if only
        ' etparn fails, six tables are written and the function returns False.
        Dim daten As DataSet
        Dim daten_etparn As DataSet
        Dim daten_EtPar0 As DataSet
        Dim daten_HAUPTADRESSE As DataSet
        Dim daten_edoka_etbez0 As DataSet
        Dim daten_etmia0 As DataSet
        Dim daten_etvip0 As DataSet
        Dim onr As System.Data.SqlClient.SqlDataAdapter
        Dim onr_etparn As System.Data.SqlClient.SqlDataAdapter
        Dim onr_EtPar0 As System.Data.SqlClient.SqlDataAdapter
        Dim onr_HAUPTADRESSE As System.Data.SqlClient.SqlDataAdapter
        Dim onr_edoka_etbez0 As System.Data.SqlClient.SqlDataAdapter
        Dim onr_etmia0 As System.Data.SqlClient.SqlDataAdapter
        Dim onr_etvip0 As System.Data.SqlClient.SqlDataAdapter
        Dim rowo As DataRow
        ' Starts True and only a Catch ever clears it, so the result is the logical AND of all
        ' table steps.
        Dim partnerNatOk As Boolean = True
        ' Every section reuses this to build its log line and overwrites it before logging.
        Dim updateText As String = ""

        ' partner
        daten = New DataSet
        ' The SELECT * is also the template from which SqlCommandBuilder later derives the INSERT
        ' and UPDATE commands. The result must therefore expose a primary key or unique column, or
        ' the update branch cannot be generated.
        onr = New System.Data.SqlClient.SqlDataAdapter("select * from partner where nrpar00 = @nrpar00", sConnectionString_edoka)
        onr.SelectCommand.Parameters.AddWithValue("@nrpar00", _rs._ResultContent._partnerNat._partnerNummer)
        onr.SelectCommand.CommandTimeout = SqlTimeOut

        Try
            ' Fill opens and closes its own connection from the connection string. Because the
            ' DataSet is new, the filled table is always Tables(0).
            onr.Fill(daten, "partner")
            ' Den Index am Datensatz definieren
            If daten.Tables(0).Rows.Count < 1 Then
                ' No row exists for this partner number, so a new one is built. Columns not
                ' assigned below stay DBNull in the new row.
                rowo = daten.Tables(0).NewRow()
                '-- PFLICHT
                rowo("nrpar00") = _rs._ResultContent._partnerNat._partnerNummer
                ' An empty _ablaufDatum leaves validto DBNull instead of storing an empty text.
                If _rs._ResultContent._partnerNat._ablaufDatum <> "" Then rowo("validto") = _rs._ResultContent._partnerNat._ablaufDatum
                ' On insert, SAVRS00 and CDVIG00 take the derived __ values whether or not
                ' _versandInstruktion was supplied; the update branch makes both depend on it.
                rowo("SAVRS00") = _rs._ResultContent._partnerNat.__SAVRS00
                rowo("CDVIG00") = _rs._ResultContent._partnerNat.__CDVIG00
                ' CBool on a string accepts "True", "False" or a number. As in the update branch,
                ' an empty _status leaves saldiert unset.
                If _rs._ResultContent._partnerNat._status <> "" Then rowo("saldiert") = CBool(_rs._ResultContent._partnerNat._status)
                ' Funktion zur Beschaffung der CDVSA00 aus der AMS_versandart
                rowo("cdvsa00") = hlp_Versandart(_rs._ResultContent._partnerNat._partnerNummer)

                ' Rows.Add marks the row as Added, which is what makes onr.Update send an INSERT
                ' for it.
                daten.Tables.Item(0).Rows.Add(rowo)
                updateText = " insert"
            Else
                ' Update branch: only Rows(0) is changed, and each column is overwritten only when
                ' its source is non-empty, so an empty incoming field never erases a stored value.
                ' For example, _ablaufDatum "" with _status "True" leaves validto unchanged and
                ' sets saldiert to True.
                If _rs._ResultContent._partnerNat._ablaufDatum <> "" Then daten.Tables(0).Rows(0).Item("validto") = _rs._ResultContent._partnerNat._ablaufDatum
                ' Both dispatch columns are refreshed only when _versandInstruktion is non-empty.
                ' The values written are the derived __SAVRS00 and __CDVIG00, not
                ' _versandInstruktion itself.
                If _rs._ResultContent._partnerNat._versandInstruktion <> "" Then daten.Tables(0).Rows(0).Item("SAVRS00") = _rs._ResultContent._partnerNat.__SAVRS00
                If _rs._ResultContent._partnerNat._versandInstruktion <> "" Then daten.Tables(0).Rows(0).Item("CDVIG00") = _rs._ResultContent._partnerNat.__CDVIG00
                ' CBool throws on text that is neither a boolean word nor a number. That lands in
                ' the Catch and marks the whole partner step as failed, with nothing written to
                ' this table.
                If _rs._ResultContent._partnerNat._status <> "" Then daten.Tables(0).Rows(0).Item("saldiert") = CBool(_rs._ResultContent._partnerNat._status)
                updateText = " update"
            End If
            ' Creating the builder is enough: it registers with onr and supplies the INSERT,
            ' UPDATE and DELETE commands when Update runs. It must therefore exist before the
            ' Update call.
            Dim onrb As New System.Data.SqlClient.SqlCommandBuilder(onr)
            ' Update sends only rows whose RowState changed: one INSERT for a new row, one UPDATE
            ' for a modified row, or nothing if no column was assigned.
            onr.Update(daten, "partner")
            onr.Dispose()
            daten.Clear()
            Form1.Log("PartnerNat partner: " & _rs._ResultContent._partnerNat._partnerNummer & updateText & " erfolgreich")
        Catch ex As Exception
            ' Any exception ends this step here, whether from Fill, CBool, an unknown column name
            ' or the Update. The message is logged and the next table is still processed.
            Form1.Log("DBHandling.partnerNat, Tabelle partner: " & ex.Message)
            partnerNatOk = False
        End Try

        ' etparn
        daten_etparn = New DataSet
        ' Same lookup-then-insert-or-patch pattern as partner, this time for the personal details
        ' in etparn.
        onr_etparn = New System.Data.SqlClient.SqlDataAdapter("select * from etparn where nrpar00 = @nrpar00", sConnectionString_edoka)
        onr_etparn.SelectCommand.Parameters.AddWithValue("@nrpar00", _rs._ResultContent._partnerNat._partnerNummer)
        onr_etparn.SelectCommand.CommandTimeout = SqlTimeOut

        Try
            onr_etparn.Fill(daten_etparn, "etparn")
            ' Den Index am Datensatz definieren
            If daten_etparn.Tables(0).Rows.Count < 1 Then
                ' Every listed column gets a value on insert, the optional ones with fixed
                ' constants such as 9999 for NRVRN00 and 99 for NRERW00. These constants apply
                ' only to new rows; the update branch never touches them.
                rowo = daten_etparn.Tables(0).NewRow()
                '-- PFLICHT
                rowo("nrpar00") = _rs._ResultContent._partnerNat._partnerNummer
                If _rs._ResultContent._partnerNat._ablaufDatum <> "" Then rowo("validto") = _rs._ResultContent._partnerNat._ablaufDatum
                ' On insert, BEBERAL and NRSEX00 are copied even when empty, whereas the update
                ' branch skips empty values for both.
                rowo("BEBERAL") = _rs._ResultContent._partnerNat._beruf
                ' The birth date is skipped when it is empty or the all-zero placeholder
                ' 00.00.0000. VB And does not short-circuit, so both tests always run, which only
                ' costs two string comparisons here.
                If _rs._ResultContent._partnerNat.__DMGEB00 <> "" And _rs._ResultContent._partnerNat.__DMGEB00 <> "00.00.0000" Then rowo("DMGEB00") = _rs._ResultContent._partnerNat.__DMGEB00
                rowo("NRSEX00") = _rs._ResultContent._partnerNat._sex
                If _rs._ResultContent._partnerNat.__SAREC00 <> "" Then rowo("SAREC00") = _rs._ResultContent._partnerNat.__SAREC00
                '-- OPTIONAL
                rowo("NRABE00") = 0
                rowo("NRVRN00") = 9999
                ' DMGEBJJ takes the derived __DMGEBJJ unconditionally, even when DMGEB00 was
                ' skipped above.
                rowo("DMGEBJJ") = _rs._ResultContent._partnerNat.__DMGEBJJ
                rowo("DMTODJJ") = 0
                rowo("BEGEB00") = ""
                rowo("BEBGO00") = ""
                rowo("NRZVS00") = 0
                rowo("NRGST00") = 0
                rowo("NRABD00") = 0
                rowo("NRBER01") = 0
                rowo("NRBER02") = 0
                rowo("NRERW00") = 99
                rowo("CDAHV00") = ""
                rowo("NRBVG00") = 0
                rowo("CDIPA00") = ""
                '== WICHTIG ===
                rowo("CDMUTER") = Globals.CDMUTER
                rowo("TSMUT00") = CStr(Now)
                rowo("DMERF00") = CStr(Now)

                daten_etparn.Tables.Item(0).Rows.Add(rowo)
                updateText = " insert"
            Else
                ' On an existing etparn row only validto, BEBERAL, DMGEB00, NRSEX00 and SAREC00
                ' can change. The defaults, DMGEBJJ and the audit columns keep the values from the
                ' first insert.
                If _rs._ResultContent._partnerNat._ablaufDatum <> "" Then daten_etparn.Tables(0).Rows(0).Item("validto") = _rs._ResultContent._partnerNat._ablaufDatum
                If _rs._ResultContent._partnerNat._beruf <> "" Then daten_etparn.Tables(0).Rows(0).Item("BEBERAL") = _rs._ResultContent._partnerNat._beruf
                If _rs._ResultContent._partnerNat.__DMGEB00 <> "" And _rs._ResultContent._partnerNat.__DMGEB00 <> "00.00.0000" Then daten_etparn.Tables(0).Rows(0).Item("DMGEB00") = _rs._ResultContent._partnerNat.__DMGEB00
                If _rs._ResultContent._partnerNat._sex <> "" Then daten_etparn.Tables(0).Rows(0).Item("NRSEX00") = _rs._ResultContent._partnerNat._sex
                If _rs._ResultContent._partnerNat.__SAREC00 <> "" Then daten_etparn.Tables(0).Rows(0).Item("SAREC00") = _rs._ResultContent._partnerNat.__SAREC00
                updateText = " update"
            End If
            ' Each step gets its own builder, because the generated commands come from that
            ' adapter's own select.
            Dim onrb As New System.Data.SqlClient.SqlCommandBuilder(onr_etparn)
            onr_etparn.Update(daten_etparn, "etparn")
            onr_etparn.Dispose()
            daten_etparn.Clear()
            Form1.Log("PartnerNat etparn: " & _rs._ResultContent._partnerNat._partnerNummer & updateText & " erfolgreich")
        Catch ex As Exception
            Form1.Log("DBHandling.partnerNat, Tabelle etparn: " & ex.Message)
            partnerNatOk = False
        End Try

        ' edoka_EtPa0
        daten_EtPar0 = New DataSet
        ' Same pattern for edoka_EtPar0, which holds the adviser, domicile, nationality, handling
        ' form and language codes plus the short name.
        onr_EtPar0 = New System.Data.SqlClient.SqlDataAdapter("select * from edoka_EtPar0 where nrpar00 = @nrpar00", sConnectionString_edoka)
        onr_EtPar0.SelectCommand.Parameters.AddWithValue("@nrpar00", _rs._ResultContent._partnerNat._partnerNummer)
        onr_EtPar0.SelectCommand.CommandTimeout = SqlTimeOut

        Try
            onr_EtPar0.Fill(daten_EtPar0, "edoka_EtPar0")
            ' Den Index am Datensatz definieren
            If daten_EtPar0.Tables(0).Rows.Count < 1 Then
                rowo = daten_EtPar0.Tables(0).NewRow()
                '-- PFLICHT
                rowo("nrpar00") = _rs._ResultContent._partnerNat._partnerNummer
                ' On insert these five codes are written even when empty; on update each is
                ' written only when non-empty.
                rowo("NRBEU01") = _rs._ResultContent._partnerNat._betreuerId
                rowo("NRDOM00") = _rs._ResultContent._partnerNat._domizilCode
                rowo("NRNAT01") = _rs._ResultContent._partnerNat.__NRNAT01
                rowo("CDPAW00") = _rs._ResultContent._partnerNat._partnerAbwicklungsformCode
                rowo("NRSPA00") = _rs._ResultContent._partnerNat._sprache
                If _rs._ResultContent._partnerNat.__SAREC00 <> "" Then rowo("SAREC00") = _rs._ResultContent._partnerNat.__SAREC00
                '-- OPTIONAL
                rowo("BKPAR00") = ""
                rowo("NRVRN00") = 9999
                rowo("DMPAREO") = CStr(Now)
                rowo("NRERF00") = 1
                rowo("NRAFG00") = 0
                rowo("NRRST00") = 1
                rowo("NRGSR00") = 1
                rowo("NRBON00") = 0
                rowo("NRBBG00") = 0
                rowo("CDDOMKT") = ""
                rowo("NRDOMRI") = 0
                rowo("NRDOMGE") = 0
                rowo("NRNAT02") = 0
                rowo("SAWBG00") = ""
                rowo("NRBEE00") = 0
                rowo("SAINT00") = ""
                ' Prefixing "" turns a Nothing _kurzname into an empty string instead of an error.
                ' BKPARSQ and CDPARSQ are set only on insert, so partnerNat never carries a later
                ' change of _kurzname into this table.
                rowo("BKPARSQ") = "" & _rs._ResultContent._partnerNat._kurzname ' <- unicode notation
                rowo("CDPARSQ") = "" & UCase(_rs._ResultContent._partnerNat._kurzname) ' UCase damit INTRANET-Anfrage nach ID funktioniert
                '== WICHTIG ===
                rowo("CDMUTER") = Globals.CDMUTER
                rowo("TSMUT00") = CStr(Now)
                rowo("DMERF00") = CStr(Now)
                rowo("SAKTRNA") = 5

                daten_EtPar0.Tables.Item(0).Rows.Add(rowo)
                updateText = " insert"
            Else
                If _rs._ResultContent._partnerNat._betreuerId <> "" Then daten_EtPar0.Tables(0).Rows(0).Item("NRBEU01") = _rs._ResultContent._partnerNat._betreuerId
                If _rs._ResultContent._partnerNat._domizilCode <> "" Then daten_EtPar0.Tables(0).Rows(0).Item("NRDOM00") = _rs._ResultContent._partnerNat._domizilCode
                ' The nationality column is guarded by _nationalitaet but receives the derived
                ' __NRNAT01. partnerJur guards the same column with __NRNAT01 directly.
                If _rs._ResultContent._partnerNat._nationalitaet <> "" Then daten_EtPar0.Tables(0).Rows(0).Item("NRNAT01") = _rs._ResultContent._partnerNat.__NRNAT01
                If _rs._ResultContent._partnerNat._partnerAbwicklungsformCode <> "" Then daten_EtPar0.Tables(0).Rows(0).Item("CDPAW00") = _rs._ResultContent._partnerNat._partnerAbwicklungsformCode
                If _rs._ResultContent._partnerNat._sprache <> "" Then daten_EtPar0.Tables(0).Rows(0).Item("NRSPA00") = _rs._ResultContent._partnerNat._sprache
                If _rs._ResultContent._partnerNat.__SAREC00 <> "" Then daten_EtPar0.Tables(0).Rows(0).Item("SAREC00") = _rs._ResultContent._partnerNat.__SAREC00
                updateText = " update"
            End If
            Dim onrb As New System.Data.SqlClient.SqlCommandBuilder(onr_EtPar0)
            onr_EtPar0.Update(daten_EtPar0, "edoka_EtPar0")
            onr_EtPar0.Dispose()
            daten_EtPar0.Clear()
            Form1.Log("PartnerNat EtPar0: " & _rs._ResultContent._partnerNat._partnerNummer & updateText & " erfolgreich")
        Catch ex As Exception
            Form1.Log("DBHandling.partnerNat, Tabelle EtPar0: " & ex.Message)
            partnerNatOk = False
        End Try

        ' Hauptadresse
        daten_HAUPTADRESSE = New DataSet
        ' Here partner_Hauptadresse gets only the names, the dispatch code and the handling form;
        ' partnerHauptadresse writes the full address.
        onr_HAUPTADRESSE = New System.Data.SqlClient.SqlDataAdapter("select * from partner_Hauptadresse where nrpar00 = @nrpar00", sConnectionString_edoka)
        onr_HAUPTADRESSE.SelectCommand.Parameters.AddWithValue("@nrpar00", _rs._ResultContent._partnerNat._partnerNummer)
        onr_HAUPTADRESSE.SelectCommand.CommandTimeout = SqlTimeOut
        Try
            onr_HAUPTADRESSE.Fill(daten_HAUPTADRESSE, "partner_Hauptadresse")
            ' Den Index am Datensatz definieren
            If daten_HAUPTADRESSE.Tables(0).Rows.Count < 1 Then
                rowo = daten_HAUPTADRESSE.Tables(0).NewRow()
                rowo("nrpar00") = _rs._ResultContent._partnerNat._partnerNummer
                ' On insert, _name and _vorname are copied even when empty; the update branch
                ' below keeps the stored names when the incoming ones are empty.
                rowo("BENNMZ1") = _rs._ResultContent._partnerNat._name
                rowo("BEVNM01") = _rs._ResultContent._partnerNat._vorname
                rowo("SAVRS00") = _rs._ResultContent._partnerNat.__SAVRS00
                rowo("CDPAW00") = _rs._ResultContent._partnerNat._partnerAbwicklungsformCode

                daten_HAUPTADRESSE.Tables.Item(0).Rows.Add(rowo)
                updateText = " insert"
            Else
                If _rs._ResultContent._partnerNat._name <> "" Then daten_HAUPTADRESSE.Tables(0).Rows(0).Item("BENNMZ1") = _rs._ResultContent._partnerNat._name
                If _rs._ResultContent._partnerNat._vorname <> "" Then daten_HAUPTADRESSE.Tables(0).Rows(0).Item("BEVNM01") = _rs._ResultContent._partnerNat._vorname
                If _rs._ResultContent._partnerNat.__SAVRS00 <> "" Then daten_HAUPTADRESSE.Tables(0).Rows(0).Item("SAVRS00") = _rs._ResultContent._partnerNat.__SAVRS00
                If _rs._ResultContent._partnerNat._partnerAbwicklungsformCode <> "" Then daten_HAUPTADRESSE.Tables(0).Rows(0).Item("CDPAW00") = _rs._ResultContent._partnerNat._partnerAbwicklungsformCode
                updateText = " update"
            End If
            Dim onrb As New System.Data.SqlClient.SqlCommandBuilder(onr_HAUPTADRESSE)
            onr_HAUPTADRESSE.Update(daten_HAUPTADRESSE, "partner_Hauptadresse")
            onr_HAUPTADRESSE.Dispose()
            daten_HAUPTADRESSE.Clear()
            Form1.Log("PartnerNat partner_Hauptadresse: " & _rs._ResultContent._partnerNat._partnerNummer & updateText & " erfolgreich")
        Catch ex As Exception
            Form1.Log("DBHandling.partnerNat, Tabelle partner_Hauptadresse: " & ex.Message)
            partnerNatOk = False
        End Try

        ' edoka_etbez0
        daten_edoka_etbez0 = New DataSet
        ' edoka_etbez0 links the partner to an adviser. A new row's own key comes from
        ' hlp_GetNewKey_etbez0, not from the partner number.
        onr_edoka_etbez0 = New System.Data.SqlClient.SqlDataAdapter("select * from edoka_etbez0 where nrpar00 = @nrpar00", sConnectionString_edoka)
        onr_edoka_etbez0.SelectCommand.Parameters.AddWithValue("@nrpar00", _rs._ResultContent._partnerNat._partnerNummer)
        onr_edoka_etbez0.SelectCommand.CommandTimeout = SqlTimeOut

        Try
            onr_edoka_etbez0.Fill(daten_edoka_etbez0, "edoka_etbez0")
            ' Den Index am Datensatz definieren
            If daten_edoka_etbez0.Tables(0).Rows.Count < 1 Then
                rowo = daten_edoka_etbez0.Tables(0).NewRow()
                ' hlp_GetNewKey_etbez0 returns the highest NRBEZ00 plus one, for example 1041 when
                ' the top key is 1040. It returns 0 when the table is empty or the query fails.
                rowo("NRBEZ00") = hlp_GetNewKey_etbez0()
                rowo("NRBEU01") = _rs._ResultContent._partnerNat._betreuerId
                rowo("NRVRN00") = 9999
                rowo("NRBEO00") = 200
                rowo("NRPAR00") = _rs._ResultContent._partnerNat._partnerNummer
                '== WICHTIG ===
                rowo("CDMUTER") = Globals.CDMUTER
                rowo("TSMUT00") = CStr(Now)
                rowo("DMERF00") = CStr(Now)
                If _rs._ResultContent._partnerNat.__SAREC00 <> "" Then rowo("SAREC00") = _rs._ResultContent._partnerNat.__SAREC00

                daten_edoka_etbez0.Tables.Item(0).Rows.Add(rowo)
                updateText = " insert"
            Else
                ' On an existing link only the adviser NRBEU01 can change; SAREC00 and the audit
                ' columns stay as first inserted.
                If _rs._ResultContent._partnerNat._betreuerId <> "" Then daten_edoka_etbez0.Tables(0).Rows(0).Item("NRBEU01") = _rs._ResultContent._partnerNat._betreuerId
                updateText = " update"
            End If
            Dim onrb As New System.Data.SqlClient.SqlCommandBuilder(onr_edoka_etbez0)
            onr_edoka_etbez0.Update(daten_edoka_etbez0, "edoka_etbez0")
            onr_edoka_etbez0.Dispose()
            daten_edoka_etbez0.Clear()
            Form1.Log("PartnerNat edoka_etbez0: " & _rs._ResultContent._partnerNat._partnerNummer & updateText & " erfolgreich")
        Catch ex As Exception
            Form1.Log("DBHandling.partnerNat, Tabelle edoka_etbez0: " & ex.Message)
            partnerNatOk = False
        End Try

        ' etmia
        daten_etmia0 = New DataSet
        ' etmia0 depends only on whether _AngestelltenArt is filled: non-empty makes sure one row
        ' exists for the partner, and empty removes every row for the partner. The value itself is
        ' never stored; only the presence of a row records it.
        If _rs._ResultContent._partnerNat._AngestelltenArt <> "" Then
            onr_etmia0 = New System.Data.SqlClient.SqlDataAdapter("select * from etmia0 where nrpar00 = @nrpar00", sConnectionString_edoka)
            onr_etmia0.SelectCommand.Parameters.AddWithValue("@nrpar00", _rs._ResultContent._partnerNat._partnerNummer)
            onr_etmia0.SelectCommand.CommandTimeout = SqlTimeOut
            Try
                onr_etmia0.Fill(daten_etmia0, "etmia0")
                ' Den Index am Datensatz definieren
                If daten_etmia0.Tables(0).Rows.Count < 1 Then
                    ' Only NRPAR00 is set, so the other columns of the new row are DBNull. Update
                    ' and Dispose sit inside this branch because nothing is written when a row
                    ' already exists.
                    rowo = daten_etmia0.Tables(0).NewRow()
                    rowo("NRPAR00") = _rs._ResultContent._partnerNat._partnerNummer

                    daten_etmia0.Tables.Item(0).Rows.Add(rowo)
                    Dim onrb As New System.Data.SqlClient.SqlCommandBuilder(onr_etmia0)
                    onr_etmia0.Update(daten_etmia0, "etmia0")
                    onr_etmia0.Dispose()
                    daten_etmia0.Clear()
                    updateText = " insert"
                Else
                    ' A row already exists, so nothing changes; the log text records only that the
                    ' row was checked.
                    updateText = " Überprüfung"
                End If
            Catch ex As Exception
                Form1.Log("DBHandling.partnerNat, Tabelle etmia0: " & ex.Message)
                partnerNatOk = False
            End Try
        Else
            ' Wenn Feld NRMAN12 leer, dann lösche vorhandene etmia am Partner 
            Dim SqlConnect = New System.Data.SqlClient.SqlConnection
            ' The connection is created before the Try so that the Catch can dispose it. The
            ' DELETE may remove several rows, or none if the partner has no etmia0 entry, and both
            ' count as success.
            Try
                Dim SqlComm As New System.Data.SqlClient.SqlCommand
                SqlComm.CommandText = "DELETE FROM etmia0 WHERE nrpar00 = @nrpar00"
                SqlComm.Parameters.AddWithValue("@nrpar00", _rs._ResultContent._partnerNat._partnerNummer)
                SqlComm.CommandTimeout = SqlTimeOut
                SqlConnect.ConnectionString = sConnectionString_edoka
                ' The connection has to be opened explicitly because ExecuteNonQuery, unlike Fill,
                ' does not open it itself.
                SqlConnect.Open()
                SqlComm.Connection = SqlConnect
                SqlComm.ExecuteNonQuery()
                SqlConnect.Close()
                SqlComm.Dispose()
                SqlConnect.Dispose()
                updateText = " delete"
            Catch ex As Exception
                SqlConnect.Dispose()
                Form1.Log("DBHandling.partnerNat, Tabelle etmia0: " & ex.Message)
                partnerNatOk = False
            End Try
        End If
        ' Runs after either branch and logs the updateText that branch set: insert, Überprüfung or
        ' delete.
        Form1.Log("PartnerNat etmia0: " & _rs._ResultContent._partnerNat._partnerNummer & updateText & " erfolgreich")

        ' edoka_etvip0
        daten_etvip0 = New DataSet
        ' edoka_etvip0_data: a non-empty _vip makes sure a row exists and stores _vip in SAREC00.
        ' An empty _vip sets SAREC00 to 7 on every row for the partner, which the log line calls
        ' inactive, instead of deleting rows as the etmia0 step does.
        If _rs._ResultContent._partnerNat._vip <> "" Then
            onr_etvip0 = New System.Data.SqlClient.SqlDataAdapter("select * from edoka_etvip0_data where nrpar00 = @nrpar00", sConnectionString_edoka)
            onr_etvip0.SelectCommand.Parameters.AddWithValue("@nrpar00", _rs._ResultContent._partnerNat._partnerNummer)
            onr_etvip0.SelectCommand.CommandTimeout = SqlTimeOut
            Try
                onr_etvip0.Fill(daten_etvip0, "edoka_etvip0_data")
                ' Den Index am Datensatz definieren
                If daten_etvip0.Tables(0).Rows.Count < 1 Then
                    rowo = daten_etvip0.Tables(0).NewRow()
                    rowo("NRPAR00") = _rs._ResultContent._partnerNat._partnerNummer
                    rowo("NRVRN00") = 9999
                    rowo("NRVIP00") = 1
                    '== WICHTIG ===
                    rowo("CDMUTER") = Globals.CDMUTER
                    rowo("TSMUT00") = CStr(Now)
                    rowo("DMERF00") = CStr(Now)
                    rowo("SAREC00") = _rs._ResultContent._partnerNat._vip

                    daten_etvip0.Tables.Item(0).Rows.Add(rowo)
                    Dim onrb As New System.Data.SqlClient.SqlCommandBuilder(onr_etvip0)
                    onr_etvip0.Update(daten_etvip0, "edoka_etvip0_data")
                    onr_etvip0.Dispose()
                    daten_etvip0.Clear()
                    updateText = " insert"
                Else
                    ' The existing row is left as it is, including SAREC00, even if _vip now holds
                    ' a different value. A row set to 7 earlier is therefore not changed back by
                    ' this branch.
                    updateText = " Überprüfung"
                End If
            Catch ex As Exception
                Form1.Log("DBHandling.partnerNat, Tabelle edoka_etvip0_data: " & ex.Message)
                partnerNatOk = False
            End Try
        Else
            Dim SqlConnect = New System.Data.SqlClient.SqlConnection
            Try
                Dim SqlComm As New System.Data.SqlClient.SqlCommand
                ' Using UPDATE keeps the row with SAREC00 = 7. When no row matches, nothing
                ' changes and the step still counts as success.
                SqlComm.CommandText = "UPDATE edoka_etvip0_data SET SAREC00 = 7 WHERE nrpar00 = @nrpar00"
                SqlComm.Parameters.AddWithValue("@nrpar00", _rs._ResultContent._partnerNat._partnerNummer)
                SqlComm.CommandTimeout = SqlTimeOut
                SqlConnect.ConnectionString = sConnectionString_edoka
                SqlConnect.Open()
                SqlComm.Connection = SqlConnect
                SqlComm.ExecuteNonQuery()
                SqlConnect.Close()
                SqlComm.Dispose()
                SqlConnect.Dispose()
                updateText = " inaktiv SAREC00=7"
            Catch ex As Exception
                SqlConnect.Dispose()
                Form1.Log("DBHandling.partnerNat, Tabelle edoka_etvip0_data: " & ex.Message)
                partnerNatOk = False
            End Try
        End If
        Form1.Log("PartnerNat edoka_etvip0: " & _rs._ResultContent._partnerNat._partnerNummer & updateText & " erfolgreich")
        ' True only if none of the Catch blocks above ran.
        Return partnerNatOk
    End Function

    ''' <summary>
    ''' Datensatz der Tabelle Partner, Eparu und edoka_EtPar0 eintragen oder updaten
    ''' </summary>
    Public Function partnerJur() As Boolean
        ' Writes a legal entity to four tables in order: partner, Etparu, edoka_EtPar0,
        ' partner_Hauptadresse. It uses the same insert-or-patch pattern and independent failure
        ' handling as partnerNat, but has no adviser-link, etmia0 or VIP steps.
        Dim daten As DataSet
        Dim daten_eparu As DataSet
        Dim daten_EtPar0 As DataSet
        Dim daten_HAUPTADRESSE As DataSet
        Dim onr As System.Data.SqlClient.SqlDataAdapter
        Dim onr_eparu As System.Data.SqlClient.SqlDataAdapter
        Dim onr_EtPar0 As System.Data.SqlClient.SqlDataAdapter
        Dim onr_HAUPTADRESSE As System.Data.SqlClient.SqlDataAdapter
        Dim rowo As DataRow
        Dim partnerJurOk As Boolean = True
        Dim updateText As String = ""

        daten = New DataSet
        onr = New System.Data.SqlClient.SqlDataAdapter("select * from partner where nrpar00 = @nrpar00", sConnectionString_edoka)
        onr.SelectCommand.Parameters.AddWithValue("@nrpar00", _rs._ResultContent._partnerJur._partnerNummer)
        onr.SelectCommand.CommandTimeout = SqlTimeOut

        ' partner
        Try
            onr.Fill(daten, "partner")
            ' Den Index am Datensatz definieren
            If daten.Tables(0).Rows.Count < 1 Then
                rowo = daten.Tables(0).NewRow()
                '-- PFLICHT
                rowo("nrpar00") = _rs._ResultContent._partnerJur._partnerNummer
                If _rs._ResultContent._partnerJur._ablaufDatum <> "" Then rowo("validto") = _rs._ResultContent._partnerJur._ablaufDatum
                ' CBool on a string accepts "True", "False" or a number; other text throws here.
                ' As in the update branch, an empty _status leaves saldiert unset.
                If _rs._ResultContent._partnerJur._status <> "" Then rowo("saldiert") = CBool(_rs._ResultContent._partnerJur._status)
                ' On insert, the dispatch columns are set even without _versandInstruktion, and
                ' cdvsa00 comes from hlp_Versandart as in partnerNat.
                rowo("SAVRS00") = _rs._ResultContent._partnerJur.__SAVRS00
                rowo("CDVIG00") = _rs._ResultContent._partnerJur.__CDVIG00
                rowo("cdvsa00") = hlp_Versandart(_rs._ResultContent._partnerJur._partnerNummer)

                daten.Tables.Item(0).Rows.Add(rowo)
                updateText = " insert"
            Else
                If _rs._ResultContent._partnerJur._ablaufDatum <> "" Then daten.Tables(0).Rows(0).Item("validto") = _rs._ResultContent._partnerJur._ablaufDatum
                If _rs._ResultContent._partnerJur._versandInstruktion <> "" Then daten.Tables(0).Rows(0).Item("SAVRS00") = _rs._ResultContent._partnerJur.__SAVRS00
                If _rs._ResultContent._partnerJur._versandInstruktion <> "" Then daten.Tables(0).Rows(0).Item("CDVIG00") = _rs._ResultContent._partnerJur.__CDVIG00
                If _rs._ResultContent._partnerJur._status <> "" Then daten.Tables(0).Rows(0).Item("saldiert") = CBool(_rs._ResultContent._partnerJur._status)
                updateText = " update"
            End If
            Dim onrb As New System.Data.SqlClient.SqlCommandBuilder(onr)
            onr.Update(daten, "partner")
            onr.Dispose()
            daten.Clear()
            Form1.Log("PartnerJur partner: " & _rs._ResultContent._partnerJur._partnerNummer & updateText & " erfolgreich")
        Catch ex As Exception
            Form1.Log("DBHandling.partnerJur, Tabelle partner: " & ex.Message)
            partnerJurOk = False
        End Try

        ' eparu
        daten_eparu = New DataSet
        ' Etparu holds the founding-date data. DMGRD00 and DMGRDJJ are each written only when
        ' non-empty, on insert and update alike.
        onr_eparu = New System.Data.SqlClient.SqlDataAdapter("select * from Etparu where nrpar00 = @nrpar00", sConnectionString_edoka)
        onr_eparu.SelectCommand.Parameters.AddWithValue("@nrpar00", _rs._ResultContent._partnerJur._partnerNummer)
        onr_eparu.SelectCommand.CommandTimeout = SqlTimeOut

        Try
            onr_eparu.Fill(daten_eparu, "Etparu")
            ' Den Index am Datensatz definieren
            If daten_eparu.Tables(0).Rows.Count < 1 Then
                rowo = daten_eparu.Tables(0).NewRow()
                '-- PFLICHT
                rowo("nrpar00") = _rs._ResultContent._partnerJur._partnerNummer
                If _rs._ResultContent._partnerJur._ablaufDatum <> "" Then rowo("validto") = _rs._ResultContent._partnerJur._ablaufDatum
                If _rs._ResultContent._partnerJur.__DMGRD00 <> "" Then rowo("DMGRD00") = _rs._ResultContent._partnerJur.__DMGRD00
                If _rs._ResultContent._partnerJur.__DMGRDJJ <> "" Then rowo("DMGRDJJ") = _rs._ResultContent._partnerJur.__DMGRDJJ
                If _rs._ResultContent._partnerJur.__SAREC00 <> "" Then rowo("SAREC00") = _rs._ResultContent._partnerJur.__SAREC00
                '** OPTIONAL *****************************************
                rowo("NRVRN00") = "9999"
                rowo("DMAFLJJ") = "0"
                rowo("CDIPA00") = " "
                rowo("CDSWI00") = "           "
                rowo("NRSIC00") = "0"
                '** WICHTIG *****************************************
                rowo("CDMUTER") = Globals.CDMUTER
                rowo("TSMUT00") = Now
                rowo("DMERF00") = Now


                daten_eparu.Tables.Item(0).Rows.Add(rowo)
                updateText = " insert"
            Else
                If _rs._ResultContent._partnerJur._ablaufDatum <> "" Then daten_eparu.Tables(0).Rows(0).Item("validto") = _rs._ResultContent._partnerJur._ablaufDatum
                If _rs._ResultContent._partnerJur.__DMGRD00 <> "" Then daten_eparu.Tables(0).Rows(0).Item("DMGRD00") = _rs._ResultContent._partnerJur.__DMGRD00
                If _rs._ResultContent._partnerJur.__DMGRDJJ <> "" Then daten_eparu.Tables(0).Rows(0).Item("DMGRDJJ") = _rs._ResultContent._partnerJur.__DMGRDJJ
                If _rs._ResultContent._partnerJur.__SAREC00 <> "" Then daten_eparu.Tables(0).Rows(0).Item("SAREC00") = _rs._ResultContent._partnerJur.__SAREC00
                updateText = " update"
            End If
            Dim onrb As New System.Data.SqlClient.SqlCommandBuilder(onr_eparu)
            onr_eparu.Update(daten_eparu, "Etparu")
            onr_eparu.Dispose()
            daten_eparu.Clear()
            Form1.Log("PartnerJur Etparu: " & _rs._ResultContent._partnerJur._partnerNummer & updateText & " erfolgreich")
        Catch ex As Exception
            Form1.Log("DBHandling.partnerJur, Tabelle Etparu: " & ex.Message)
            partnerJurOk = False
        End Try

        ' edoka_EtPa0
        daten_EtPar0 = New DataSet
        ' Same edoka_EtPar0 handling as in partnerNat, except that the nationality update is
        ' guarded by __NRNAT01 itself rather than by _nationalitaet.
        onr_EtPar0 = New System.Data.SqlClient.SqlDataAdapter("select * from edoka_EtPar0 where nrpar00 = @nrpar00", sConnectionString_edoka)
        onr_EtPar0.SelectCommand.Parameters.AddWithValue("@nrpar00", _rs._ResultContent._partnerJur._partnerNummer)
        onr_EtPar0.SelectCommand.CommandTimeout = SqlTimeOut

        Try
            onr_EtPar0.Fill(daten_EtPar0, "edoka_EtPar0")
            ' Den Index am Datensatz definieren
            If daten_EtPar0.Tables(0).Rows.Count < 1 Then
                rowo = daten_EtPar0.Tables(0).NewRow()
                '-- PFLICHT
                rowo("nrpar00") = _rs._ResultContent._partnerJur._partnerNummer
                rowo("NRBEU01") = _rs._ResultContent._partnerJur._betreuerId
                rowo("NRDOM00") = _rs._ResultContent._partnerJur._domizilCode
                rowo("NRNAT01") = _rs._ResultContent._partnerJur.__NRNAT01
                rowo("CDPAW00") = _rs._ResultContent._partnerJur._partnerAbwicklungsformCode
                rowo("NRSPA00") = _rs._ResultContent._partnerJur._sprache
                If _rs._ResultContent._partnerJur.__SAREC00 <> "" Then rowo("SAREC00") = _rs._ResultContent._partnerJur.__SAREC00
                '-- OPTIONAL
                rowo("BKPAR00") = ""
                rowo("NRVRN00") = 9999
                rowo("DMPAREO") = CStr(Now)
                rowo("NRERF00") = 1
                rowo("NRAFG00") = 0
                rowo("NRRST00") = 1
                rowo("NRGSR00") = 1
                rowo("NRBON00") = 0
                rowo("NRBBG00") = 0
                rowo("CDDOMKT") = ""
                rowo("NRDOMRI") = 0
                rowo("NRDOMGE") = 0
                rowo("NRNAT02") = 0
                rowo("SAWBG00") = ""
                rowo("NRBEE00") = 0
                rowo("SAINT00") = ""
                rowo("BKPARSQ") = "" & _rs._ResultContent._partnerJur._kurzname ' <- unicode notation
                rowo("CDPARSQ") = "" & UCase(_rs._ResultContent._partnerJur._kurzname) ' UCase damit INTRANET-Anfrage nach ID funktioniert
                '== WICHTIG ===
                rowo("CDMUTER") = Globals.CDMUTER
                rowo("TSMUT00") = CStr(Now)
                rowo("DMERF00") = CStr(Now)
                rowo("SAKTRNA") = 5

                daten_EtPar0.Tables.Item(0).Rows.Add(rowo)
                updateText = " insert"
            Else
                If _rs._ResultContent._partnerJur._betreuerId <> "" Then daten_EtPar0.Tables(0).Rows(0).Item("NRBEU01") = _rs._ResultContent._partnerJur._betreuerId
                If _rs._ResultContent._partnerJur._domizilCode <> "" Then daten_EtPar0.Tables(0).Rows(0).Item("NRDOM00") = _rs._ResultContent._partnerJur._domizilCode
                If _rs._ResultContent._partnerJur.__NRNAT01 <> "" Then daten_EtPar0.Tables(0).Rows(0).Item("NRNAT01") = _rs._ResultContent._partnerJur.__NRNAT01
                If _rs._ResultContent._partnerJur._partnerAbwicklungsformCode <> "" Then daten_EtPar0.Tables(0).Rows(0).Item("CDPAW00") = _rs._ResultContent._partnerJur._partnerAbwicklungsformCode
                If _rs._ResultContent._partnerJur._sprache <> "" Then daten_EtPar0.Tables(0).Rows(0).Item("NRSPA00") = _rs._ResultContent._partnerJur._sprache
                If _rs._ResultContent._partnerJur.__SAREC00 <> "" Then daten_EtPar0.Tables(0).Rows(0).Item("SAREC00") = _rs._ResultContent._partnerJur.__SAREC00
                updateText = " update"
            End If
            Dim onrb As New System.Data.SqlClient.SqlCommandBuilder(onr_EtPar0)
            onr_EtPar0.Update(daten_EtPar0, "edoka_EtPar0")
            onr_EtPar0.Dispose()
            daten_EtPar0.Clear()
            Form1.Log("PartnerJur EtPar0: " & _rs._ResultContent._partnerJur._partnerNummer & updateText & " erfolgreich")
        Catch ex As Exception
            Form1.Log("DBHandling.partnerJur, Tabelle EtPar0: " & ex.Message)
            partnerJurOk = False
        End Try

        ' Hauptadresse
        daten_HAUPTADRESSE = New DataSet
        ' Only BENNMZ1 is filled as a name, because _partnerJur supplies no first name.
        onr_HAUPTADRESSE = New System.Data.SqlClient.SqlDataAdapter("select * from partner_Hauptadresse where nrpar00 = @nrpar00", sConnectionString_edoka)
        onr_HAUPTADRESSE.SelectCommand.Parameters.AddWithValue("@nrpar00", _rs._ResultContent._partnerJur._partnerNummer)
        onr_HAUPTADRESSE.SelectCommand.CommandTimeout = SqlTimeOut
        Try
            onr_HAUPTADRESSE.Fill(daten_HAUPTADRESSE, "partner_Hauptadresse")
            ' Den Index am Datensatz definieren
            If daten_HAUPTADRESSE.Tables(0).Rows.Count < 1 Then
                rowo = daten_HAUPTADRESSE.Tables(0).NewRow()
                rowo("nrpar00") = _rs._ResultContent._partnerJur._partnerNummer
                rowo("BENNMZ1") = _rs._ResultContent._partnerJur._name
                rowo("SAVRS00") = _rs._ResultContent._partnerJur.__SAVRS00
                rowo("CDPAW00") = _rs._ResultContent._partnerJur._partnerAbwicklungsformCode

                daten_HAUPTADRESSE.Tables.Item(0).Rows.Add(rowo)
                updateText = " insert"
            Else
                If _rs._ResultContent._partnerJur._name <> "" Then daten_HAUPTADRESSE.Tables(0).Rows(0).Item("BENNMZ1") = _rs._ResultContent._partnerJur._name
                If _rs._ResultContent._partnerJur.__SAVRS00 <> "" Then daten_HAUPTADRESSE.Tables(0).Rows(0).Item("SAVRS00") = _rs._ResultContent._partnerJur.__SAVRS00
                If _rs._ResultContent._partnerJur._partnerAbwicklungsformCode <> "" Then daten_HAUPTADRESSE.Tables(0).Rows(0).Item("CDPAW00") = _rs._ResultContent._partnerJur._partnerAbwicklungsformCode
                updateText = " update"
            End If
            Dim onrb As New System.Data.SqlClient.SqlCommandBuilder(onr_HAUPTADRESSE)
            onr_HAUPTADRESSE.Update(daten_HAUPTADRESSE, "partner_Hauptadresse")
            onr_HAUPTADRESSE.Dispose()
            daten_HAUPTADRESSE.Clear()
            Form1.Log("PartnerJur partner_Hauptadresse: " & _rs._ResultContent._partnerJur._partnerNummer & updateText & " erfolgreich")
        Catch ex As Exception
            Form1.Log("DBHandling.partnerJur, Tabelle partner_Hauptadresse: " & ex.Message)
            partnerJurOk = False
        End Try
        ' True only if all four table steps succeeded.
        Return partnerJurOk
    End Function

    ''' <summary>
    ''' Datensatz der Tabelle Hauptadresse und partner eintragen oder updaten
    ''' </summary>
    Public Function partnerHauptadresse() As Boolean
        ' Writes the main address in _hauptAdresse to partner_Hauptadresse, then derived letter
        ' and address lines to partner, then the short name to edoka_etpar0, all keyed by
        ' __nrpar00. Unlike the partner functions, its update branches overwrite columns even with
        ' empty values, so clearing a field in the source clears it in the database.
        Dim daten_HAUPTADRESSE As DataSet
        Dim daten_partner As DataSet
        Dim daten_edoka_etpar0 As DataSet
        Dim onr_HAUPTADRESSE As System.Data.SqlClient.SqlDataAdapter
        Dim onr_partner As System.Data.SqlClient.SqlDataAdapter
        Dim onr_edoka_etpar0 As System.Data.SqlClient.SqlDataAdapter

        Dim rowo As DataRow
        Dim hauptadresseOk As Boolean = True
        daten_HAUPTADRESSE = New DataSet
        daten_partner = New DataSet
        daten_edoka_etpar0 = New DataSet
        Dim updateText As String = ""

        onr_HAUPTADRESSE = New System.Data.SqlClient.SqlDataAdapter("select * from partner_Hauptadresse where nrpar00 = @nrpar00", sConnectionString_edoka)
        ' The key here is the address's __nrpar00, not the _partnerNummer of the partner objects.
        onr_HAUPTADRESSE.SelectCommand.Parameters.AddWithValue("@nrpar00", _rs._ResultContent._hauptAdresse.__nrpar00)
        onr_HAUPTADRESSE.SelectCommand.CommandTimeout = SqlTimeOut

        Try
            onr_HAUPTADRESSE.Fill(daten_HAUPTADRESSE, "partner_Hauptadresse")

            If daten_HAUPTADRESSE.Tables(0).Rows.Count < 1 Then
                ' Insert
                rowo = daten_HAUPTADRESSE.Tables(0).NewRow()
                ' Insert sets only the non-empty fields, and every skipped column stays DBNull.
                ' NRFOG01 is never set on insert, only on update.
                rowo("nrpar00") = _rs._ResultContent._hauptAdresse.__nrpar00
                If _rs._ResultContent._hauptAdresse._briefanrede1 <> "" Then rowo("BEBAN01") = _rs._ResultContent._hauptAdresse._briefanrede1
                If _rs._ResultContent._hauptAdresse._briefanrede2Zeile1 <> "" Then rowo("BEBAN02") = _rs._ResultContent._hauptAdresse._briefanrede2Zeile1
                If _rs._ResultContent._hauptAdresse._firma <> "" Then rowo("BENAM01") = _rs._ResultContent._hauptAdresse._firma
                If _rs._ResultContent._hauptAdresse._hausNr <> "" Then rowo("NRHAU00") = _rs._ResultContent._hauptAdresse._hausNr
                If _rs._ResultContent._hauptAdresse._laenderCode <> "" Then rowo("NRLND00") = _rs._ResultContent._hauptAdresse._laenderCode
                If _rs._ResultContent._hauptAdresse._nachname <> "" Then rowo("BENNM01") = _rs._ResultContent._hauptAdresse._nachname
                If _rs._ResultContent._hauptAdresse._namenZusatz <> "" Then rowo("BENAM02") = _rs._ResultContent._hauptAdresse._namenZusatz
                If _rs._ResultContent._hauptAdresse._ort <> "" Then rowo("BEORTPT") = _rs._ResultContent._hauptAdresse._ort
                If _rs._ResultContent._hauptAdresse._ortZusatz <> "" Then rowo("BEORTZS") = _rs._ResultContent._hauptAdresse._ortZusatz
                If _rs._ResultContent._hauptAdresse._plz <> "" Then rowo("CDPLZ00") = _rs._ResultContent._hauptAdresse._plz
                If _rs._ResultContent._hauptAdresse.__SAREC00 <> "" Then rowo("SAREC00") = _rs._ResultContent._hauptAdresse.__SAREC00
                If _rs._ResultContent._hauptAdresse._strasse <> "" Then rowo("BESTR00") = _rs._ResultContent._hauptAdresse._strasse
                If _rs._ResultContent._hauptAdresse._titelVorgestellt <> "" Then rowo("NRTTV00") = _rs._ResultContent._hauptAdresse._titelVorgestellt
                If _rs._ResultContent._hauptAdresse._titelZwischengestellt <> "" Then rowo("NRTTZ00") = _rs._ResultContent._hauptAdresse._titelZwischengestellt
                If _rs._ResultContent._hauptAdresse._vorname1 <> "" Then rowo("BEVNM01") = _rs._ResultContent._hauptAdresse._vorname1
                If _rs._ResultContent._hauptAdresse._vorname2 <> "" Then rowo("BEVNM02") = _rs._ResultContent._hauptAdresse._vorname2
                If _rs._ResultContent._hauptAdresse._vorname3 <> "" Then rowo("BEVNM03") = _rs._ResultContent._hauptAdresse._vorname3
                If _rs._ResultContent._hauptAdresse._vorname4 <> "" Then rowo("BEVNM04") = _rs._ResultContent._hauptAdresse._vorname4
                If _rs._ResultContent._hauptAdresse._weiler <> "" Then rowo("BEWEI00") = _rs._ResultContent._hauptAdresse._weiler

                daten_HAUPTADRESSE.Tables.Item(0).Rows.Add(rowo)
                updateText = " insert"
            Else
                ' Update
                daten_HAUPTADRESSE.Tables(0).Rows(0).Item("BEBAN01") = _rs._ResultContent._hauptAdresse._briefanrede1
                ' From BEBAN01 onwards, every address column is written unconditionally, so an
                ' empty incoming value is stored as an empty string, not as DBNull.
                daten_HAUPTADRESSE.Tables(0).Rows(0).Item("BEBAN02") = _rs._ResultContent._hauptAdresse._briefanrede2Zeile1
                daten_HAUPTADRESSE.Tables(0).Rows(0).Item("BENAM01") = _rs._ResultContent._hauptAdresse._firma
                daten_HAUPTADRESSE.Tables(0).Rows(0).Item("NRHAU00") = _rs._ResultContent._hauptAdresse._hausNr
                daten_HAUPTADRESSE.Tables(0).Rows(0).Item("BENNM01") = _rs._ResultContent._hauptAdresse._nachname
                daten_HAUPTADRESSE.Tables(0).Rows(0).Item("BENAM02") = _rs._ResultContent._hauptAdresse._namenZusatz
                daten_HAUPTADRESSE.Tables(0).Rows(0).Item("BEORTPT") = _rs._ResultContent._hauptAdresse._ort
                daten_HAUPTADRESSE.Tables(0).Rows(0).Item("BEORTZS") = _rs._ResultContent._hauptAdresse._ortZusatz
                daten_HAUPTADRESSE.Tables(0).Rows(0).Item("CDPLZ00") = _rs._ResultContent._hauptAdresse._plz
                daten_HAUPTADRESSE.Tables(0).Rows(0).Item("SAREC00") = _rs._ResultContent._hauptAdresse.__SAREC00
                daten_HAUPTADRESSE.Tables(0).Rows(0).Item("BESTR00") = _rs._ResultContent._hauptAdresse._strasse
                daten_HAUPTADRESSE.Tables(0).Rows(0).Item("BEVNM01") = _rs._ResultContent._hauptAdresse._vorname1
                daten_HAUPTADRESSE.Tables(0).Rows(0).Item("BEVNM02") = _rs._ResultContent._hauptAdresse._vorname2
                daten_HAUPTADRESSE.Tables(0).Rows(0).Item("BEVNM03") = _rs._ResultContent._hauptAdresse._vorname3
                daten_HAUPTADRESSE.Tables(0).Rows(0).Item("BEVNM04") = _rs._ResultContent._hauptAdresse._vorname4
                daten_HAUPTADRESSE.Tables(0).Rows(0).Item("BEWEI00") = _rs._ResultContent._hauptAdresse._weiler
                ' The three code columns get DBNull instead of an empty string when no value came
                ' in, so an empty code clears the stored one.
                If _rs._ResultContent._hauptAdresse._briefanrede1Code <> "" Then
                    daten_HAUPTADRESSE.Tables(0).Rows(0).Item("NRFOG01") = _rs._ResultContent._hauptAdresse._briefanrede1Code
                Else
                    daten_HAUPTADRESSE.Tables(0).Rows(0).Item("NRFOG01") = System.DBNull.Value
                End If
                If _rs._ResultContent._hauptAdresse._titelVorgestellt <> "" Then
                    daten_HAUPTADRESSE.Tables(0).Rows(0).Item("NRTTV00") = _rs._ResultContent._hauptAdresse._titelVorgestellt
                Else
                    daten_HAUPTADRESSE.Tables(0).Rows(0).Item("NRTTV00") = System.DBNull.Value
                End If
                If _rs._ResultContent._hauptAdresse._titelZwischengestellt <> "" Then
                    daten_HAUPTADRESSE.Tables(0).Rows(0).Item("NRTTZ00") = _rs._ResultContent._hauptAdresse._titelZwischengestellt
                Else
                    daten_HAUPTADRESSE.Tables(0).Rows(0).Item("NRTTZ00") = System.DBNull.Value
                End If
                ' NRLND00 is written unconditionally, so an empty _laenderCode stores an empty
                ' string, unlike the code columns above.
                daten_HAUPTADRESSE.Tables(0).Rows(0).Item("NRLND00") = _rs._ResultContent._hauptAdresse._laenderCode
                updateText = " update"
            End If
            Dim onrb As New System.Data.SqlClient.SqlCommandBuilder(onr_HAUPTADRESSE)
            onr_HAUPTADRESSE.Update(daten_HAUPTADRESSE, "partner_HAUPTADRESSE")
            onr_HAUPTADRESSE.Dispose()
            daten_HAUPTADRESSE.Clear()
            Form1.Log("Hauptadresse Hauptadresse : " & _rs._ResultContent._hauptAdresse.__nrpar00 & updateText & " erfolgreich")
        Catch ex As Exception
            Form1.Log("DBHandling.Hauptadresse , Tabelle Hauptadresse : " & ex.Message)
            hauptadresseOk = False
        End Try


        ' The second step uses the same key to fill the partner row with the letter salutation and
        ' seven address lines.
        onr_partner = New System.Data.SqlClient.SqlDataAdapter("select * from partner where nrpar00 = @nrpar00", sConnectionString_edoka)
        onr_partner.SelectCommand.Parameters.AddWithValue("@nrpar00", _rs._ResultContent._hauptAdresse.__nrpar00)
        onr_partner.SelectCommand.CommandTimeout = SqlTimeOut

        Try
            onr_partner.Fill(daten_partner, "partner")

            If daten_partner.Tables(0).Rows.Count < 1 Then
                ' Insert
                rowo = daten_partner.Tables(0).NewRow()
                rowo("nrpar00") = _rs._ResultContent._hauptAdresse.__nrpar00
                ' BKPAR00 is built as vorname1, a space, nachname, a comma and space, then ort.
                ' For example "A", "B", "C" gives "A B, C", and an empty vorname1 gives " B, C"
                ' with a leading space.
                rowo("BKPAR00") = _rs._ResultContent._hauptAdresse._vorname1 & " " & _rs._ResultContent._hauptAdresse._nachname & ", " & _rs._ResultContent._hauptAdresse._ort
                If _rs._ResultContent._hauptAdresse._briefanrede1 <> "" Then rowo("BEBAN011") = _rs._ResultContent._hauptAdresse._briefanrede1
                If _rs._ResultContent._hauptAdresse._briefanrede2Zeile1 <> "" Then rowo("BEBAN012") = _rs._ResultContent._hauptAdresse._briefanrede2Zeile1
                If _rs._ResultContent._hauptAdresse._briefanrede2Zeile2 <> "" Then rowo("BEBAN022") = _rs._ResultContent._hauptAdresse._briefanrede2Zeile2
                ' AZEPL00 is set on insert only when _kopien is non-empty; on update an empty
                ' _kopien resets it to DBNull.
                If _rs._ResultContent._hauptAdresse._kopien <> "" Then rowo("AZEPL00") = _rs._ResultContent._hauptAdresse._kopien
                If _rs._ResultContent._hauptAdresse._zeile_1 <> "" Then rowo("TXADZ011") = _rs._ResultContent._hauptAdresse._zeile_1
                If _rs._ResultContent._hauptAdresse._zeile_2 <> "" Then rowo("TXADZ021") = _rs._ResultContent._hauptAdresse._zeile_2
                If _rs._ResultContent._hauptAdresse._zeile_3 <> "" Then rowo("TXADZ031") = _rs._ResultContent._hauptAdresse._zeile_3
                If _rs._ResultContent._hauptAdresse._zeile_4 <> "" Then rowo("TXADZ041") = _rs._ResultContent._hauptAdresse._zeile_4
                If _rs._ResultContent._hauptAdresse._zeile_5 <> "" Then rowo("TXADZ051") = _rs._ResultContent._hauptAdresse._zeile_5
                If _rs._ResultContent._hauptAdresse._zeile_6 <> "" Then rowo("TXADZ061") = _rs._ResultContent._hauptAdresse._zeile_6
                If _rs._ResultContent._hauptAdresse._zeile_7 <> "" Then rowo("TXADZ071") = _rs._ResultContent._hauptAdresse._zeile_7
                ' CBool on _versandfaehig throws for empty or non-boolean text such as "" or "ja",
                ' ending this step in the Catch with no partner row written. "True", "False" and
                ' numeric text are accepted, and any non-zero number counts as True.
                rowo("CDVSA00") = CBool(_rs._ResultContent._hauptAdresse._versandfaehig)
                '** saldiert als True vorbelegen
                rowo("saldiert") = True

                daten_partner.Tables.Item(0).Rows.Add(rowo)
                updateText = " insert"
            Else
                ' Update
                daten_partner.Tables(0).Rows(0).Item("BKPAR00") = _rs._ResultContent._hauptAdresse._vorname1 & " " & _rs._ResultContent._hauptAdresse._nachname & ", " & _rs._ResultContent._hauptAdresse._ort
                ' Salutation and address lines are overwritten even when empty, so after a
                ' successful run the partner row matches the current address record.
                daten_partner.Tables(0).Rows(0).Item("BEBAN011") = _rs._ResultContent._hauptAdresse._briefanrede1
                daten_partner.Tables(0).Rows(0).Item("BEBAN012") = _rs._ResultContent._hauptAdresse._briefanrede2Zeile1
                daten_partner.Tables(0).Rows(0).Item("BEBAN022") = _rs._ResultContent._hauptAdresse._briefanrede2Zeile2
                If _rs._ResultContent._hauptAdresse._kopien <> "" Then
                    daten_partner.Tables(0).Rows(0).Item("AZEPL00") = _rs._ResultContent._hauptAdresse._kopien
                Else
                    daten_partner.Tables(0).Rows(0).Item("AZEPL00") = System.DBNull.Value
                End If
                daten_partner.Tables(0).Rows(0).Item("TXADZ011") = _rs._ResultContent._hauptAdresse._zeile_1
                daten_partner.Tables(0).Rows(0).Item("TXADZ021") = _rs._ResultContent._hauptAdresse._zeile_2
                daten_partner.Tables(0).Rows(0).Item("TXADZ031") = _rs._ResultContent._hauptAdresse._zeile_3
                daten_partner.Tables(0).Rows(0).Item("TXADZ041") = _rs._ResultContent._hauptAdresse._zeile_4
                daten_partner.Tables(0).Rows(0).Item("TXADZ051") = _rs._ResultContent._hauptAdresse._zeile_5
                daten_partner.Tables(0).Rows(0).Item("TXADZ061") = _rs._ResultContent._hauptAdresse._zeile_6
                daten_partner.Tables(0).Rows(0).Item("TXADZ071") = _rs._ResultContent._hauptAdresse._zeile_7
                daten_partner.Tables(0).Rows(0).Item("CDVSA00") = CBool(_rs._ResultContent._hauptAdresse._versandfaehig)
                updateText = " update"
            End If
            Dim onrb As New System.Data.SqlClient.SqlCommandBuilder(onr_partner)
            onr_partner.Update(daten_partner, "partner")
            onr_partner.Dispose()
            daten_partner.Clear()
            Form1.Log("Hauptadresse Partner : " & _rs._ResultContent._hauptAdresse.__nrpar00 & updateText & " erfolgreich")
        Catch ex As Exception
            Form1.Log("DBHandling.Hauptadresse , Tabelle Partner : " & ex.Message)
            hauptadresseOk = False
        End Try

        ' The third step only patches BKPAR00 in edoka_etpar0 with the same composed text; it
        ' never creates a row.
        onr_edoka_etpar0 = New System.Data.SqlClient.SqlDataAdapter("select * from edoka_etpar0 where nrpar00 = @nrpar00", sConnectionString_edoka)
        onr_edoka_etpar0.SelectCommand.Parameters.AddWithValue("@nrpar00", _rs._ResultContent._hauptAdresse.__nrpar00)
        onr_edoka_etpar0.SelectCommand.CommandTimeout = SqlTimeOut
        Try

            onr_edoka_etpar0.Fill(daten_edoka_etpar0, "edoka_etpar0")

            ' A missing edoka_etpar0 row counts as an error. The plain Exception jumps to the
            ' Catch, which logs its default message and clears hauptadresseOk, while the two
            ' earlier steps stay committed.
            If daten_edoka_etpar0.Tables(0).Rows.Count < 1 Then
                updateText = " insert"
                Throw New Exception()
            Else
                ' Update
                daten_edoka_etpar0.Tables(0).Rows(0).Item("BKPAR00") = _rs._ResultContent._hauptAdresse._vorname1 & " " & _rs._ResultContent._hauptAdresse._nachname & ", " & _rs._ResultContent._hauptAdresse._ort
                updateText = " update"
            End If
            Dim onrb As New System.Data.SqlClient.SqlCommandBuilder(onr_edoka_etpar0)
            onr_edoka_etpar0.Update(daten_edoka_etpar0, "edoka_etpar0")
            onr_edoka_etpar0.Dispose()
            daten_edoka_etpar0.Clear()
            Form1.Log("Hauptadresse edoka_etpar0 : " & _rs._ResultContent._hauptAdresse.__nrpar00 & updateText & " erfolgreich")
        Catch ex As Exception
            Form1.Log("DBHandling.Hauptadresse , Tabelle edoka_etpar0 : " & ex.Message)
            hauptadresseOk = False
        End Try
        ' False if any of the three steps failed, including the case of a missing edoka_etpar0
        ' row.
        Return hauptadresseOk
    End Function

    ''' <summary>
    ''' Returns True without reading or writing any table.
    ''' </summary>
    Public Function partnerVersandadresse() As Boolean
        Dim VersandadresseOk As Boolean = True

        Return VersandadresseOk

    End Function

    ''' <summary>
    ''' Returns False without reading or writing any table, so a caller that checks the result sees
    ''' a failed step.
    ''' </summary>
    Public Function Mitarbeiter() As Boolean
        Dim MitarbeiterOk As Boolean = False
        Return MitarbeiterOk
    End Function

    ''' <summary>
    ''' Inserts or patches one contract row in table vv, found by external number or else by
    ''' formatted number. Only Rows(0) is patched, so if several rows match, only the first one
    ''' returned changes.
    ''' </summary>
    Public Function VV() As Boolean
        Dim VVOk As Boolean = True
        Dim daten As DataSet
        Dim onr As System.Data.SqlClient.SqlDataAdapter
        Dim rowo As DataRow
        Dim updateText As String = ""
        Dim sql As String = ""
        Dim sqlWert As String = ""

        daten = New DataSet

        ' _externeNr wins whenever it is non-empty, and _formatierteNr is only the fallback. For
        ' example, externeNr "" with formatierteNr "X" selects by NAVVG00 = "X".
        If _rs._ResultContent._vv._externeNr <> "" Then
            sql = "SELECT * FROM vv WHERE NEVVG00 = @nr"
            sqlWert = _rs._ResultContent._vv._externeNr
        End If
        If sql = "" And _rs._ResultContent._vv._formatierteNr <> "" Then
            sql = "SELECT * FROM vv WHERE NAVVG00 = @nr"
            sqlWert = _rs._ResultContent._vv._formatierteNr
        End If
        ' With neither number present the exception is thrown before the Try, so it is not caught
        ' here and reaches the caller instead of producing False.
        If sql = "" Then
            Throw New Exception("DBHandling: VV: Keine Daten für Referenzierung gefunden")
        End If

        onr = New System.Data.SqlClient.SqlDataAdapter(sql, sConnectionString_edoka)
        onr.SelectCommand.Parameters.AddWithValue("@nr", sqlWert)
        onr.SelectCommand.CommandTimeout = SqlTimeOut

        Try
            onr.Fill(daten, "vv")
            ' Den Index am Datensatz definieren
            If daten.Tables(0).Rows.Count < 1 Then
                ' A new contract needs a generated key: hlp_GetNewKey_vv yields the highest
                ' NRVVG00 plus one, or 0 on an empty table or query error.
                rowo = daten.Tables(0).NewRow()
                '-- PFLICHT
                rowo("NRVVG00") = hlp_GetNewKey_vv() 'Generiert neuen Primary Key aus SQL-DB 
                If _rs._ResultContent._vv._ablaufDatum <> "" Then rowo("validto") = _rs._ResultContent._vv._ablaufDatum 'VV ablaufDatum
                If _rs._ResultContent._vv._externeNr <> "" Then rowo("NEVVG00") = _rs._ResultContent._vv._externeNr 'VV externeNr
                If _rs._ResultContent._vv._formatierteNr <> "" Then rowo("NAVVG00") = _rs._ResultContent._vv._formatierteNr 'VV formatierteNr
                If _rs._ResultContent._vv._produkt <> "" Then rowo("NRPRD00") = _rs._ResultContent._vv._produkt 'VV Produkt
                If _rs._ResultContent._vv._produktBezeichnung <> "" Then rowo("BEPRDLG") = _rs._ResultContent._vv._produktBezeichnung 'VV Bezeichnung
                If _rs._ResultContent._vv.__SAREC00 <> "" Then rowo("SAREC00") = _rs._ResultContent._vv.__SAREC00 'VV Recordart
                If _rs._ResultContent._vv._text <> "" Then rowo("TXRBK00") = _rs._ResultContent._vv._text 'VV Text
                ' The partner link NRPAR00 is set only when _PartnerNummer is non-empty, following
                ' the same rule as the other optional columns.
                If _rs._ResultContent._vv._PartnerNummer <> "" Then rowo("NRPAR00") = _rs._ResultContent._vv._PartnerNummer 'VV PartnerNummer

                daten.Tables.Item(0).Rows.Add(rowo)
                updateText = " insert"
            Else
                ' Update patches only non-empty fields, including the lookup columns NEVVG00 and
                ' NAVVG00, so a row found by one number can gain the other.
                If _rs._ResultContent._vv._ablaufDatum <> "" Then daten.Tables(0).Rows(0).Item("validto") = _rs._ResultContent._vv._ablaufDatum
                If _rs._ResultContent._vv._externeNr <> "" Then daten.Tables(0).Rows(0).Item("NEVVG00") = _rs._ResultContent._vv._externeNr
                If _rs._ResultContent._vv._formatierteNr <> "" Then daten.Tables(0).Rows(0).Item("NAVVG00") = _rs._ResultContent._vv._formatierteNr
                If _rs._ResultContent._vv._produkt <> "" Then daten.Tables(0).Rows(0).Item("NRPRD00") = _rs._ResultContent._vv._produkt
                If _rs._ResultContent._vv._produktBezeichnung <> "" Then daten.Tables(0).Rows(0).Item("BEPRDLG") = _rs._ResultContent._vv._produktBezeichnung
                If _rs._ResultContent._vv.__SAREC00 <> "" Then daten.Tables(0).Rows(0).Item("SAREC00") = _rs._ResultContent._vv.__SAREC00
                If _rs._ResultContent._vv._text <> "" Then daten.Tables(0).Rows(0).Item("TXRBK00") = _rs._ResultContent._vv._text
                If _rs._ResultContent._vv._PartnerNummer <> "" Then daten.Tables(0).Rows(0).Item("NRPAR00") = _rs._ResultContent._vv._PartnerNummer
                updateText = " update"
            End If
            Dim onrb As New System.Data.SqlClient.SqlCommandBuilder(onr)
            onr.Update(daten, "vv")
            onr.Dispose()
            daten.Clear()
            ' The log names the formatted number, which may be empty when the row was matched by
            ' external number.
            Form1.Log("vv vv: " & _rs._ResultContent._vv._formatierteNr & updateText & " erfolgreich")
        Catch ex As Exception
            Form1.Log("DBHandling.vv, Tabelle vv: " & ex.Message)
            VVOk = False
        End Try
        Return VVOk
    End Function

    ''' <summary>
    ''' ANZEIGE ÜBERSTEUERT AMS !!!!! Liefert die Information, OB versandt werden kann (CDVSA00)
    ''' </summary>
    Private Function hlp_Versandart(ByVal nrpar00 As Integer) As Integer
        '00          Druck + Versand
        '01          Archivieren (nicht drucken Pfad01)
        '02          Archivieren /Aufbewahrung
        '10-29                          Mgl. Regierungsbank aller Partner
        '02                           Keine Regierungsbank-Anfrage für Ausländer
        '09                           CH (alle) mit Option für Regierungsbank 

        '1st level support
        Dim sqlAdapter As New SqlClient.SqlDataAdapter("Select * from  ams_versandart where nrpar00=" & nrpar00, sConnectionString_edoka)
        ' Scans every ams_versandart row for the partner and returns 1 if at least one non-null
        ' cdvsa00 differs from "00", "01" and "02", otherwise 0. For example, codes "01" and "10"
        ' give 1, while only "02" or no rows at all give 0.
        Dim dataSet_versandart As New DataSet
        Dim versandart As Integer = 0

        Try
            sqlAdapter.Fill(dataSet_versandart, "ex")
            Dim n As Integer
            For n = 0 To dataSet_versandart.Tables(0).Rows.Count - 1
                If dataSet_versandart.Tables(0).Rows(n).Item("cdvsa00") IsNot System.DBNull.Value Then
                    ' Once versandart is 1 the loop keeps scanning, but nothing can set it back to
                    ' 0.
                    If dataSet_versandart.Tables(0).Rows(n).Item("cdvsa00") <> "00" And dataSet_versandart.Tables(0).Rows(n).Item("cdvsa00") <> "01" And dataSet_versandart.Tables(0).Rows(n).Item("cdvsa00") <> "02" Then
                        versandart = 1
                    End If
                End If
            Next
            ' On an exception the Catch only logs a warning and the function ends without Return.
            ' In VB that yields the Integer default 0, the same result as when no row qualifies.
            Return versandart
        Catch ex As Exception
            Form1.Log("Warnung: Versandart " & ex.Message & " - Partner: " & nrpar00)
        Finally
            ' Finally also runs after the Return, so the DataSet and the adapter are released in
            ' both outcomes.
            dataSet_versandart.Dispose()
            sqlAdapter.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' ANZEIGE ÜBERSTEUERT AMS !!!!! Liefert die Information der neuen Anzahl der Exemplare 
    ''' </summary>
    Private Function hlp_Exemplare(ByVal nrpar00 As Integer) As Integer
        '1st level support
        Dim sqlAdapter As New SqlClient.SqlDataAdapter("Select * from  ams_exemplare where nrpar00=" & nrpar00, sConnectionString_edoka)
        ' Reads the copy count azepl00 from the partner's first ams_exemplare row: no row or
        ' DBNull gives 1, otherwise the stored number, so 3 stays 3. An exception is logged and
        ' the function ends without Return, which yields 0.
        Dim dataSet_exemplare As New DataSet
        Dim anzahlExemplare As Integer
        Try
            sqlAdapter.Fill(dataSet_exemplare, "ex")
            If dataSet_exemplare.Tables(0).Rows.Count = 0 Then
                anzahlExemplare = 1
            ElseIf dataSet_exemplare.Tables(0).Rows(0).Item("azepl00") Is System.DBNull.Value Then
                anzahlExemplare = 1
            Else
                ' The Object is converted implicitly to Integer; a stored value that cannot be
                ' converted throws into the Catch.
                anzahlExemplare = dataSet_exemplare.Tables(0).Rows(0).Item("azepl00")
            End If
            Return anzahlExemplare
        Catch ex As Exception
            Form1.Log("Fehler Exemplare " & ex.Message & " - Partner: " & nrpar00)
        Finally
            dataSet_exemplare.Dispose()
            sqlAdapter.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Generierung des neuen Primary Key für Tabelle etbez0
    ''' </summary>
    ''' <returns>New Key [integer]</returns>
    Private Function hlp_GetNewKey_etbez0() As Integer
        ' Computes the next NRBEZ00 in SQL by taking the top key in descending order and adding
        ' one; for example, keys 7, 12 and 40 give 41. An empty table makes Rows(0) throw, so the
        ' Catch returns 0.
        Dim NewRow As Integer = 0
        Dim SQL As String = "SELECT TOP 1 NRBEZ00 + 1 AS NewRow FROM edoka_etbez0 Order By NRBEZ00 DESC"
        Dim mySQLConnection = New SqlClient.SqlConnection
        Dim mySQLAdapter As SqlClient.SqlDataAdapter = New SqlClient.SqlDataAdapter(SQL, mySQLConnection)
        Dim mySQLDataSet As New DataSet
        Try
            mySQLConnection.ConnectionString = sConnectionString_edoka
            ' The connection is opened explicitly, and Fill leaves an already open connection
            ' open, which is why Finally has to close it.
            mySQLConnection.Open()
            mySQLAdapter.Fill(mySQLDataSet)
            NewRow = CInt(mySQLDataSet.Tables(0).Rows(0).Item(0))
        Catch ex As Exception
            NewRow = 0
        Finally
            ' Finally runs on both paths, drops the references and closes the connection; calling
            ' Close on a connection that never opened does not throw.
            mySQLDataSet = Nothing
            mySQLAdapter = Nothing
            mySQLConnection.Close()
            mySQLConnection = Nothing
        End Try
        Return NewRow
    End Function

    ''' <summary>
    ''' Generierung des neuen Primary Key für Tabelle vv
    ''' </summary>
    ''' <returns>New Key [integer]</returns>
    Private Function hlp_GetNewKey_vv() As Integer
        ' Same maximum-plus-one calculation for NRVVG00 in vv, returning 0 on an empty table or
        ' any error. VV uses the result directly as the new row's key.
        Dim NewRow As Integer = 0
        Dim SQL As String = "SELECT TOP 1 NRVVG00 + 1 AS NewRow FROM vv Order By NRVVG00 DESC"
        Dim mySQLConnection = New SqlClient.SqlConnection
        Dim mySQLAdapter As SqlClient.SqlDataAdapter = New SqlClient.SqlDataAdapter(SQL, mySQLConnection)
        Dim mySQLDataSet As New DataSet
        Try
            mySQLConnection.ConnectionString = sConnectionString_edoka
            mySQLConnection.Open()
            mySQLAdapter.Fill(mySQLDataSet)
            NewRow = CInt(mySQLDataSet.Tables(0).Rows(0).Item(0))
        Catch ex As Exception
            NewRow = 0
        Finally
            mySQLDataSet = Nothing
            mySQLAdapter = Nothing
            mySQLConnection.Close()
            mySQLConnection = Nothing
        End Try
        Return NewRow
    End Function


End Module

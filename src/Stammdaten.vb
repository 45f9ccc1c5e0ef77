' Reads one XML reply whose top element is result into nested public field classes, then rewrites
' selected values into codes from SQL tables. fill stores the document in _doc. For each section
' it finds, fill sets the matching Has flag and copies element text into fields through
' ReadSingleNode; a missing element becomes an empty string. Transform must run after fill: it
' checks those flags, fills the double-underscore fields and replaces some values using the lookup
' helpers Transform_generic, Transform_sex, Transform_title and TransformLand. Errors are logged
' through Form1.Log; Transform reports them as False, while the helpers mostly fall back to fixed
' values.
Option Strict Off
Option Explicit On

Imports System.Xml
Imports System.Data.SqlClient

Public Class Stammdaten
    ''' <summary>
    ''' Text of result/resultName. fill assigns it on every call without an existence check, so it
    ''' is "" when the element is absent.
    ''' </summary>
    Public _ResultName As String
    ''' <summary>
    ''' Filled only when result/resultHeader exists. Its fields have no initializer, so without that
    ''' section they stay Nothing rather than "".
    ''' </summary>
    Public _ResultHeader As New resultHeader
    Public _ResultContent As New resultContent
    Public _ResultState As New resultState
    ''' <summary>
    ''' fill only ever sets these to True, each when its node exists, and Transform touches a
    ''' section only when its flag is True. Nothing here resets them, so an instance reused for a
    ''' second document keeps the earlier flags and the earlier values in sections the new document
    ''' lacks.
    ''' </summary>
    Public HasResultHeader, HasResultContent, HasPartnerNat, HasPartnerJur, HasHauptadresse, HasVersandadresse, HasMitarbeiter, HasVV, HasResultState As Boolean
    Public XmlOk As Boolean = False
    ''' <summary>
    ''' Document handed to fill. ReadSingleNode and ExistsNode both query it, so neither gives
    ''' results before fill has stored it.
    ''' </summary>
    Private _doc As XmlDocument

    ''' <summary>
    ''' Prefix of every XPath used here. The paths have no leading slash, so they are evaluated from
    ''' the document node and match only a top-level result element.
    ''' </summary>
    Private Const ROOTNODE As String = "result"
    ''' <summary>
    ''' Its fields have no initial value, so they are Nothing unless fill finds result/resultHeader.
    ''' </summary>
    Public Class resultHeader
        Public _mandant, _userID, _Sprache As String
    End Class

    ''' <summary>
    ''' One instance of every section class is created up front, so the sections are never Nothing
    ''' even when the XML lacks them. Use the Has flags, not empty values, to tell whether a section
    ''' was present.
    ''' </summary>
    Public Class resultContent
        Public _partnerNat As New partnerNat
        Public _partnerJur As New partnerJur
        Public _hauptAdresse As New hauptAdresse
        Public _versandAdresse As New versandAdresse
        Public _vv As New vv
        Public _mitarbeiter As New mitarbeiter
    End Class
    ''' <summary>
    ''' Single-underscore fields come from the child elements of result/resultContent/partnerNat
    ''' with the same name, first letter lowercased (for example _AngestelltenArt from
    ''' angestelltenArt). Double-underscore fields never come from XML and are set only by
    ''' Transform.
    ''' </summary>
    Public Class partnerNat
        Public _status As String = ""
        Public _partnerNummer As String = ""
        Public _name As String = ""
        Public _vorname As String = ""
        Public _kurzname As String = ""
        Public _geburtsDatum As String = ""
        Public _nationalitaet As String = ""
        Public _auslaenderstatus As String = ""
        Public _sprache As String = ""
        Public _sex As String = ""
        Public _betreuerId As String = ""
        Public _beruf As String = ""
        Public _kundenSegment As String = ""
        Public _versandInstruktion As String = ""
        Public _partnerAbwicklungsformCode As String = ""
        Public _domizilCode As String = ""
        Public _vip As String = ""
        Public _ablaufDatum As String = ""
        Public _AngestelltenArt As String = ""
        Public __SAVRS00 As String = ""
        Public __CDVIG00 As String = ""
        Public __SAREC00 As String = ""
        Public __DMGEBJJ As String = ""
        Public __DMGEB00 As String = ""
        Public __NRNAT01 As String = ""
    End Class
    ''' <summary>
    ''' Read from result/resultContent/partnerJur. Like partnerNat, its double-underscore fields are
    ''' computed by Transform from _versandInstruktion, _handelRegDatum, _status and _nationalitaet.
    ''' </summary>
    Public Class partnerJur
        Public _status As String = ""
        Public _partnerNummer As String = ""
        Public _name As String = ""
        Public _kurzname As String = ""
        Public _nationalitaet As String = ""
        Public _sprache As String = ""
        Public _handelRegOrt As String = ""
        Public _handelRegDatum As String = ""
        Public _betreuerId As String = ""
        Public _branche As String = ""
        Public _kundenSegment As String = ""
        Public _versandInstruktion As String = ""
        Public _partnerAbwicklungsformCode As String = ""
        Public _domizilCode As String = ""
        Public _ablaufDatum As String = ""
        Public __DMGRD00 As String = ""
        Public __DMGRDJJ As String = ""
        Public __SAVRS00 As String = ""
        Public __CDVIG00 As String = ""
        Public __SAREC00 As String = ""
        Public __NRNAT01 As String = ""
    End Class
    ''' <summary>
    ''' _objektRef is read from the element objektRefNr, and the address lines come from zeile1 to
    ''' zeile7, without an underscore. Transform copies _objektRef into __nrpar00 and fills
    ''' __SAREC00.
    ''' </summary>
    Public Class hauptAdresse
        Public _status As String = ""
        Public _objektRef As String = ""
        Public _zeile_1 As String = ""
        Public _zeile_2 As String = ""
        Public _zeile_3 As String = ""
        Public _zeile_4 As String = ""
        Public _zeile_5 As String = ""
        Public _zeile_6 As String = ""
        Public _zeile_7 As String = ""
        Public _titelVorgestellt As String = ""
        Public _vorname1 As String = ""
        Public _vorname2 As String = ""
        Public _vorname3 As String = ""
        Public _vorname4 As String = ""
        Public _titelZwischengestellt As String = ""
        Public _nachname As String = ""
        Public _namenZusatz As String = ""
        Public _titelNachgestellt As String = ""
        Public _firma As String = ""
        Public _ortZusatz As String = ""
        Public _weiler As String = ""
        Public _strasse As String = ""
        Public _hausNr As String = ""
        Public _briefanrede1Code As String = ""
        Public _briefanrede1 As String = ""
        Public _briefanrede2Zeile1 As String = ""
        Public _briefanrede2Zeile2 As String = ""
        Public _plz As String = ""
        Public _ort As String = ""
        Public _land As String = ""
        Public _laenderCode As String = ""
        Public _kopien As String = ""
        Public _banklagernd As String = ""
        Public _versandfaehig As String = ""
        Public _ablaufDatumAdresse As String = ""
        Public __nrpar00 As String = ""
        Public __SAREC00 As String = ""
    End Class
    ''' <summary>
    ''' Its element names keep the underscore (zeile_1, adressatzeile_1), unlike hauptAdresse.
    ''' Transform leaves this section exactly as read.
    ''' </summary>
    Public Class versandAdresse
        Public _status As String = ""
        Public _objektRefTyp As String = ""
        Public _objektRef As String = ""
        Public _zeile_1 As String = ""
        Public _zeile_2 As String = ""
        Public _zeile_3 As String = ""
        Public _zeile_4 As String = ""
        Public _zeile_5 As String = ""
        Public _zeile_6 As String = ""
        Public _zeile_7 As String = ""
        Public _adressatzeile_1 As String = ""
        Public _adressatzeile_2 As String = ""
        Public _adressatzeile_3 As String = ""
        Public _plz As String = ""
        Public _ort As String = ""
        Public _land As String = ""
        Public _kopien As String = ""
        Public _banklagernd As String = ""
        Public _versandfaehig As String = ""
        Public _ablaufDatumAdresse As String = ""
    End Class
    ''' <summary>
    ''' Read from result/resultContent/mitarbeiter. Transform does not alter it.
    ''' </summary>
    Public Class mitarbeiter
        Public _status As String = ""
        Public _nameMitarbeiter As String = ""
        Public _vornameMitarbeiter As String = ""
        Public _idMitarbeiter As String = ""
        Public _telMitarbeiter As String = ""
        Public _faxMitarbeiter As String = ""
        Public _emailMitarbeiter As String = ""
        Public _partnerNummerMitarbeiter As String = ""
        Public _partnerNummerBankEinheit As String = ""
        Public _ablaufDatumMitarbeiter As String = ""
    End Class
    ''' <summary>
    ''' Transform reformats _ablaufDatum, fills __SAREC00 and forces _produkt to numeric text;
    ''' len_vv then truncates four of its text fields.
    ''' </summary>
    Public Class vv
        Public _status As String = ""
        Public _objektRef As String = ""
        Public _nummer As String = ""
        Public _text As String = ""
        Public _bankEinheitId As String = ""
        Public _waehrung As String = ""
        Public _produkt As String = ""
        Public _kontoGruppe As String = ""
        Public _kontoTyp As String = ""
        Public _externeNr As String = ""
        Public _formatierteNr As String = ""
        Public _rubrik As String = ""
        Public _produktBezeichnung As String = ""
        Public _ausnahmeVI As String = ""
        Public _ablaufDatum As String = ""
        Public _PartnerNummer As String = ""
        Public __SAREC00 As String = ""
    End Class
    ''' <summary>
    ''' Read from result/resultState/state and result/resultState/error. Like resultHeader, its
    ''' fields stay Nothing when the section is missing.
    ''' </summary>
    Public Class resultState
        Public _status, _error As String
    End Class

    ''' <summary>
    ''' Each top-level section is read only if ExistsNode finds its element, and the six content
    ''' sections only inside an existing resultContent. The function always returns True: an absent
    ''' child element just yields "" because ReadSingleNode swallows the failure.
    ''' </summary>
    Public Function fill(ByRef doc As XmlDocument) As Boolean
        Dim result As Boolean = True

        ' Must be stored before the first ReadSingleNode or ExistsNode call below, since both run
        ' their XPath against _doc.
        _doc = doc

        _ResultName = ReadSingleNode(ROOTNODE + "/resultName")

        ' ExistsNode writes each found path to Form1.Log, so reading a full reply produces one log
        ' line per present section.
        If ExistsNode(ROOTNODE + "/resultHeader") Then
            HasResultHeader = True
            _ResultHeader._mandant = ReadSingleNode(ROOTNODE + "/resultHeader/mandant")
            _ResultHeader._Sprache = ReadSingleNode(ROOTNODE + "/resultHeader/sprache")
            _ResultHeader._userID = ReadSingleNode(ROOTNODE + "/resultHeader/userId")

        End If

        If ExistsNode(ROOTNODE + "/resultState") Then
            HasResultState = True
            _ResultState._status = ReadSingleNode(ROOTNODE + "/resultState/state")
            _ResultState._error = ReadSingleNode(ROOTNODE + "/resultState/error")
        End If


        ' The six content sections are checked independently, so a reply may carry any mix of
        ' them, for example both partnerNat and partnerJur.
        If ExistsNode(ROOTNODE + "/resultContent") Then
            HasResultContent = True

            If ExistsNode(ROOTNODE + "/resultContent/partnerNat") Then
                HasPartnerNat = True
                _ResultContent._partnerNat._ablaufDatum = ReadSingleNode(ROOTNODE + "/resultContent/partnerNat/ablaufDatum")
                _ResultContent._partnerNat._auslaenderstatus = ReadSingleNode(ROOTNODE + "/resultContent/partnerNat/auslaenderstatus")
                _ResultContent._partnerNat._beruf = ReadSingleNode(ROOTNODE + "/resultContent/partnerNat/beruf")
                _ResultContent._partnerNat._betreuerId = ReadSingleNode(ROOTNODE + "/resultContent/partnerNat/betreuerId")
                _ResultContent._partnerNat._domizilCode = ReadSingleNode(ROOTNODE + "/resultContent/partnerNat/domizilCode")
                _ResultContent._partnerNat._geburtsDatum = ReadSingleNode(ROOTNODE + "/resultContent/partnerNat/geburtsDatum")
                _ResultContent._partnerNat._kundenSegment = ReadSingleNode(ROOTNODE + "/resultContent/partnerNat/kundenSegment")
                _ResultContent._partnerNat._kurzname = ReadSingleNode(ROOTNODE + "/resultContent/partnerNat/kurzname")
                _ResultContent._partnerNat._name = ReadSingleNode(ROOTNODE + "/resultContent/partnerNat/name")
                _ResultContent._partnerNat._nationalitaet = ReadSingleNode(ROOTNODE + "/resultContent/partnerNat/nationalitaet")
                _ResultContent._partnerNat._partnerAbwicklungsformCode = ReadSingleNode(ROOTNODE + "/resultContent/partnerNat/partnerAbwicklungsformCode")
                _ResultContent._partnerNat._partnerNummer = ReadSingleNode(ROOTNODE + "/resultContent/partnerNat/partnerNummer")
                _ResultContent._partnerNat._sex = ReadSingleNode(ROOTNODE + "/resultContent/partnerNat/sex")
                _ResultContent._partnerNat._sprache = ReadSingleNode(ROOTNODE + "/resultContent/partnerNat/sprache")
                _ResultContent._partnerNat._status = ReadSingleNode(ROOTNODE + "/resultContent/partnerNat/status")
                _ResultContent._partnerNat._versandInstruktion = ReadSingleNode(ROOTNODE + "/resultContent/partnerNat/versandInstruktion")
                _ResultContent._partnerNat._vip = ReadSingleNode(ROOTNODE + "/resultContent/partnerNat/vip")
                _ResultContent._partnerNat._vorname = ReadSingleNode(ROOTNODE + "/resultContent/partnerNat/vorname")
                ' The element name starts with a lowercase a, while the field is _AngestelltenArt.
                _ResultContent._partnerNat._AngestelltenArt = ReadSingleNode(ROOTNODE + "/resultContent/partnerNat/angestelltenArt")
            End If

            If ExistsNode(ROOTNODE + "/resultContent/partnerJur") Then
                HasPartnerJur = True
                _ResultContent._partnerJur._ablaufDatum = ReadSingleNode(ROOTNODE + "/resultContent/partnerJur/ablaufDatum")
                _ResultContent._partnerJur._betreuerId = ReadSingleNode(ROOTNODE + "/resultContent/partnerJur/betreuerId")
                _ResultContent._partnerJur._branche = ReadSingleNode(ROOTNODE + "/resultContent/partnerJur/branche")
                _ResultContent._partnerJur._domizilCode = ReadSingleNode(ROOTNODE + "/resultContent/partnerJur/domizilCode")
                _ResultContent._partnerJur._handelRegDatum = ReadSingleNode(ROOTNODE + "/resultContent/partnerJur/handelRegDatum")
                _ResultContent._partnerJur._handelRegOrt = ReadSingleNode(ROOTNODE + "/resultContent/partnerJur/handelRegOrt")
                _ResultContent._partnerJur._kundenSegment = ReadSingleNode(ROOTNODE + "/resultContent/partnerJur/kundenSegment")
                _ResultContent._partnerJur._kurzname = ReadSingleNode(ROOTNODE + "/resultContent/partnerJur/kurzname")
                _ResultContent._partnerJur._name = ReadSingleNode(ROOTNODE + "/resultContent/partnerJur/name")
                _ResultContent._partnerJur._nationalitaet = ReadSingleNode(ROOTNODE + "/resultContent/partnerJur/nationalitaet")
                _ResultContent._partnerJur._partnerAbwicklungsformCode = ReadSingleNode(ROOTNODE + "/resultContent/partnerJur/partnerAbwicklungsformCode")
                _ResultContent._partnerJur._partnerNummer = ReadSingleNode(ROOTNODE + "/resultContent/partnerJur/partnerNummer")
                _ResultContent._partnerJur._sprache = ReadSingleNode(ROOTNODE + "/resultContent/partnerJur/sprache")
                _ResultContent._partnerJur._status = ReadSingleNode(ROOTNODE + "/resultContent/partnerJur/status")
                _ResultContent._partnerJur._versandInstruktion = ReadSingleNode(ROOTNODE + "/resultContent/partnerJur/versandInstruktion")
            End If

            If ExistsNode(ROOTNODE + "/resultContent/hauptAdresse") Then
                HasHauptadresse = True
                _ResultContent._hauptAdresse._ablaufDatumAdresse = ReadSingleNode(ROOTNODE + "/resultContent/hauptAdresse/ablaufDatumAdresse")
                _ResultContent._hauptAdresse._banklagernd = ReadSingleNode(ROOTNODE + "/resultContent/hauptAdresse/banklagernd")
                _ResultContent._hauptAdresse._briefanrede1 = ReadSingleNode(ROOTNODE + "/resultContent/hauptAdresse/briefanrede1")
                _ResultContent._hauptAdresse._briefanrede1Code = ReadSingleNode(ROOTNODE + "/resultContent/hauptAdresse/briefanrede1Code")
                _ResultContent._hauptAdresse._briefanrede2Zeile1 = ReadSingleNode(ROOTNODE + "/resultContent/hauptAdresse/briefanrede2Zeile1")
                _ResultContent._hauptAdresse._briefanrede2Zeile2 = ReadSingleNode(ROOTNODE + "/resultContent/hauptAdresse/briefanrede2Zeile2")
                _ResultContent._hauptAdresse._firma = ReadSingleNode(ROOTNODE + "/resultContent/hauptAdresse/firma")
                _ResultContent._hauptAdresse._hausNr = ReadSingleNode(ROOTNODE + "/resultContent/hauptAdresse/hausNr")
                _ResultContent._hauptAdresse._kopien = ReadSingleNode(ROOTNODE + "/resultContent/hauptAdresse/kopien")
                _ResultContent._hauptAdresse._laenderCode = ReadSingleNode(ROOTNODE + "/resultContent/hauptAdresse/laenderCode")
                _ResultContent._hauptAdresse._land = ReadSingleNode(ROOTNODE + "/resultContent/hauptAdresse/land")
                _ResultContent._hauptAdresse._nachname = ReadSingleNode(ROOTNODE + "/resultContent/hauptAdresse/nachname")
                _ResultContent._hauptAdresse._namenZusatz = ReadSingleNode(ROOTNODE + "/resultContent/hauptAdresse/namenZusatz")
                ' The element here is objektRefNr, not objektRef as in versandAdresse and vv.
                ' Transform refuses an empty value.
                _ResultContent._hauptAdresse._objektRef = ReadSingleNode(ROOTNODE + "/resultContent/hauptAdresse/objektRefNr")
                _ResultContent._hauptAdresse._ort = ReadSingleNode(ROOTNODE + "/resultContent/hauptAdresse/ort")
                _ResultContent._hauptAdresse._ortZusatz = ReadSingleNode(ROOTNODE + "/resultContent/hauptAdresse/ortZusatz")
                _ResultContent._hauptAdresse._plz = ReadSingleNode(ROOTNODE + "/resultContent/hauptAdresse/plz")
                _ResultContent._hauptAdresse._status = ReadSingleNode(ROOTNODE + "/resultContent/hauptAdresse/status")
                _ResultContent._hauptAdresse._strasse = ReadSingleNode(ROOTNODE + "/resultContent/hauptAdresse/strasse")
                _ResultContent._hauptAdresse._titelNachgestellt = ReadSingleNode(ROOTNODE + "/resultContent/hauptAdresse/titelNachgestellt")
                _ResultContent._hauptAdresse._titelVorgestellt = ReadSingleNode(ROOTNODE + "/resultContent/hauptAdresse/titelVorgestellt")
                _ResultContent._hauptAdresse._titelZwischengestellt = ReadSingleNode(ROOTNODE + "/resultContent/hauptAdresse/titelZwischengestellt")
                _ResultContent._hauptAdresse._versandfaehig = ReadSingleNode(ROOTNODE + "/resultContent/hauptAdresse/versandfaehig")
                _ResultContent._hauptAdresse._vorname1 = ReadSingleNode(ROOTNODE + "/resultContent/hauptAdresse/vorname1")
                _ResultContent._hauptAdresse._vorname2 = ReadSingleNode(ROOTNODE + "/resultContent/hauptAdresse/vorname2")
                _ResultContent._hauptAdresse._vorname3 = ReadSingleNode(ROOTNODE + "/resultContent/hauptAdresse/vorname3")
                _ResultContent._hauptAdresse._vorname4 = ReadSingleNode(ROOTNODE + "/resultContent/hauptAdresse/vorname4")
                _ResultContent._hauptAdresse._weiler = ReadSingleNode(ROOTNODE + "/resultContent/hauptAdresse/weiler")
                _ResultContent._hauptAdresse._zeile_1 = ReadSingleNode(ROOTNODE + "/resultContent/hauptAdresse/zeile1")
                _ResultContent._hauptAdresse._zeile_2 = ReadSingleNode(ROOTNODE + "/resultContent/hauptAdresse/zeile2")
                _ResultContent._hauptAdresse._zeile_3 = ReadSingleNode(ROOTNODE + "/resultContent/hauptAdresse/zeile3")
                _ResultContent._hauptAdresse._zeile_4 = ReadSingleNode(ROOTNODE + "/resultContent/hauptAdresse/zeile4")
                _ResultContent._hauptAdresse._zeile_5 = ReadSingleNode(ROOTNODE + "/resultContent/hauptAdresse/zeile5")
                _ResultContent._hauptAdresse._zeile_6 = ReadSingleNode(ROOTNODE + "/resultContent/hauptAdresse/zeile6")
                _ResultContent._hauptAdresse._zeile_7 = ReadSingleNode(ROOTNODE + "/resultContent/hauptAdresse/zeile7")
            End If

            If ExistsNode(ROOTNODE + "/resultContent/versandAdresse") Then
                HasVersandadresse = True
                _ResultContent._versandAdresse._ablaufDatumAdresse = ReadSingleNode(ROOTNODE + "/resultContent/versandAdresse/ablaufDatumAdresse")
                ' versandAdresse element names use an underscore before the digit, unlike the
                ' zeile1 form read for hauptAdresse.
                _ResultContent._versandAdresse._adressatzeile_1 = ReadSingleNode(ROOTNODE + "/resultContent/versandAdresse/adressatzeile_1")
                _ResultContent._versandAdresse._adressatzeile_2 = ReadSingleNode(ROOTNODE + "/resultContent/versandAdresse/adressatzeile_2")
                _ResultContent._versandAdresse._adressatzeile_3 = ReadSingleNode(ROOTNODE + "/resultContent/versandAdresse/adressatzeile_3")
                _ResultContent._versandAdresse._banklagernd = ReadSingleNode(ROOTNODE + "/resultContent/versandAdresse/banklagernd")
                _ResultContent._versandAdresse._kopien = ReadSingleNode(ROOTNODE + "/resultContent/versandAdresse/kopien")
                _ResultContent._versandAdresse._land = ReadSingleNode(ROOTNODE + "/resultContent/versandAdresse/land")
                _ResultContent._versandAdresse._objektRef = ReadSingleNode(ROOTNODE + "/resultContent/versandAdresse/objektRef")
                _ResultContent._versandAdresse._objektRefTyp = ReadSingleNode(ROOTNODE + "/resultContent/versandAdresse/objektRefTyp")
                _ResultContent._versandAdresse._ort = ReadSingleNode(ROOTNODE + "/resultContent/versandAdresse/ort")
                _ResultContent._versandAdresse._plz = ReadSingleNode(ROOTNODE + "/resultContent/versandAdresse/plz")
                _ResultContent._versandAdresse._status = ReadSingleNode(ROOTNODE + "/resultContent/versandAdresse/status")
                _ResultContent._versandAdresse._versandfaehig = ReadSingleNode(ROOTNODE + "/resultContent/versandAdresse/versandfaehig")
                _ResultContent._versandAdresse._zeile_1 = ReadSingleNode(ROOTNODE + "/resultContent/versandAdresse/zeile_1")
                _ResultContent._versandAdresse._zeile_2 = ReadSingleNode(ROOTNODE + "/resultContent/versandAdresse/zeile_2")
                _ResultContent._versandAdresse._zeile_3 = ReadSingleNode(ROOTNODE + "/resultContent/versandAdresse/zeile_3")
                _ResultContent._versandAdresse._zeile_4 = ReadSingleNode(ROOTNODE + "/resultContent/versandAdresse/zeile_4")
                _ResultContent._versandAdresse._zeile_5 = ReadSingleNode(ROOTNODE + "/resultContent/versandAdresse/zeile_5")
                _ResultContent._versandAdresse._zeile_6 = ReadSingleNode(ROOTNODE + "/resultContent/versandAdresse/zeile_6")
                _ResultContent._versandAdresse._zeile_7 = ReadSingleNode(ROOTNODE + "/resultContent/versandAdresse/zeile_7")
            End If

            If ExistsNode(ROOTNODE + "/resultContent/mitarbeiter") Then
                HasMitarbeiter = True
                _ResultContent._mitarbeiter._ablaufDatumMitarbeiter = ReadSingleNode(ROOTNODE + "/resultContent/mitarbeiter/ablaufDatumMitarbeiter")
                _ResultContent._mitarbeiter._emailMitarbeiter = ReadSingleNode(ROOTNODE + "/resultContent/mitarbeiter/emailMitarbeiter")
                _ResultContent._mitarbeiter._faxMitarbeiter = ReadSingleNode(ROOTNODE + "/resultContent/mitarbeiter/faxMitarbeiter")
                _ResultContent._mitarbeiter._idMitarbeiter = ReadSingleNode(ROOTNODE + "/resultContent/mitarbeiter/idMitarbeiter")
                _ResultContent._mitarbeiter._nameMitarbeiter = ReadSingleNode(ROOTNODE + "/resultContent/mitarbeiter/nameMitarbeiter")
                _ResultContent._mitarbeiter._partnerNummerBankEinheit = ReadSingleNode(ROOTNODE + "/resultContent/mitarbeiter/partnerNummerBankEinheit")
                _ResultContent._mitarbeiter._partnerNummerMitarbeiter = ReadSingleNode(ROOTNODE + "/resultContent/mitarbeiter/partnerNummerMitarbeiter")
                _ResultContent._mitarbeiter._status = ReadSingleNode(ROOTNODE + "/resultContent/mitarbeiter/status")
                _ResultContent._mitarbeiter._telMitarbeiter = ReadSingleNode(ROOTNODE + "/resultContent/mitarbeiter/telMitarbeiter")
                _ResultContent._mitarbeiter._vornameMitarbeiter = ReadSingleNode(ROOTNODE + "/resultContent/mitarbeiter/vornameMitarbeiter")
            End If

            If ExistsNode(ROOTNODE + "/resultContent/vv") Then
                HasVV = True
                _ResultContent._vv._ablaufDatum = ReadSingleNode(ROOTNODE + "/resultContent/vv/ablaufDatum")
                _ResultContent._vv._ausnahmeVI = ReadSingleNode(ROOTNODE + "/resultContent/vv/ausnahmeVI")
                _ResultContent._vv._bankEinheitId = ReadSingleNode(ROOTNODE + "/resultContent/vv/bankEinheitId")
                _ResultContent._vv._externeNr = ReadSingleNode(ROOTNODE + "/resultContent/vv/externeNr")
                _ResultContent._vv._formatierteNr = ReadSingleNode(ROOTNODE + "/resultContent/vv/formatierteNr")
                _ResultContent._vv._kontoGruppe = ReadSingleNode(ROOTNODE + "/resultContent/vv/kontoGruppe")
                _ResultContent._vv._kontoTyp = ReadSingleNode(ROOTNODE + "/resultContent/vv/kontoTyp")
                _ResultContent._vv._nummer = ReadSingleNode(ROOTNODE + "/resultContent/vv/nummer")
                _ResultContent._vv._objektRef = ReadSingleNode(ROOTNODE + "/resultContent/vv/objektRef")
                _ResultContent._vv._produkt = ReadSingleNode(ROOTNODE + "/resultContent/vv/produkt")
                _ResultContent._vv._produktBezeichnung = ReadSingleNode(ROOTNODE + "/resultContent/vv/produktBezeichnung")
                _ResultContent._vv._rubrik = ReadSingleNode(ROOTNODE + "/resultContent/vv/rubrik")
                _ResultContent._vv._status = ReadSingleNode(ROOTNODE + "/resultContent/vv/status")
                _ResultContent._vv._text = ReadSingleNode(ROOTNODE + "/resultContent/vv/text")
                _ResultContent._vv._waehrung = ReadSingleNode(ROOTNODE + "/resultContent/vv/waehrung")
                ' The element partnerNummer fills the field _PartnerNummer, which is spelled with
                ' a capital P.
                _ResultContent._vv._PartnerNummer = ReadSingleNode(ROOTNODE + "/resultContent/vv/partnerNummer")
            End If

        End If

        ' result is never changed from True, so callers cannot detect missing sections here; they
        ' check the Has flags instead.
        Return result

    End Function

    ''' <summary>
    ''' Returns the text of the first node the XPath selects, or "" when it selects nothing or
    ''' fails.
    ''' </summary>
    Private Function ReadSingleNode(ByVal NodeNameXML As String) As String
        Dim result As String = ""
        Try
            ' A path that matches nothing makes SelectSingleNode return Nothing, and reading
            ' InnerText then throws. The empty Catch turns that, and any XPath error, into "". For
            ' an element with children, InnerText joins all descendant text.
            result = _doc.SelectSingleNode(NodeNameXML).InnerText
        Catch ex As Exception

        End Try

        Return result
    End Function

    ''' <summary>
    ''' Returns True only when the XPath selects a node.
    ''' </summary>
    Private Function ExistsNode(ByVal NodeNameXML As String) As Boolean
        'Prüfe ob eine Node mit NodeNameXML existiert
        Try

            ' If this throws (an invalid path, or _doc not yet set), the Catch logs the message.
            ' The function then ends without a Return, so VB gives back the Boolean default,
            ' False.
            Dim ResultNode As XmlNode = _doc.SelectSingleNode(NodeNameXML)
            If ResultNode Is Nothing Then
                'Kein name
                Return False
            Else
                Form1.Log("Exists: " + NodeNameXML)
                Return True
            End If

        Catch ex As Exception
            Form1.Log(ex.Message)
        End Try
    End Function


    ' ''================================================================================================================
    Private Function Transform_title(ByVal s_av_code As String, ByVal TitelArt As String) As String
        '' ''================================================================================================================

        Dim result As String = ""

        ' Looks up the table number for a title code. TitelArt picks the table: "Vorgestellt" uses
        ' etxttv, "Zwischengestellt" uses etxttz, "Nachgestellt" uses etxttn, each limited to
        ' SAREC00 = 2. The result is the titleCode of the last non-null matching row, or "" when
        ' no row matches.
        Dim da As New System.Data.SqlClient.SqlDataAdapter
        Dim ds As New System.Data.DataSet
        Dim intCount As Integer

        ' The Fill calls sit before the Try, so a database error here propagates to the caller
        ' (Transform's outer Catch) instead of producing "9". Any other TitelArt leaves ds with no
        ' tables; ds.Tables(0) below then throws, and the function logs and returns "9".
        Select Case TitelArt
            Case "Vorgestellt"
                da = New Data.SqlClient.SqlDataAdapter("Select NRTTV00 AS titleCode from  etxttv where BETTV00 = @code AND SAREC00 = 2", sConnectionString_edoka)
                ' If(s_av_code, "") passes "" instead of Nothing, so the parameter always carries
                ' a value.
                da.SelectCommand.Parameters.AddWithValue("@code", If(s_av_code, ""))
                da.Fill(ds, "etxttv")
            Case "Zwischengestellt"
                da = New Data.SqlClient.SqlDataAdapter("Select NRTTZ00 AS titleCode from  etxttz where BETTZ00 = @code AND SAREC00 = 2", sConnectionString_edoka)
                da.SelectCommand.Parameters.AddWithValue("@code", If(s_av_code, ""))
                ' The DataSet table name differs from the SQL table, but only Tables(0) is read,
                ' so the name has no effect.
                da.Fill(ds, "etxtt")
            Case "Nachgestellt"
                da = New Data.SqlClient.SqlDataAdapter("Select NRTTN00 AS titleCode from  etxttn where BETTN00 = @code AND SAREC00 = 2", sConnectionString_edoka)
                da.SelectCommand.Parameters.AddWithValue("@code", If(s_av_code, ""))
                da.Fill(ds, "etxtt")
        End Select

        Try
            ' There is no Exit For, so among several matching rows the last non-null one wins. For
            ' example, rows "1", DBNull, "3" give "3".
            For intCount = 0 To ds.Tables(0).Rows.Count - 1
                If Not ds.Tables(0).Rows(intCount)("titleCode") Is DBNull.Value Then
                    ' Option Strict Off lets the database value convert to String implicitly.
                    result = ds.Tables(0).Rows(intCount)("titleCode")
                End If
            Next

            Return result
        Catch ex As Exception
            Form1.Log("Fehler Transform_title " + ex.Message + " - Code: " + s_av_code + " Titel Art: " + TitelArt)
            Return "9"
        Finally
            ' Finally runs on both the Return path and the Catch path, so both objects are
            ' disposed either way.
            ds.Dispose()
            da.Dispose()

        End Try


    End Function

    '' ''================================================================================================================
    Private Function Transform_sex(ByVal s_av_code As String) As String
        '' ''================================================================================================================

        Dim result As String = "9"

        ' Maps a sex code through etxsex (avcode to nrsex00). result starts at "9", so no matching
        ' row, only null values, or a failed query all give "9". Here Fill is inside the Try, and
        ' as in Transform_title the last non-null row wins.
        Dim da As New System.Data.SqlClient.SqlDataAdapter("Select * from  etxsex where avcode = @code", sConnectionString_edoka)
        da.SelectCommand.Parameters.AddWithValue("@code", If(s_av_code, ""))
        Dim ds As New System.Data.DataSet
        Dim intCount As Integer

        Try
            da.Fill(ds, "etxsex")
            For intCount = 0 To ds.Tables(0).Rows.Count - 1
                If Not ds.Tables(0).Rows(intCount)("nrsex00") Is DBNull.Value Then
                    result = ds.Tables(0).Rows(intCount)("nrsex00")
                End If
            Next

            Return result
        Catch ex As Exception
            Form1.Log("Fehler Transform_sex " + ex.Message + " - Code: " + s_av_code)
            Return "9"
        Finally
            ds.Dispose()
            da.Dispose()

        End Try


    End Function

    '' ''================================================================================================================
    Private Function Transform_generic(ByVal field As String, ByVal s_av_code As String) As String
        '' ''================================================================================================================

        Dim result As String = ""

        ' Uses av_Partner_Mapping as a key/value table: Element names the mapping, Wert1 is the
        ' incoming code and Wert2 is the result. For example, if Element "X" and code "A" match
        ' rows with Wert2 DBNull and then "7", the result is "7". No match and a database error
        ' both give "", so callers cannot tell them apart.
        Dim da As New System.Data.SqlClient.SqlDataAdapter("Select Wert2 from av_Partner_Mapping where Element = @element and Wert1 = @code", sConnectionString_edoka)
        da.SelectCommand.Parameters.AddWithValue("@element", If(field, ""))
        da.SelectCommand.Parameters.AddWithValue("@code", If(s_av_code, ""))
        Dim ds As New System.Data.DataSet
        Dim intCount As Integer

        Try
            da.Fill(ds, "av_Partner_Mapping")
            For intCount = 0 To ds.Tables(0).Rows.Count - 1
                If Not ds.Tables(0).Rows(intCount)("wert2") Is DBNull.Value Then
                    result = ds.Tables(0).Rows(intCount)("wert2")
                    ' Exit For makes the first non-null Wert2 win, unlike Transform_title and
                    ' Transform_sex, where the last one wins.
                    Exit For
                End If
            Next

            Return result
        Catch ex As Exception
            Form1.Log("Fehler Transform_Generic " + ex.Message + " - Code: " + s_av_code + " - Field: " + field)
            Return ""
        Finally
            ds.Dispose()
            da.Dispose()

        End Try


    End Function


''' <summary>
''' Reorders eight-character yyyymmdd text by position into dd.mm.yyyy: characters 7–8, then 5–6,
''' then 1–4, joined with dots. The length is not checked, so "123456" becomes "56.56.1234".
''' </summary>
Private Function TransformDate(ByVal indate As String, ByVal DefaultValue As String) As String

    Dim Outdate As String = ""

    ' VB treats Nothing as equal to "", so Nothing also takes DefaultValue. Every caller here
    ' passes "" as the default, so "00000000", "" and Nothing all end up as "".
    If indate = "00000000" Or indate = "" Then
        indate = DefaultValue
    End If

    Try
        If indate <> "" Then

            Outdate = Right(indate, 2) + "." + Mid(indate, 5, 2) + "." + Left(indate, 4)
        End If
    Catch ex As Exception
        Outdate = ""
    End Try

    Return Outdate

End Function
''' <summary>
''' Handles two input shapes. Text containing a dot is converted to a date with the current culture
''' and its year is returned. Any other text returns its first four characters, for example
''' "12345678" gives "1234", and "" gives "0000". Dotted text that does not convert throws and
''' yields "".
''' </summary>
Public Function TransformDatetoYear(ByVal indate As String) As String
    Dim result As String

    Try
        ' InStr returns the position of the dot, and any non-zero position converts to True.
        If InStr(indate, ".", CompareMethod.Text) Then
            result = Year(indate)
        Else
            result = Left(indate, 4)
            If result = "" Then
                result = "0000"
            End If
        End If
    Catch ex As Exception
        result = ""
    End Try

    Return result
End Function

    ''' <summary>
    ''' Maps a country code (cdlnd02) to its number (nrlnd00) in the Land table, taking the first
    ''' non-null row. "756" is kept when nothing matches, all values are null, or the query fails,
    ''' so the result is "" only if the table itself stores "".
    ''' </summary>
    Public Function TransformLand(ByVal inland As String) As String

        Dim result = "756"

        Dim da As New System.Data.SqlClient.SqlDataAdapter("Select nrlnd00 from Land where cdlnd02 = @land", sConnectionString_edoka)
        da.SelectCommand.Parameters.AddWithValue("@land", If(inland, ""))
        Dim ds As New System.Data.DataSet
        Dim intCount As Integer

        Try
            da.Fill(ds, "land")
            For intCount = 0 To ds.Tables(0).Rows.Count - 1
                If Not ds.Tables(0).Rows(intCount)("nrlnd00") Is DBNull.Value Then
                    result = ds.Tables(0).Rows(intCount)("nrlnd00")
                    Exit For
                End If
            Next

        Catch ex As Exception
            Form1.Log("Fehler TransformLand " + ex.Message + " - Code: " + inland)
            result = "756"
        Finally
            ds.Dispose()
            da.Dispose()

        End Try

        Return result
    End Function
    ''' <summary>
    ''' Must run after fill, because it relies on the Has flags and the values fill read. It
    ''' rewrites fields in place, so a second call would map already-mapped values again. It has no
    ''' declared return type and returns the Boolean as Object: True, or False when a step throws.
    ''' Steps completed before that exception stay applied.
    ''' </summary>
    Public Function Transform()

        Dim result = True

        Try

            ' Without resultContent there is nothing to transform, and the result stays True.
            If HasResultContent Then

                If HasPartnerNat Then
                    ' An empty short name is built from the first and last name. With _vorname "X"
                    ' and _name "Y" it becomes "X Y"; with both empty it becomes a single space.
                    If _ResultContent._partnerNat._kurzname = "" Then
                        _ResultContent._partnerNat._kurzname = _ResultContent._partnerNat._vorname + " " + _ResultContent._partnerNat._name
                    End If
                    _ResultContent._partnerNat._ablaufDatum = TransformDate(_ResultContent._partnerNat._ablaufDatum, "")
                    ' Both lookups take _versandInstruktion as input under two different mapping
                    ' elements. The original instruction value itself is kept.
                    _ResultContent._partnerNat.__CDVIG00 = Transform_generic("cardone2CDVIG00", _ResultContent._partnerNat._versandInstruktion)
                    _ResultContent._partnerNat.__SAVRS00 = Transform_generic("cardone2SAVRS00", _ResultContent._partnerNat._versandInstruktion)
                    ' These fields are set to fixed values whatever the reply contained;
                    ' _betreuerId and _sprache below are handled the same way.
                    _ResultContent._partnerNat._auslaenderstatus = "0"
                    _ResultContent._partnerNat._sex = Transform_sex(_ResultContent._partnerNat._sex)
                    ' __SAREC00 is looked up from the reply's status code, before the line below
                    ' replaces _status with its mapped value.
                    _ResultContent._partnerNat.__SAREC00 = Transform_generic("cardone2SAREC00", _ResultContent._partnerNat._status)
                    _ResultContent._partnerNat._status = Transform_generic("cardone2saldiert", _ResultContent._partnerNat._status)
                    ' The year comes from the raw _geburtsDatum, which normally takes the
                    ' first-four-characters branch. The formatted date goes to __DMGEB00, so
                    ' _geburtsDatum itself keeps the reply's form.
                    _ResultContent._partnerNat.__DMGEBJJ = TransformDatetoYear(_ResultContent._partnerNat._geburtsDatum)
                    _ResultContent._partnerNat.__DMGEB00 = TransformDate(_ResultContent._partnerNat._geburtsDatum, "")
                    _ResultContent._partnerNat._betreuerId = "0"
                    ' An empty code becomes "0" without a lookup, while a non-empty code that Land
                    ' does not know becomes "756" through TransformLand's fallback. For example,
                    ' "" gives "0" and an unmatched "ZZ" gives "756".
                    If _ResultContent._partnerNat._domizilCode = "" Then
                        _ResultContent._partnerNat._domizilCode = "0"
                    Else
                        _ResultContent._partnerNat._domizilCode = TransformLand(_ResultContent._partnerNat._domizilCode)
                    End If
                    ' The nationality number goes to __NRNAT01, and _nationalitaet keeps the
                    ' reply's code. Empty maps to "0" in the same way as the domicile.
                    If _ResultContent._partnerNat._nationalitaet = "" Then
                        _ResultContent._partnerNat.__NRNAT01 = "0"
                    Else
                        _ResultContent._partnerNat.__NRNAT01 = TransformLand(_ResultContent._partnerNat._nationalitaet)
                    End If
                    _ResultContent._partnerNat._sprache = "1"

                End If

                ' Unlike partnerNat there is no short-name fallback, and _status is never
                ' remapped, so __SAREC00 is looked up from the original status.
                If HasPartnerJur Then
                    _ResultContent._partnerJur.__CDVIG00 = Transform_generic("cardone2CDVIG00", _ResultContent._partnerJur._versandInstruktion)
                    _ResultContent._partnerJur.__SAVRS00 = Transform_generic("cardone2SAVRS00", _ResultContent._partnerJur._versandInstruktion)
                    ' The register date feeds both the formatted date and the year field;
                    ' _handelRegDatum itself is left raw.
                    _ResultContent._partnerJur.__DMGRD00 = TransformDate(_ResultContent._partnerJur._handelRegDatum, "")
                    _ResultContent._partnerJur.__DMGRDJJ = TransformDatetoYear(_ResultContent._partnerJur._handelRegDatum)
                    _ResultContent._partnerJur.__SAREC00 = Transform_generic("cardone2SAREC00", _ResultContent._partnerJur._status)
                    If _ResultContent._partnerJur._domizilCode = "" Then
                        _ResultContent._partnerJur._domizilCode = "0"
                    Else
                        _ResultContent._partnerJur._domizilCode = TransformLand(_ResultContent._partnerJur._domizilCode)
                    End If
                    If _ResultContent._partnerJur._nationalitaet = "" Then
                        _ResultContent._partnerJur.__NRNAT01 = "0"
                    Else
                        _ResultContent._partnerJur.__NRNAT01 = TransformLand(_ResultContent._partnerJur._nationalitaet)
                    End If

                    _ResultContent._partnerJur._sprache = "1"
                    _ResultContent._partnerJur.__SAREC00 = Transform_generic("cardone2SAREC00", _ResultContent._partnerJur._status)
                End If

                If HasHauptadresse Then
                    _ResultContent._hauptAdresse.__SAREC00 = Transform_generic("cardone2sarec00", _ResultContent._hauptAdresse._status)
                    _ResultContent._hauptAdresse._versandfaehig = Transform_generic("cardone2CDVSA00", _ResultContent._hauptAdresse._versandfaehig)
                    ' TransformLand returns "756" for an empty or unmatched code. The empty check
                    ' at the next If therefore applies only when the Land table itself yields "".
                    _ResultContent._hauptAdresse._laenderCode = TransformLand(_ResultContent._hauptAdresse._laenderCode)
                    ' Transform_title runs its Fill outside its Try, so a database failure here
                    ' reaches the outer Catch and makes Transform return False.
                    _ResultContent._hauptAdresse._titelVorgestellt = Transform_title(_ResultContent._hauptAdresse._titelVorgestellt, "Vorgestellt")
                    _ResultContent._hauptAdresse._titelZwischengestellt = Transform_title(_ResultContent._hauptAdresse._titelZwischengestellt, "Zwischengestellt")
                    If _ResultContent._hauptAdresse._laenderCode = "" Then
                        ' Option Strict Off converts the integer literal to the string "756".
                        _ResultContent._hauptAdresse._laenderCode = 756
                    End If
                    _ResultContent._hauptAdresse.__nrpar00 = _ResultContent._hauptAdresse._objektRef
                    If _ResultContent._hauptAdresse.__nrpar00 = "" Then
                        ' This exception goes to the outer Catch, which logs it and returns False.
                        ' The versandfaehig default below and the vv section are then skipped.
                        Throw New Exception("Referenz zu Partner nicht gefunden")
                    End If
                    ' Transform_generic returns "" both for no match and for an error, and either
                    ' case is stored as "0".
                    If _ResultContent._hauptAdresse._versandfaehig = "" Then
                        _ResultContent._hauptAdresse._versandfaehig = "0"
                    End If
                End If

                ' The Versandadresse and Mitarbeiter sections get no transformation; their values
                ' stay as fill read them.
                If HasVersandadresse Then
                End If

                If HasMitarbeiter Then
                End If

                If HasVV Then
                    ' Only _ablaufDatum, __SAREC00 and _produkt are changed here before len_vv
                    ' truncates the text fields.
                    _ResultContent._vv._ablaufDatum = TransformDate(_ResultContent._vv._ablaufDatum, "")
                    _ResultContent._vv.__SAREC00 = Transform_generic("cardone2sarec00", _ResultContent._vv._status)
                    Try
                        ' With Option Strict Off, assigning the String to an Integer converts it.
                        ' Empty or non-numeric text throws, and the inner Catch handles it so
                        ' Transform continues. Text that converts is kept unchanged.
                        Dim dummy As Integer = _ResultContent._vv._produkt
                    Catch ex As Exception
                        ' The integer 0 is stored in the String field as "0".
                        _ResultContent._vv._produkt = 0
                        Form1.Log("Warnung: VV, <Produkt> ist nicht numerisch order leer, es wurde 0 verwendet")
                    End Try

                    ' Its Boolean result is ignored; len_vv catches its own errors, so it never
                    ' ends Transform.
                    len_vv()
                End If

            End If

        Catch ex As Exception
            ' Any step above that throws ends all remaining transformations, and the message goes
            ' to Form1.Log.
            Form1.Log("Fehler bei Transformation: " + ex.Message)
            result = False
        End Try

        Return result
    End Function

    ''' <summary>
    ''' Truncates four vv fields: _externeNr and _formatierteNr to 16 characters,
    ''' _produktBezeichnung and _text to 35. Left returns shorter strings unchanged and "" for
    ''' Nothing; for example, a 20-character _externeNr keeps its first 16. The function always
    ''' returns True, and its Catch only logs.
    ''' </summary>
    Public Function len_vv() As Boolean
        Dim result As Boolean = True
        Try
            _ResultContent._vv._externeNr = Left(_ResultContent._vv._externeNr, 16)
            _ResultContent._vv._formatierteNr = Left(_ResultContent._vv._formatierteNr, 16)
            _ResultContent._vv._produktBezeichnung = Left(_ResultContent._vv._produktBezeichnung, 35)
            _ResultContent._vv._text = Left(_ResultContent._vv._text, 35)
        Catch ex As Exception
            Form1.Log("Error VV, Länge aufbereiten: " + ex.Message)
        End Try

        Return result
    End Function

End Class

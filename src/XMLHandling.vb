' Reads an XML document from a file or a string into the shared Stammdaten object Stamm1 and then
' checks its content. Load first runs the file through a validating reader. That reader's callback
' clears the module-level flag _validationSuccess on any validation event, and only a passing file
' is parsed into an XmlDocument and handed to Stamm1.fill. Import skips the validation pass and
' parses the string directly. Both methods log progress through Form1.Log and turn any exception
' into a False result. Stamm1 is replaced on every call that reaches parsing, even when the call
' then returns False.
Imports System.Xml

Module XMLHandling

    ''' <summary>
    ''' Shared by IsValid and ValidationCallback: IsValid sets it True before reading and the
    ''' callback sets it False, so its value only means something right after a read pass.
    ''' </summary>
    Private _validationSuccess As Boolean

    ''' <summary>
    ''' After a failed Load or Import this can hold the partly filled object from that call, or the
    ''' previous object if parsing never started.
    ''' </summary>
    Public Stamm1 As Stammdaten

    ''' <summary>
    ''' Returns True only if the file is valid, fills Stamm1 and has a result header; for
    ''' PartnerNat, a partner number and an adviser ID are also required.
    ''' </summary>
    Public Function Load(ByVal xmlImportFile As System.IO.FileInfo) As Boolean

        ' Each later stage runs only while bSuccess is still True, so the first failure skips
        ' everything after it.
        Dim bSuccess As Boolean = True
        Dim xmlDocument As XmlDocument

        Try

            If Not IsValid(xmlImportFile) Then
                Form1.Log("XML File NOT Valid")
                bSuccess = False
            Else
                Form1.Log("XML File Valid")
            End If

            If bSuccess Then
                xmlDocument = New XmlDocument
                ' With no resolver, loading cannot fetch external entities or DTDs.
                xmlDocument.XmlResolver = Nothing
                xmlDocument.Load(xmlImportFile.FullName)
                Stamm1 = New Stammdaten
                If Not Stamm1.fill(xmlDocument) Then
                    Form1.Log("Fehler beim Einlesen des XML")
                    bSuccess = False
                End If
            End If

            If bSuccess Then
                Form1.Log("Validierung START")

                If Not Stamm1.HasResultHeader Then
                    bSuccess = False
                    Form1.Log("Kein ResultHeader in XML vorhanden")
                End If

                ' The two checks run independently, so a PartnerNat section missing both values
                ' logs two errors. Either failure clears HasPartnerNat.
                If bSuccess And Stamm1.HasPartnerNat Then
                    If Stamm1._ResultContent._partnerNat._partnerNummer = "" Then
                        Stamm1.HasPartnerNat = False
                        bSuccess = False
                        Form1.Log("Fehler in PartnerNat, keine Partnernummer")
                    End If
                    If Stamm1._ResultContent._partnerNat._betreuerId = "" Then
                        Stamm1.HasPartnerNat = False
                        bSuccess = False
                        Form1.Log("Fehler in PartnerNat, keine BetreuerID")
                    End If
                End If

                If bSuccess And Stamm1.HasVV Then
                End If

                If bSuccess Then
                    Form1.Log("Validierung ENDE OK")
                Else
                    Form1.Log("Validierung ENDE NOK")
                End If
            End If

        Catch ex As Exception
            ' Any exception from validation, parsing or fill ends here and only its message is
            ' logged.
            Form1.Log("Error Load: " & ex.Message)
            bSuccess = False
        End Try

        Return bSuccess
    End Function

    ''' <summary>
    ''' Unlike Load, Import has no validation pass and no PartnerNat checks; only fill and the
    ''' presence of a result header decide the result.
    ''' </summary>
    Public Function Import(ByVal strData As String) As Boolean
        Dim bSuccess As Boolean = True
        Dim xmlDocument As XmlDocument

        Try

            xmlDocument = New XmlDocument
            xmlDocument.XmlResolver = Nothing
            ' Malformed text makes LoadXml throw, which the Catch turns into False.
            xmlDocument.LoadXml(strData)
            Stamm1 = New Stammdaten
            If Not Stamm1.fill(xmlDocument) Then
                Form1.Log("Fehler beim Einlesen des XML")
                bSuccess = False
            End If

            If bSuccess Then
                Form1.Log("Starte Validierung")

                If Not Stamm1.HasResultHeader Then
                    bSuccess = False
                    Form1.Log("Kein ResultHeader in XML vorhanden")
                End If
            End If

        Catch ex As Exception
            Form1.Log("Error Import: " & ex.Message)
            bSuccess = False
        End Try

        Return bSuccess
    End Function

#Region "Validation"

    Private Function IsValid(ByVal xmlImportFile As System.IO.FileInfo) As Boolean
        Dim nodeReader As XmlTextReader = Nothing
        Try
            nodeReader = New XmlTextReader(xmlImportFile.FullName)
            nodeReader.XmlResolver = Nothing
            ' With a handler attached, validation errors arrive as events at ValidationCallback
            ' instead of exceptions, so reading continues and every error clears the flag.
            Dim reader As New XmlValidatingReader(nodeReader)
            reader.XmlResolver = Nothing

            AddHandler reader.ValidationEventHandler, AddressOf ValidationCallback

            ' The flag is reset here because its value persists from any earlier call.
            _validationSuccess = True
            ' loop used to read document and do validation
            While reader.Read()
                'nop
            End While

            reader.Close()
            nodeReader.Close()

            ' True only if no validation event fired during the complete read.
            Return _validationSuccess

        Catch ex As Exception
            ' A file that cannot be opened or is not well-formed XML throws and counts as invalid.
            If nodeReader IsNot Nothing Then nodeReader.Close()
            _validationSuccess = False
            Return _validationSuccess
        End Try
    End Function

    Private Function IsValid(ByVal strData As String) As Boolean
        Try
            Dim nodeReader As New XmlTextReader(strData)
            nodeReader.XmlResolver = Nothing
            Dim reader As New XmlValidatingReader(nodeReader)
            reader.XmlResolver = Nothing

            AddHandler reader.ValidationEventHandler, AddressOf ValidationCallback

            _validationSuccess = True
            ' loop used to read document and do validation
            While reader.Read()
                'nop
            End While

            reader.Close()
            nodeReader.Close()

            Return _validationSuccess

        Catch ex As Exception
            _validationSuccess = False
            Return _validationSuccess
        End Try
    End Function

    Private Sub ValidationCallback(ByVal sender As Object, ByVal args As System.Xml.Schema.ValidationEventArgs)
        Try
            ' Every validation event, whatever its severity, marks the document invalid; the
            ' details go only to debug output.
            _validationSuccess = False

            Debug.Write("Validation error: " & args.Message & Environment.NewLine)

        Catch ex As Exception
            Throw ex
        End Try
    End Sub

#End Region

End Module

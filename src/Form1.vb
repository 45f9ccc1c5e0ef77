' Windows form that imports XML into a database, taking it either from a chosen file or as a text
' message read from an IBM MQ queue. Buttons set the order: Connect reads a message into
' strXMLContent and enables Import, Import parses it and enables DB import, and loading a file
' enables DB import directly. Each step appends its progress to the log box.
Imports IBM.WMQ
Imports System.IO

Public Class Form1
    ''' <summary>
    ''' Raw XML of the last string message read from the queue, parsed later by XMLtoObj.
    ''' </summary>
    Private strXMLContent As String
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Log("-------------------------------")
        Dim FLoadedXML As Boolean = True
        
        OpenFileDialog1.Title = "Bitte XML File angeben"
        OpenFileDialog1.Filter = "XML Daten|*.xml"
        ' On cancel, nothing is loaded and the buttons stay as they are.
        If OpenFileDialog1.ShowDialog() <> DialogResult.OK Then Exit Sub
        Try
            Log("Lese Datei:" & OpenFileDialog1.FileName)
            ' A False result leaves the DB import button unchanged; any exception, not only a
            ' missing file, is logged as file not found.
            FLoadedXML = XMLHandling.Load(New FileInfo(OpenFileDialog1.FileName))
            If FLoadedXML Then
                btDBImport.Enabled = True
            End If
        Catch ex As Exception
            Log("Datei nicht gefunden:" & OpenFileDialog1.FileName)
        End Try
    End Sub

    Private Sub btConnect_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btConnect.Click
        If ReadfromMQ() Then
            btImport.Enabled = True
        End If
    End Sub

    Private Sub btImport_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btImport.Click
        If XMLtoObj() Then
            btDBImport.Enabled = True
        End If
    End Sub


    Sub Log(ByVal text As String)
        ' Each entry is prefixed with a line break, so entries never run together and the box
        ' begins with an empty line.
        Logbox.Text = Logbox.Text & vbCrLf & text
    End Sub

    Private Sub btDBImport_Click_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btDBImport.Click
        DBImport()
    End Sub

    Private Function DBImport() As Boolean
        Dim FSuccess As Boolean

        Log("DB Abgleich START")
        ' Steps form a chain: each runs only while all earlier ones succeeded, and an optional
        ' step is skipped when Stamm1 lacks that part, leaving FSuccess as it was.
        FSuccess = DBHandling.Init(XMLHandling.Stamm1)
        If FSuccess Then
            FSuccess = XMLHandling.Stamm1.Transform
        End If
        If FSuccess And XMLHandling.Stamm1.HasPartnerNat Then
            FSuccess = DBHandling.partnerNat
        End If
        If FSuccess And XMLHandling.Stamm1.HasPartnerJur Then
            FSuccess = DBHandling.partnerJur
        End If
        If FSuccess And XMLHandling.Stamm1.HasHauptadresse Then
            FSuccess = DBHandling.partnerHauptadresse
        End If
        If FSuccess And XMLHandling.Stamm1.HasVersandadresse Then
            FSuccess = DBHandling.partnerVersandadresse
        End If
        If FSuccess And XMLHandling.Stamm1.HasMitarbeiter Then
            FSuccess = DBHandling.Mitarbeiter
        End If
        If FSuccess And XMLHandling.Stamm1.HasVV Then
            FSuccess = DBHandling.VV
        End If


        ' On full success both import buttons are disabled until data is loaded or read again; on
        ' failure they stay enabled for a retry.
        If FSuccess Then
            btDBImport.Enabled = False
            btImport.Enabled = False
            Log("DB Abgleich ENDE")
        Else
            Log("DB Abgleich ERROR")
        End If

    End Function


    Private Function XMLtoObj() As Boolean
        Try
            Log("Lese XML String in Objekt")
            ' A parse failure shows up as False or as an exception, which is logged and turned
            ' into False.
            XMLtoObj = XMLHandling.Import(strXMLContent)
            Log("Lese XML String in Objekt ENDE")
        Catch ex As Exception
            Log("Error bei XML->Obj: " & ex.Message)
            XMLtoObj = False
        End Try


    End Function


    Private Function ReadfromMQ() As Boolean
        Dim QueueManager As MQQueueManager
        Dim destinationQueue As MQQueue

        destinationQueue = Nothing

        Log("Start MQ Verbindungsaufbau")

        Dim sQueueName As String = tbQName.Text

        Try
            ' MQEnvironment holds the client settings that the queue manager created below picks
            ' up; non-numeric port text throws and is logged by the general handler.
            MQEnvironment.Hostname = tbHostName.Text
            MQEnvironment.Port = tbPort.Text
            MQEnvironment.Channel = tbChannel.Text
            Try
                ' Accessing the queue manager.
                QueueManager = New MQQueueManager
                ' Accessing the queue.

                destinationQueue = QueueManager.AccessQueue(sQueueName, _
                MQC.MQOO_INPUT_AS_Q_DEF Or MQC.MQOO_FAIL_IF_QUIESCING)

            Catch e As Exception
                ' Failures here are only logged; destinationQueue stays Nothing, so the Get below
                ' throws into the outer handler and the call returns False.
                Log("MQ Error: " + e.Message)
            End Try
        Catch e As MQException
            Log("Error: " + e.Message)
            Log("Errorcode: " + CStr(e.CompletionCode))
            Log("Reasoncode: " + CStr(e.ReasonCode))
        Catch e As Exception
            Log("MQ Error: " + e.Message)
        End Try

        Try
            Dim fMoreMessages As Boolean = True
            Do While fMoreMessages
                Dim destinationMessage As MQMessage = New MQMessage()

                Dim getMessageOptions As MQGetMessageOptions
                getMessageOptions = New MQGetMessageOptions()
                ' Get waits up to 15000 ms (15 s) for a message before reporting that none is
                ' available.
                getMessageOptions.WaitInterval = 15000
                getMessageOptions.Options = MQC.MQGMO_WAIT

                ' Reading a single message.
                Try
                    destinationQueue.Get(destinationMessage, getMessageOptions)
                    ' Only string-format messages are kept; other formats are logged and return
                    ' False without changing strXMLContent.
                    If destinationMessage.Format.CompareTo(MQC.MQFMT_STRING) = 0 Then
                        strXMLContent = destinationMessage.ReadString(destinationMessage.MessageLength)
                        Log("Message Length:" & Len(strXMLContent) & " Chars")
                        ReadfromMQ = True
                    Else
                        Log("Non-text message")
                        ReadfromMQ = False
                    End If

                Catch e As MQException
                    ' An empty queue or a broken connection ends the loop; other reasons are
                    ' logged, and every error path returns False.
                    If e.Reason = MQC.MQRC_NO_MSG_AVAILABLE Then
                        ' Display notification if no more messages are present.
                        Log("no more messages")
                        fMoreMessages = False
                    Else
                        Log(String.Format("MQQueue::Get ended with {0}: ", e.Reason) + e.Message)
                        If (e.Reason = MQC.MQRC_CONNECTION_BROKEN) Then
                            fMoreMessages = False
                        End If
                    End If
                     ReadfromMQ = False
                End Try
                ' Clearing the flag after every pass means each call reads at most one message.
                fMoreMessages = False
            Loop
        Catch ex As Exception
            Log("Error bei GET: " & ex.Message)
            ReadfromMQ = False
        End Try
    End Function

End Class

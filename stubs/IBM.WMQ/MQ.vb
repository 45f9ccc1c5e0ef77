' Stand-in for IBM's MQ client (namespace IBM.WMQ) and the queue manager behind it, with only the
' members that EDKB04GUI calls. A queue is a folder named like the queue under the folder named by
' the environment variable MQ_QUEUES (default: ./queues in the working directory). Each file in it
' is one string message, read as UTF-8; Get takes the oldest message (file name order).
Namespace IBM.WMQ

    Public Class MQC
        Public Const MQOO_INPUT_AS_Q_DEF As Integer = 1
        Public Const MQOO_FAIL_IF_QUIESCING As Integer = 8192
        Public Const MQGMO_WAIT As Integer = 1
        Public Const MQCC_FAILED As Integer = 2
        Public Const MQRC_CONNECTION_BROKEN As Integer = 2009
        Public Const MQRC_NO_MSG_AVAILABLE As Integer = 2033
        Public Const MQRC_UNKNOWN_OBJECT_NAME As Integer = 2085
        Public Const MQFMT_STRING As String = "MQSTR   "
    End Class

    Public Class MQEnvironment
        Public Shared Hostname As String
        Public Shared Port As Integer
        Public Shared Channel As String
    End Class

    Public Class MQException
        Inherits Exception

        Public ReadOnly CompletionCode As Integer
        Public ReadOnly ReasonCode As Integer

        Public Sub New(ByVal completionCode As Integer, ByVal reasonCode As Integer, ByVal name As String)
            MyBase.New(name & " (" & reasonCode & ")")
            Me.CompletionCode = completionCode
            Me.ReasonCode = reasonCode
        End Sub

        Public ReadOnly Property Reason As Integer
            Get
                Return ReasonCode
            End Get
        End Property
    End Class

    Public Class MQGetMessageOptions
        Public Options As Integer
        Public WaitInterval As Integer
    End Class

    Public Class MQMessage
        Public Format As String = ""
        Private _text As String = ""

        Friend Sub SetText(ByVal text As String)
            _text = text
            Format = MQC.MQFMT_STRING
        End Sub

        Public ReadOnly Property MessageLength As Integer
            Get
                Return _text.Length
            End Get
        End Property

        Public Function ReadString(ByVal length As Integer) As String
            Return _text.Substring(0, length)
        End Function
    End Class

    Public Class MQQueueManager
        ''' <summary>
        ''' openOptions is ignored here, and the folder is used whatever options are passed; IBM's
        ''' client opens the queue as those options ask.
        ''' </summary>
        Public Function AccessQueue(ByVal queueName As String, ByVal openOptions As Integer) As MQQueue
            Dim root As String = Environment.GetEnvironmentVariable("MQ_QUEUES")
            If String.IsNullOrEmpty(root) Then root = "queues"
            Dim folder As String = System.IO.Path.Combine(root, queueName)
            If Not System.IO.Directory.Exists(folder) Then
                Throw New MQException(MQC.MQCC_FAILED, MQC.MQRC_UNKNOWN_OBJECT_NAME, "MQRC_UNKNOWN_OBJECT_NAME")
            End If
            Return New MQQueue(folder)
        End Function
    End Class

    Public Class MQQueue
        Private ReadOnly _folder As String

        Friend Sub New(ByVal folder As String)
            _folder = folder
        End Sub

        Public Sub [Get](ByVal message As MQMessage, ByVal options As MQGetMessageOptions)
            Dim waitUntil As DateTime = DateTime.Now
            ' Unlike IBM's client, a WaitInterval of -1 (unlimited wait) is not honoured here: it
            ' puts the deadline in the past, so the first empty look throws.
            If (options.Options And MQC.MQGMO_WAIT) <> 0 Then waitUntil = waitUntil.AddMilliseconds(options.WaitInterval)
            Do
                Dim files As String() = System.IO.Directory.GetFiles(_folder)
                If files.Length > 0 Then
                    Array.Sort(files, StringComparer.Ordinal)
                    message.SetText(System.IO.File.ReadAllText(files(0), System.Text.Encoding.UTF8))
                    System.IO.File.Delete(files(0))
                    Return
                End If
                If DateTime.Now >= waitUntil Then
                    Throw New MQException(MQC.MQCC_FAILED, MQC.MQRC_NO_MSG_AVAILABLE, "MQRC_NO_MSG_AVAILABLE")
                End If
                System.Threading.Thread.Sleep(100)
            Loop
        End Sub
    End Class

End Namespace

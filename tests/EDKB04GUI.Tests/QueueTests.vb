''' <summary>
''' Drives the form end to end against a queue that is a folder of message files: each test builds a
''' fresh queue, drops zero or one message files into it, clicks Connect and Import, and checks the
''' log and which buttons became enabled. NewQueue must run first in every test. The tests share one
''' form, so any field a test changes has to be reset before it ends.
''' </summary>
Public Class QueueTests
    Private Function NewQueue() As String
        ' A random folder name under the temp path gives each test its own empty queue root, so
        ' messages written by earlier tests are never read.
        Dim root As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
        Environment.SetEnvironmentVariable("MQ_QUEUES", root)
        Dim queue As String = Path.Combine(root, Form.tbQName.Text)
        Directory.CreateDirectory(queue)
        Form.Show()
        Form.TabControl1.SelectedTab = Form.TabPage2
        ' Both buttons start disabled so the assertions can tell that Connect or Import enabled
        ' them.
        Form.btImport.Enabled = False
        Form.btDBImport.Enabled = False
        ' The log output is discarded here, so the test's assertions only see what its own clicks
        ' log.
        TakeLog()
        Return queue
    End Function

    <Fact>
    Public Sub ReadQueueThenXmlToObjectFillsStammdaten()
        File.WriteAllText(Path.Combine(NewQueue(), "0001.msg"), File.ReadAllText(Example("partnerNat.xml")))
        Form.btConnect.PerformClick()
        Assert.Contains("Message Length:", TakeLog())
        Assert.True(Form.btImport.Enabled)

        Form.btImport.PerformClick()
        Assert.Contains("Lese XML String in Objekt ENDE", TakeLog())
        Assert.Equal("100001", XMLHandling.Stamm1._ResultContent._partnerNat._partnerNummer)
        Assert.True(Form.btDBImport.Enabled)
    End Sub

    <Fact>
    Public Sub ReadEmptyQueueLogsNoMoreMessages()
        NewQueue()
        Form.btConnect.PerformClick()
        Assert.Contains("no more messages", TakeLog())
        ' With no message read, Import must stay disabled.
        Assert.False(Form.btImport.Enabled)
    End Sub

    <Fact>
    Public Sub MalformedMessageIsNotImported()
        File.WriteAllText(Path.Combine(NewQueue(), "0001.msg"), "<result><resultHeader>")
        Form.btConnect.PerformClick()
        Form.btImport.PerformClick()
        Assert.Contains("Error Import", TakeLog())
        Assert.False(Form.btDBImport.Enabled)
    End Sub

    <Fact>
    Public Sub NonNumericPortIsLogged()
        NewQueue()
        Try
            Form.tbPort.Text = "abc"
            Form.btConnect.PerformClick()
        Finally
            Form.tbPort.Text = "1416"
        End Try
        Assert.Contains("MQ Error:", TakeLog())
        Assert.False(Form.btImport.Enabled)
    End Sub
End Class

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' The program's default Form1 instance, whose log box the modules write to.
''' </summary>
Module Gui
    Public ReadOnly Property Form As Form1
        Get
            Return EDKB04GUI.My.MyProject.Forms.Form1
        End Get
    End Property

    Public Function TakeLog() As String
        Dim text As String = Form.Logbox.Text
        Form.Logbox.Text = ""
        Return text
    End Function

    ''' <summary>Read File... then Import to DB, as the buttons do; returns the log.</summary>
    Public Function Import(ByVal file As String) As String
        Form.Show()
        Form.TabControl1.SelectedTab = Form.TabPage1
        TakeLog()
        Assert.True(XMLHandling.Load(New IO.FileInfo(file)))
        Form.btDBImport.Enabled = True
        Form.btDBImport.PerformClick()
        Return TakeLog()
    End Function

    Public Function Query(ByVal sql As String) As DataTable
        Dim table As New DataTable()
        Using adapter As New SqlClient.SqlDataAdapter(sql, EDKB04GUI.Globals.sConnectionString_edoka)
            adapter.Fill(table)
        End Using
        Return table
    End Function

    ''' <summary>A copy of an example reply with some text replaced.</summary>
    Public Function Changed(ByVal name As String, ByVal oldText As String, ByVal newText As String) As String
        Dim file As String = IO.Path.GetTempFileName()
        IO.File.WriteAllText(file, IO.File.ReadAllText(Example(name)).Replace(oldText, newText))
        Return file
    End Function

    Public Function Example(ByVal name As String) As String
        Return IO.Path.GetFullPath(IO.Path.Combine("..", "..", "..", "..", "..", "examples", name))
    End Function
End Module

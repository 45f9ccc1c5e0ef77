Imports EDKB04GUI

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

    Public Function Example(ByVal name As String) As String
        Return IO.Path.GetFullPath(IO.Path.Combine("..", "..", "..", "..", "..", "examples", name))
    End Function
End Module

''' <summary>
''' Loads example partner XML files through XMLHandling.Load and checks its True/False result, the
''' filled Stamm1 object and the log text. Variants are made with Changed, which inserts or removes
''' one element of the example.
''' </summary>
Public Class ReplyTests
    <Fact>
    Public Sub ReadFileFillsStammdatenAndValidates()
        TakeLog()
        Assert.True(XMLHandling.Load(New FileInfo(Example("partnerNat.xml"))))
        Assert.Equal("100001", XMLHandling.Stamm1._ResultContent._partnerNat._partnerNummer)
        Assert.True(XMLHandling.Stamm1.HasHauptadresse)
        Dim log As String = TakeLog()
        Assert.Contains("XML File Valid", log)
        Assert.Contains("Validierung ENDE OK", log)
    End Sub

    <Fact>
    Public Sub ReadFileFillsMitarbeiter()
        ' Inserting the mitarbeiter element just before the closing resultContent tag gives it id
        ' 4712.
        Dim file As String = Changed("partnerNat.xml", "</resultContent>", "<mitarbeiter><idMitarbeiter>4712</idMitarbeiter></mitarbeiter></resultContent>")
        Assert.True(XMLHandling.Load(New FileInfo(file)))
        Assert.True(XMLHandling.Stamm1.HasMitarbeiter)
        Assert.Equal("4712", XMLHandling.Stamm1._ResultContent._mitarbeiter._idMitarbeiter)
    End Sub

    <Fact>
    Public Sub ReadFileWithoutPartnerNummerFails()
        ' Replacing the partnerNummer element with nothing makes Load fail with a specific log
        ' line.
        Dim file As String = Changed("partnerNat.xml", "<partnerNummer>100001</partnerNummer>", "")
        TakeLog()
        Assert.False(XMLHandling.Load(New FileInfo(file)))
        Assert.Contains("Fehler in PartnerNat, keine Partnernummer", TakeLog())
    End Sub

    <Fact>
    Public Sub MalformedFileIsNotValid()
        Dim file As String = Path.GetTempFileName()
        ' The local variable named file hides File in this method, so the IO namespace is written
        ' out.
        IO.File.WriteAllText(file, "<result><resultHeader>")
        TakeLog()
        Assert.False(XMLHandling.Load(New FileInfo(file)))
        Assert.Contains("XML File NOT Valid", TakeLog())
    End Sub
End Class

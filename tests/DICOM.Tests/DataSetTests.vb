''' <summary>DataSet1: the typed 患者マスター table.</summary>
Public Class DataSetTests

    <Fact>
    Public Sub PatientTable_AddFindNullsAndXmlRoundTrip()
        Dim data As New DataSet1
        Dim table As DataSet1.患者マスターDataTable = data.患者マスター
        Dim first As DataSet1.患者マスターRow = table.Add患者マスターRow("P001", "ﾔﾏﾀﾞ ﾀﾛｳ", "山田 太郎", "M", #1/2/1970#, "東京都", "03-0000-0000", "2026/12/15")
        Dim second As DataSet1.患者マスターRow = table.New患者マスターRow()
        second.IDNo = "P002"
        table.Add患者マスターRow(second)

        ' Each added row gets a distinct oc, and FindByoc finds a row by it or returns Nothing for
        ' an unused one.
        Assert.NotEqual(first.oc, second.oc)
        Assert.Same(second, table.FindByoc(second.oc))
        Assert.Null(table.FindByoc(second.oc + 100))
        Assert.False(first.Is生年月日Null())
        Assert.True(second.Is生年月日Null())
        ' Reading an unset column through its typed property throws StrongTypingException; the
        ' Is...Null check is meant to come first.
        Assert.Throws(Of StrongTypingException)(Function() second.Name)
        first.Set住所Null()
        Assert.True(first.Is住所Null())

        Dim xml As New StringWriter
        ' WriteSchema puts the schema into the XML, so ReadXml into a new DataSet1 restores the
        ' typed date and the null 住所.
        data.WriteXml(xml, XmlWriteMode.WriteSchema)
        Dim copy As New DataSet1
        copy.ReadXml(New StringReader(xml.ToString()))
        Dim back As DataSet1.患者マスターRow = copy.患者マスター.FindByoc(first.oc)
        Assert.Equal("山田 太郎", back.氏名漢字)
        Assert.Equal(#1/2/1970#, back.生年月日)
        Assert.True(back.Is住所Null())
        Assert.Equal(2, copy.患者マスター.Count)
    End Sub

End Class

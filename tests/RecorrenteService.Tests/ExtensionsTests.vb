''' <summary>J92: the column the prints add with Extensions.AddColumn.</summary>
Public Class ExtensionsTests
    <Fact>
    Public Sub AddColumnFillsEveryRemainingRowWithTheTypedValue()
        Dim dt As New DataTable()
        dt.Columns.Add("Nome", GetType(String))
        For Each nome In {"Ana", "Rui", "Eva"}
            dt.Rows.Add(nome)
        Next
        ' AcceptChanges makes the rows Unchanged, so Delete marks row 1 as deleted instead of
        ' removing it at once. The assertions then expect only the other two rows, each holding
        ' both typed values.
        dt.AcceptChanges()
        dt.Rows(1).Delete()

        dt.AddColumn("Legenda", "F - Falta")
        Extensions.AddColumn(dt, "Ordem", 7)

        Assert.Equal(GetType(String), dt.Columns("Legenda").DataType)
        Assert.Equal(GetType(Integer), dt.Columns("Ordem").DataType)
        Assert.Equal({"Ana", "Eva"}, dt.Rows.Cast(Of DataRow).Select(Function(r) CStr(r("Nome"))).ToArray())
        For Each r As DataRow In dt.Rows
            Assert.Equal("F - Falta", r("Legenda"))
            Assert.Equal(7, r("Ordem"))
        Next
    End Sub
End Class

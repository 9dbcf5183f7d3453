Imports System.Globalization
Imports System.Threading

Public Class DataTests

    Private Shared Function Tabela() As DataTable
        ' Three rows with "Ana" twice (Ids 1 and 3), so Nome has two distinct values.
        Dim t As New DataTable("T")
        t.Columns.Add("Id", GetType(Integer))
        t.Columns.Add("Nome", GetType(String))
        t.Rows.Add(1, "Ana")
        t.Rows.Add(2, "Rui")
        t.Rows.Add(3, "Ana")
        Return t
    End Function

    <Fact>
    Public Sub SelectDistinct_AndRemoveDuplicateRows_KeepOneRowPerValue()
        Assert.Equal(2, BDataSet.SelectDistinct(Tabela(), "Nome").Rows.Count)

        Dim t = Tabela()
        BDataSet.RemoveDuplicateRows(t, "Nome")
        ' The first row of each value is kept: Id 3, the second "Ana", is removed, leaving 1 and
        ' 2.
        Assert.Equal({1, 2}, t.Rows.Cast(Of DataRow).Select(Function(r) CInt(r("Id"))).ToArray())
    End Sub

    <Fact>
    Public Sub SetTop_LowersOrAddsTop_AndWrapsOtherStatements()
        ' Worked cases: an existing TOP above the limit is lowered (500 to 100), a lower one stays
        ' (50), a missing one is inserted after SELECT or DISTINCT.
        Assert.Equal("select top 100 * from T", BDataSet.SetTop("select top 500 * from T", 100))
        Assert.Equal("select top 50 * from T", BDataSet.SetTop("select top 50 * from T", 100))
        Assert.Equal("select  top 100 * from T", BDataSet.SetTop("select * from T", 100))
        Assert.Equal("select distinct  top 100 Nome from T", BDataSet.SetTop("select distinct Nome from T", 100))
        ' A statement starting with WITH is wrapped in an outer SELECT TOP N aliased topResults,
        ' and its trailing ORDER BY, with one or several columns, is dropped.
        Assert.Equal("select top 10 * from (with x as (select 1 a) select a from x ) as topResults ", BDataSet.SetTop("with x as (select 1 a) select a from x order by a", 10))
        Assert.Equal("select top 10 * from (with x as (select 1 a, 2 b) select a, b from x ) as topResults ", BDataSet.SetTop("with x as (select 1 a, 2 b) select a, b from x order by a desc, x.b", 10))
    End Sub

    <Fact>
    Public Sub BCulture_FormatsWithTheCurrentCulture()
        ' Both cultures are saved and put back in Finally, so other tests on this thread keep
        ' their culture.
        Dim anterior = Thread.CurrentThread.CurrentCulture
        Dim anteriorUI = Thread.CurrentThread.CurrentUICulture
        Try
            Thread.CurrentThread.CurrentCulture = New CultureInfo("pt-PT")
            Thread.CurrentThread.CurrentUICulture = New CultureInfo("pt-PT")
            ' The group separator is read from the culture rather than written as a literal,
            ' because that character depends on the runtime's culture data.
            Assert.Equal("1" & CultureInfo.CurrentCulture.NumberFormat.NumberGroupSeparator & "234,50 €", BCulture.GetPrice(1234.5))
            Assert.Equal("31/12/2026", BCulture.GetDate(New Date(2026, 12, 31, 10, 30, 0)))
            ' 1 January 1900 gives Nothing instead of a formatted date.
            Assert.Null(BCulture.GetDate(New Date(1900, 1, 1)))
            ' 0.15 and 15 format to the same percentage, so a fraction and a whole-number percent
            ' are both accepted.
            Assert.Equal(BCulture.GetPercent(0.15), BCulture.GetPercent(15))

            ' A number is read with the culture that formats it, whatever the interface language.
            Thread.CurrentThread.CurrentCulture = New CultureInfo("en-US")
            Assert.Equal("1,234.50 €", BCulture.GetPrice(1234.5D))
            ' 1234.4 is rounded to a whole number, 1,234, shown with no decimals.
            Assert.Equal("1,234 €", BCulture.GetRoundPrice(1234.4D))
        Finally
            Thread.CurrentThread.CurrentCulture = anterior
            Thread.CurrentThread.CurrentUICulture = anteriorUI
        End Try
    End Sub

    <Fact>
    Public Sub Key_GetKeys_AndFactory_BuildsTheNamedClass()
        ' Each key is written as [Name:Value] and the keys are joined by "|" in list order.
        Assert.Equal("[Id:5]|[Cod:A]", Key.GetKeys(New List(Of Key) From {New Key With {.Name = "Id", .Value = 5}, New Key With {.Name = "Cod", .Value = "A"}}))

        Dim factory As New Factory(Of Key) With {.Assembly = "Lanletia.GalveTor.Shared.Libraries", .Class = "Lanletia.GalveTor.Shared.Libraries.Key", .Args = {}}
        Assert.IsType(Of Key)(factory.CreateIntance())

        Dim errada As New Factory(Of Key) With {.Assembly = "Lanletia.GalveTor.Shared.Libraries", .Class = "Lanletia.GalveTor.Shared.Libraries.BError", .Args = {}}
        ' A class that exists but is not a Key gives an exception whose message names that class.
        Assert.Equal("A classe 'Lanletia.GalveTor.Shared.Libraries.BError' não é do tipo esperado.", Assert.ThrowsAny(Of Exception)(Function() errada.CreateIntance()).Message)
    End Sub

End Class

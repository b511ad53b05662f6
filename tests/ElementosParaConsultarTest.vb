''' <summary>
''' Checks the web service that returns inventory items marked for sending: it answers with their
''' catalogue rows once and clears the mark, and when the table can't be read it fails with a
''' message naming replica-itemDoc.
''' </summary>
Public Class ElementosParaConsultarTest

    <Test>
    Public Sub consultarElementos_devuelveLosMarcadosYLimpiaLaMarca()
        Sitio.f_str_sql("delete from doc_itemdocumento; insert into doc_itemdocumento(codigoInventario, Enviar) values ('R-1','True'), ('R-2','False'), ('R-3','True');")

        Dim str_xml As String = WebUtility.HtmlDecode(Sitio.f_str_post("elementosParaConsultar.asmx/consultarElementos"))
        StringAssert.Contains("<cat_catalogo>", str_xml)
        Dim mtc = Text.RegularExpressions.Regex.Matches(str_xml, "<codigoInventario>(.*?)</codigoInventario>")
        CollectionAssert.AreEquivalent({"R-1", "R-3"}, mtc.Cast(Of Text.RegularExpressions.Match).Select(Function(m) m.Groups(1).Value))
        ' All three rows read 'False' afterwards, so the call clears the mark on what it returned,
        ' and the next call returns no catalogue rows.
        Assert.AreEqual("3", Sitio.f_str_sql("select count(*) from doc_itemdocumento where Enviar='False'"))

        StringAssert.DoesNotContain("<cat_catalogo>", WebUtility.HtmlDecode(Sitio.f_str_post("elementosParaConsultar.asmx/consultarElementos")))
    End Sub

    <Test>
    Public Sub consultarElementos_sinTablaLegible_avisaReplicaItemDoc()
        Sitio.f_str_sql("alter table doc_itemdocumento rename to doc_itemdocumento_aparte;")
        Try
            Dim ex = Assert.Throws(Of Net.WebException)(Sub() Sitio.f_str_post("elementosParaConsultar.asmx/consultarElementos"))
            Using rdr As New IO.StreamReader(ex.Response.GetResponseStream())
                StringAssert.Contains("replica-itemDoc", rdr.ReadToEnd())
            End Using
        Finally
            ' Renamed back in Finally so later tests find the table even when an assertion fails.
            Sitio.f_str_sql("alter table doc_itemdocumento_aparte rename to doc_itemdocumento;")
        End Try
    End Sub

End Class

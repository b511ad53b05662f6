Imports System.Diagnostics
Imports System.Net
Imports System.Text.RegularExpressions

''' <summary>
''' The site that ./samm.sh test starts for the tests (SAMM_SITE, SAMM_PORT), and its SQLite database.
''' </summary>
<SetUpFixture>
Public Class Sitio
    Public Shared ReadOnly Url As String = "http://127.0.0.1:" & Environment.GetEnvironmentVariable("SAMM_PORT") & "/"
    Public Shared ReadOnly BaseDatos As String = Environment.GetEnvironmentVariable("SAMM_SITE") & "/App_Data/samm.db"

    <OneTimeSetUp>
    Public Sub s_preparar()
        AppDomain.CurrentDomain.SetData("DataDirectory", Environment.GetEnvironmentVariable("SAMM_SITE") & "/App_Data")
    End Sub

    ''' <summary>Runs SQL on the site's database through sqlite3 and returns what it prints.</summary>
    Public Shared Function f_str_sql(ByVal p_str_sql As String) As String
        Dim psi As New ProcessStartInfo("sqlite3", BaseDatos) With {.RedirectStandardInput = True, .RedirectStandardOutput = True, .UseShellExecute = False}
        Using prc As Process = Process.Start(psi)
            prc.StandardInput.WriteLine(p_str_sql)
            prc.StandardInput.Close()
            Dim str_salida As String = prc.StandardOutput.ReadToEnd()
            prc.WaitForExit()
            Return str_salida.Trim()
        End Using
    End Function

    ''' <summary>A browser session logged in through the start page as that user.</summary>
    Public Shared Function f_nav_sesion(ByVal p_int_usuario As Integer) As Navegador
        Dim nav As New Navegador
        nav.f_str_abrir("inicio.aspx?usuario=" & p_int_usuario)
        Return nav
    End Function

    Public Shared Function f_str_post(ByVal p_str_ruta As String) As String
        Using wc As New WebClient
            Return wc.UploadString(Url & p_str_ruta, "")
        End Using
    End Function
End Class

''' <summary>A WebClient that keeps its cookies, and so its ASP.NET session, and posts pages back.</summary>
Public Class Navegador
    Inherits WebClient
    Private ReadOnly m_ckc As New CookieContainer
    Public Pagina As String

    Protected Overrides Function GetWebRequest(ByVal address As Uri) As WebRequest
        Dim req As HttpWebRequest = MyBase.GetWebRequest(address)
        req.CookieContainer = m_ckc
        Return req
    End Function

    Public Function f_str_abrir(ByVal p_str_ruta As String) As String
        Encoding = Text.Encoding.UTF8
        Pagina = DownloadString(Sitio.Url & p_str_ruta)
        Return Pagina
    End Function

    ''' <summary>
    ''' Posts the page's form back as a browser would: its hidden and text inputs, checked boxes and the selected
    ''' option of each enabled list, changed by the pairs name, value given; an image button x with value "" posts
    ''' x.x and x.y.
    ''' </summary>
    Public Function f_str_enviar(ByVal ParamArray p_str_campos() As String) As String
        Dim nvc As New Specialized.NameValueCollection
        For Each mtc As Match In Regex.Matches(Pagina, "<input([^>]*)>")
            Dim str_nombre As String = f_str_atributo(mtc.Value, "name")
            Dim str_tipo As String = If(f_str_atributo(mtc.Value, "type"), "text")
            If str_nombre Is Nothing OrElse {"image", "submit", "button"}.Contains(str_tipo) OrElse (str_tipo = "checkbox" AndAlso Not mtc.Value.Contains("checked")) Then Continue For
            nvc(str_nombre) = If(f_str_atributo(mtc.Value, "value"), If(str_tipo = "checkbox", "on", ""))
        Next
        For Each mtc As Match In Regex.Matches(Pagina, "<select([^>]*)>(.*?)</select>", RegexOptions.Singleline)
            If mtc.Groups(1).Value.Contains("disabled") Then Continue For
            Dim mtc_opcion As Match = Regex.Match(mtc.Groups(2).Value, "<option selected=""selected"" value=""([^""]*)""")
            If Not mtc_opcion.Success Then mtc_opcion = Regex.Match(mtc.Groups(2).Value, "<option value=""([^""]*)""")
            nvc(f_str_atributo(mtc.Value, "name")) = WebUtility.HtmlDecode(mtc_opcion.Groups(1).Value)
        Next
        For int_i As Integer = 0 To p_str_campos.Length - 1 Step 2
            If Pagina.Contains("type=""image"" name=""" & p_str_campos(int_i) & """") Then
                nvc(p_str_campos(int_i) & ".x") = "1"
                nvc(p_str_campos(int_i) & ".y") = "1"
            Else
                nvc(p_str_campos(int_i)) = p_str_campos(int_i + 1)
            End If
        Next
        Dim str_accion As String = WebUtility.HtmlDecode(Regex.Match(Pagina, "<form[^>]*action=""([^""]*)""").Groups(1).Value).TrimStart("."c, "/"c)
        Pagina = Encoding.GetString(UploadValues(Sitio.Url & str_accion, nvc))
        Return Pagina
    End Function

    Private Shared Function f_str_atributo(ByVal p_str_etiqueta As String, ByVal p_str_nombre As String) As String
        Dim mtc As Match = Regex.Match(p_str_etiqueta, "\s" & p_str_nombre & "=""([^""]*)""")
        Return If(mtc.Success, WebUtility.HtmlDecode(mtc.Groups(1).Value), Nothing)
    End Function

    ''' <summary>The decoded text of the element of that id.</summary>
    Public Function f_str_texto(ByVal p_str_id As String) As String
        Return WebUtility.HtmlDecode(Regex.Match(Pagina, "id=""" & p_str_id & """[^>]*>([^<]*)<").Groups(1).Value)
    End Function
End Class

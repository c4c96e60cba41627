Imports System.Net
Imports System.Net.Http
Imports System.Text.RegularExpressions

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' A browser on the running site (SAMM_URL): it keeps the session cookie, gets a page and posts
''' its form back with what a browser would send.
''' </summary>
Public Class Sitio
    Private ReadOnly a_cli As New HttpClient(New HttpClientHandler With {.CookieContainer = New CookieContainer()})
    Private a_str_url As String
    Public a_str_html As String

    Public Shared ReadOnly Property a_str_base As String = If(Environment.GetEnvironmentVariable("SAMM_URL"), "http://127.0.0.1:8080")

    ''' <summary>Opens the document page with that pop-up, as user 1 unless another is given, opened with "id" or the parameter given.</summary>
    Public Sub New(ByVal p_int_documento As Integer, ByVal p_str_pop As String, Optional ByVal p_int_usuario As Integer = 1, Optional ByVal p_str_parametro As String = Nothing)
        a_str_url = a_str_base & "/forms/doc/documento.aspx?d=" & Uri.EscapeDataString(If(p_str_parametro, CStr(p_int_documento))) & "&pop=" & p_str_pop & "&u=" & p_int_usuario
        a_str_html = a_cli.GetStringAsync(a_str_url).Result
    End Sub

    Private Shared Function f_str_atributo(ByVal p_str_etiqueta As String, ByVal p_str_nombre As String) As String
        Dim l_mat As Match = Regex.Match(p_str_etiqueta, "\s" & p_str_nombre & "=""([^""]*)""")
        Return If(l_mat.Success, WebUtility.HtmlDecode(l_mat.Groups(1).Value), Nothing)
    End Function

    ''' <summary>The form's name of the control whose id ends so, e.g. "drp_estados" or "grv_programacion$ctl02$txt_cantidadPlaneado".</summary>
    Public Function f_str_nombre(ByVal p_str_id As String) As String
        Dim l_mat As Match = Regex.Match(a_str_html, "name=""([^""]*\$" & Regex.Escape(p_str_id) & ")""")
        Assert.True(l_mat.Success, "no control " & p_str_id)
        Return l_mat.Groups(1).Value
    End Function

    ''' <summary>
    ''' Posts the form back as a click on that image button: every enabled field with its value
    ''' (checked boxes, selected options), then the given pairs of id and value (Nothing unchecks).
    ''' </summary>
    Public Function f_str_enviar(ByVal p_str_boton As String, ParamArray p_str_campos() As String) As String
        Dim l_dic As New Dictionary(Of String, String)
        For Each l_mat As Match In Regex.Matches(a_str_html, "<input[^>]*>")
            Dim l_str_tipo As String = If(f_str_atributo(l_mat.Value, "type"), "text").ToLower()
            Dim l_str_nombre As String = f_str_atributo(l_mat.Value, "name")
            If l_str_nombre Is Nothing OrElse l_mat.Value.Contains("disabled=") OrElse l_str_tipo = "image" OrElse l_str_tipo = "submit" Then Continue For
            If (l_str_tipo = "checkbox" Or l_str_tipo = "radio") AndAlso Not l_mat.Value.Contains("checked=") Then Continue For
            l_dic(l_str_nombre) = If(f_str_atributo(l_mat.Value, "value"), If(l_str_tipo = "checkbox", "on", ""))
        Next
        For Each l_mat As Match In Regex.Matches(a_str_html, "<textarea[^>]*name=""([^""]*)""[^>]*>([^<]*)</textarea>")
            l_dic(l_mat.Groups(1).Value) = WebUtility.HtmlDecode(l_mat.Groups(2).Value).TrimStart(ChrW(10), ChrW(13))
        Next
        For Each l_mat As Match In Regex.Matches(a_str_html, "<select([^>]*)>(.*?)</select>", RegexOptions.Singleline)
            Dim l_str_nombre As String = f_str_atributo(l_mat.Groups(1).Value, "name")
            Dim l_opc As MatchCollection = Regex.Matches(l_mat.Groups(2).Value, "<option[^>]*>")
            If l_str_nombre Is Nothing Or l_opc.Count = 0 Or l_mat.Groups(1).Value.Contains("disabled=") Then Continue For
            l_dic(l_str_nombre) = f_str_atributo(l_opc(0).Value, "value")
            For Each l_opt As Match In l_opc
                If l_opt.Value.Contains("selected") Then l_dic(l_str_nombre) = f_str_atributo(l_opt.Value, "value")
            Next
        Next
        For l_int As Integer = 0 To p_str_campos.Length - 1 Step 2
            Dim l_str_nombre As String = f_str_nombre(p_str_campos(l_int))
            Dim l_mat As Match = Regex.Match(a_str_html, "<input[^>]*name=""" & Regex.Escape(l_str_nombre) & """[^>]*>")
            ' A box is checked with its own value, as a browser sends it.
            If p_str_campos(l_int + 1) = "on" AndAlso f_str_atributo(l_mat.Value, "value") IsNot Nothing Then p_str_campos(l_int + 1) = f_str_atributo(l_mat.Value, "value")
            If p_str_campos(l_int + 1) Is Nothing Then l_dic.Remove(l_str_nombre) Else l_dic(l_str_nombre) = p_str_campos(l_int + 1)
        Next
        l_dic(f_str_nombre(p_str_boton) & ".x") = "5"
        l_dic(f_str_nombre(p_str_boton) & ".y") = "5"
        Dim l_rsp As HttpResponseMessage = a_cli.PostAsync(a_str_url, New FormUrlEncodedContent(l_dic)).Result
        a_str_html = l_rsp.Content.ReadAsStringAsync().Result
        Assert.True(l_rsp.IsSuccessStatusCode, a_str_html)
        Return a_str_html
    End Function

    ''' <summary>The first value of that column in the rows the query gives.</summary>
    Public Shared Function f_obj_valor(ByVal p_str_sql As String, ByVal ParamArray p_obj() As Object) As Object
        Return capadatos.samm_datos.conexion.f_dtt_consultar(p_str_sql, p_obj).Rows(0)(0)
    End Function
End Class

Namespace Global.samm_controles
    ''' <summary>
    ''' A date box (controles/general/fechaAvanzada.ascx): the date typed or picked, yyyy-MM-dd in the
    ''' box; an empty or wrong box is Date.MinValue (no date).
    ''' </summary>
    Public Class fechaAvanzada
        Inherits UserControl

        Protected WithEvents txt_fecha As HtmlControls.HtmlInputText

        Public Property FechaSeleccionada As Date
            Get
                Dim l_dat As Date
                If Date.TryParseExact(txt_fecha.Value, "yyyy-MM-dd", Globalization.CultureInfo.InvariantCulture, Globalization.DateTimeStyles.None, l_dat) Then Return l_dat
                Return Date.MinValue
            End Get
            Set(ByVal value As Date)
                txt_fecha.Value = If(value = Date.MinValue, "", value.ToString("yyyy-MM-dd", Globalization.CultureInfo.InvariantCulture))
            End Set
        End Property

        ''' <summary>Renders the box as the browser's date box (Mono's markup parser knows only the classic input types).</summary>
        Protected Sub Page_PreRender(ByVal sender As Object, ByVal e As EventArgs) Handles Me.PreRender
            txt_fecha.Attributes("type") = "date"
        End Sub
    End Class

    ''' <summary>The date box under the name its markup file gives it.</summary>
    Public Class controles_general_fechaAvanzada
        Inherits fechaAvanzada
    End Class
End Namespace

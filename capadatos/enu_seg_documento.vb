Namespace samm_datos
    ''' <summary>Document type ids.</summary>
    Public Enum enu_seg_documento
        COTIZACION = 4
    End Enum
End Namespace

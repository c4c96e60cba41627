''' <summary>Keys of gen_config read by the pop-ups: each name is the config value of its row.</summary>
Public Enum enu_config
    MostrarArchivosDocumento
    tipoFuncionamiento
    boolean_enviarItemsCotizacion_cambiarEstado
End Enum

''' <summary>What to do with the documents listed after a state change.</summary>
Public Enum enu_actualizaDocumentosPadre
    ACTUALIZAR
End Enum

''' <summary>Document type ids (doc_tipoDocumento.id).</summary>
Public Enum enu_tipoDocumento
    solicitud = 1
    contrato = 8
    capacidad = 10
End Enum

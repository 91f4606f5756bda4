''' <summary>
''' Holds general library specific constants
''' </summary>
''' <remarks></remarks>
Class CLibTypes
    Friend Const DATA_MODEL_DICTIONARY_FILE_NAME As String = "DTMDataModel"
    ''' <summary>
    ''' Dictionary added to every translator in CFunctionCalls before message lookups.
    ''' </summary>
    Friend Const PRIVATE_DICTIONARY_FILE_NAME As String = "PrFunc_ff45d201"
End Class

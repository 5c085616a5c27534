''' <summary>
''' AppName appears in the closing notice and as the restore message title.
''' </summary>
Module MdlSettings

    'Don't even try going into this module
    'DON'T EVEN TRY!!! Just walk away!!!

    Public AppName As String = "TotalFish v2"
    Public AppPrefix As String = "TF"
    Public defDataPath As String = ""

End Module

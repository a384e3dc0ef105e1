''' <summary>
''' Declares a module whose single region, for miscellaneous functions, holds no members.
''' </summary>
Module mdlCalG

#Region " その他関数"

#End Region

End Module

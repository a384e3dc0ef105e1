Class Application

    ''' <summary>
    ''' My.Application.Info: the program's folder and assembly details.
    ''' </summary>
    Public ReadOnly Property Info As New ApplicationServices.AssemblyInfo(GetType(Application).Assembly)

End Class

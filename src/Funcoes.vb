Module Funcoes
    Function App_Path() As String
        Dim mName As String
        Dim pathName As String
        Dim fileName As String
        ' Returns the folder of the executing assembly, without a trailing backslash.
        mName = Reflection.Assembly.GetExecutingAssembly().Location()
        pathName = System.IO.Path.GetDirectoryName(mName)
        fileName = System.IO.Path.GetFileName(mName)
        Return pathName
    End Function
End Module

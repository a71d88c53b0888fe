Module Funcoes
    Function App_Path() As String
        Dim mName As String
        Dim pathName As String
        ' Returns the folder of the executing assembly, without a trailing backslash.
        mName = Reflection.Assembly.GetExecutingAssembly().Location()
        pathName = System.IO.Path.GetDirectoryName(mName)
        Return pathName
    End Function

    ''' <summary>
    ''' A whole number of minutes from varMin to varMax. Kept in this module so that unqualified
    ''' calls find it before Visual Basic's own Randomize.
    ''' </summary>
    Function Randomize(ByVal varMin As Integer, ByVal varMax As Integer) As Integer
        Return cFuncoes.vRandom.Next(varMin, varMax + 1)
    End Function
End Module

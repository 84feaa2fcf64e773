Namespace CF_Full_Screen_Programm.FSP
Public Module Functions

    ''' <summary>
    ''' An odd number gives the even number below it: 801 gives 800.
    ''' </summary>
    Public Function MakeEvenNumber(ByVal Number As Integer) As Integer
        Return Number - Number Mod 2
    End Function

    ''' <summary>
    ''' The file name without its folder and extension. Windows paths split on "\" on any system,
    ''' so C:\Apps\nav.exe gives nav.
    ''' </summary>
    Public Function GetFilenameNoExt(ByVal FilePath As String) As String
        Dim FileName As String = FilePath.Substring(FilePath.LastIndexOfAny({"\"c, "/"c}) + 1)
        If FileName.Contains(".") Then FileName = FileName.Substring(0, FileName.LastIndexOf("."))
        Return FileName
    End Function

End Module
End Namespace

Module conv_Path

    ''' <summary>
    ''' Returns the folder path with one trailing directory separator, so a file name can follow it.
    ''' </summary>
    Public Function P_Yen(ByVal PathStr As String) As String

        If PathStr.EndsWith(IO.Path.DirectorySeparatorChar) Then
            Return PathStr
        End If
        Return PathStr & IO.Path.DirectorySeparatorChar

    End Function

End Module

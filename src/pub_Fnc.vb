''' <summary>
''' Reads the running assembly's file version info to build a version label, and writes that label,
''' after the product name, into a late-bound object's Text property.
''' </summary>
Module pub_Fnc
    Public Sub SetTitle(ByVal OBJ As Object, Optional ByVal BetaView As Boolean = False)
        Dim info = FileVersionInfo.GetVersionInfo(System.Reflection.Assembly.GetExecutingAssembly().Location)
        ' Late-bound, so OBJ must expose a writable Text property; any other object fails at run
        ' time.
        OBJ.Text = info.ProductName & " Ver " & GetVersionStr(BetaView)
    End Sub

    Public Function GetVersionStr(Optional ByVal BetaView As Boolean = False) As String
        Dim info = FileVersionInfo.GetVersionInfo(System.Reflection.Assembly.GetExecutingAssembly().Location)
        ' The default form joins only the major and minor parts with a dot; BetaView adds the
        ' build part after a beta sign, and the revision part is never shown.
        If BetaView = False Then
            Return Format(info.FileMajorPart, "") & "." & Format(info.FileMinorPart, "")
        Else
            Return Format(info.FileMajorPart, "") & "." & Format(info.FileMinorPart, "") & " β" & Format(info.FileBuildPart, "")
        End If

    End Function

End Module

''' <summary>
''' Counts the entries in the project's resource set and prints that count with the resource base
''' name. An optional first argument selects the culture; otherwise the current UI culture is used,
''' and parent cultures are searched.
''' </summary>
Module Program

    Sub Main(args As String())
        If args.Length > 0 Then Global.My.Resources.Culture = New CultureInfo(args(0))
        Dim manager = Global.My.Resources.ResourceManager
        Dim count = 0
        For Each entry In manager.GetResourceSet(If(Global.My.Resources.Culture, CultureInfo.CurrentUICulture), True, True)
            count += 1
        Next
        Console.WriteLine(manager.BaseName & ": " & count & " resources")
    End Sub

End Module

''' <summary>
''' Sends a checker message to the error log, the warning log or nowhere, according to the option
''' given directly or looked up by name.
''' </summary>
Public Class Writer

    Shared Sub WriteText(ByVal o As String, ByVal text As String)
        Writer.WriteText(ReadOptions.getCheckEnumOption(o), text)
    End Sub


    Shared Sub WriteText(ByVal out As CheckerOptionsEnum, ByVal text As String)
        If out = CheckerOptionsEnum.SPError Then
            Logger.Errors.Add(text)
        ElseIf out = CheckerOptionsEnum.SPWarning Then
            Logger.Warnings.Add(text)
        ElseIf out = CheckerOptionsEnum.SPIgnore Then
        End If

    End Sub

End Class

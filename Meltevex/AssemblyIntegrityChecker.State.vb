Partial Friend NotInheritable Class AssemblyIntegrityChecker

    ''' <summary>
    ''' True once a check has run in this process; later calls return at once.
    ''' </summary>
    Private Shared Function IsCheckDone() As Boolean
        Return RunOnce
    End Function

    ''' <summary>
    ''' Takes the name that a check decodes and marks the check as run.
    ''' </summary>
    Private Shared Sub ProcessDecodedName(ByVal name As String)
        RunOnce = True
    End Sub

End Class

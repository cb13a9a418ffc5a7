' Creates the shared surface collection, runs the main form until it closes, then disposes and
' clears the collection.
Imports Meltevex.MagForms

Module DmoMainModule

    Public surfacesCollection As StickySurfaceCollection

    <STAThread()> _
    Sub Main()
        surfacesCollection = New StickySurfaceCollection
        Application.Run(New DmoMainForm)
        ' Application.Run blocks until the main form closes, so disposal waits for the message
        ' loop to end.
        surfacesCollection.Dispose()
        surfacesCollection = Nothing
    End Sub

End Module

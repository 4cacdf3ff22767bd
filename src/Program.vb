''' <summary>
''' Runs, as the main form, the PresentationTier form named by the first argument, ignoring case.
''' </summary>
Module Program
    Sub Main(ByVal args() As String)
        Application.Run(CType(Activator.CreateInstance(Type.GetType("PresentationTier." & args(0), True, True)), Form))
    End Sub
End Module

' Closes the program's message boxes (such as the licence message at start) while a test's
' start runs: Using MessageBoxes.Closer() ... End Using.
Module MessageBoxes
    Function Closer() As Timer
        Dim t As New Timer With {.Interval = 300}
        AddHandler t.Tick, Sub()
                               For Each m As Form In Application.OpenForms.Cast(Of Form).Where(Function(f) f.GetType().Name = "MessageBoxForm").ToList() : m.Close() : Next
                           End Sub
        t.Start()
        Return t
    End Function
End Module

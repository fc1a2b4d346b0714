Public Class C_Mem

    ''' <summary>
    ''' Uvoľní nepoužívanú pamäť (napr. po otvorení súboru).
    ''' </summary>
    Public Shared Sub FlushMemory()
        GC.Collect()
        GC.WaitForPendingFinalizers()
        GC.Collect()
    End Sub

End Class

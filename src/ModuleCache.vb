''' <summary>
''' Single entry point that clears every cached data set at once.
''' </summary>
Module ModuleCache

    ''' <summary>
    ''' Resets all caches
    ''' </summary>
    Public Sub ResetAll()
        ClearCache()
        ModuleArtikel.ResetCache()
        ModuleTableCache.InvalidateCache()
    End Sub
End Module

Namespace My.Resources

    ''' <summary>
    ''' The part's resources, embedded from the Resources folder.
    ''' </summary>
    Friend Module Resources

        ''' <summary>
        ''' The cursor shown while a symbol is dragged over a place that accepts it.
        ''' </summary>
        Friend ReadOnly Property FL_DragSymbolCursor() As Byte()
            Get
                Using oStream As System.IO.Stream = GetType(Resources).Assembly.GetManifestResourceStream("OSUtility.FL_DragSymbolCursor.cur")
                    Dim abData(CInt(oStream.Length) - 1) As Byte
                    oStream.Read(abData, 0, abData.Length)
                    Return abData
                End Using
            End Get
        End Property

    End Module

End Namespace

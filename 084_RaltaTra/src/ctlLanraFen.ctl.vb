' Declares the events this user control exposes, each typed by its own handler delegate, so a host
' can subscribe to list, folder, symbol-count, static-symbol and message notifications.
Imports EldeLin
Imports C1.Win.C1TrueDBGrid
Imports ICSharpCode.SharpZipLib.Zip
Imports System.Management

Partial Public Class ctlLanraFen
    Inherits ctlVB6UserControlBase

#Region "Control Events"

    Public Event ListRenamed As ListRenamedEventHandler
    Public Event ListRecompile As ListRecompileEventHandler

    Public Event FolderRenamed As FolderRenamedEventHandler

    Public Event CopySymbolsToList As CopySymbolsToListEventHandler

    Public Event UpdateSymbolCount As UpdateSymbolCountEventHandler

    Public Event StaticSymbolAdded As StaticSymbolAddedEventHandler
    Public Event StaticSymbolDeleted As StaticSymbolDeletedEventHandler

    ''' <summary>
    ''' Because this event is named MessageBox, the name inside this class refers to the event, so
    ''' calls to the Windows Forms MessageBox class need its full namespace.
    ''' </summary>
    Public Event MessageBox As MessageBoxEventHandler

#End Region

End Class

' Process-wide shared state for external data: one DataSet, guarded by a lock object and a
' reader-writer lock.
Imports System.Threading

Partial Public Class CSSharedFunctions
    Inherits WeltaRia.VSAPKLibrary

    ' External data manager

    Public Shared MilenixExternalDataSets As New DataSet

    Public Shared ED_RefreshExternalDataLocker As New Object()
    Public Shared ED_ReadWriteLock As New ReaderWriterLock()
    ''' <summary>
    ''' A Shared, writable field, so any change affects every caller's read retries.
    ''' </summary>
    Public Shared ED_TimeToDelayReadRetry As Integer = 50

End Class

' Adds to IService a file-download event whose ByRef arguments handlers can change.
Imports Vallerix.Services

Public Interface IServiceUI
    Inherits IService
    Event Service_DownloadFile(ByVal sender As IServiceUI, ByRef e As DownloadFileEventArgs)
End Interface

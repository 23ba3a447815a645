' The one instance of each service that the view models share. The licence is checked for the
' program's own name and for its web output; the web output runs as the Windows service GARMETRO-WEB.
Public Class Services
    Public Shared ReadOnly Property ActivateService As New ActivateService("GARMETRO")
    Public Shared ReadOnly Property WebActivateService As New ActivateService("GARMETRO-WEB")
    Public Shared ReadOnly Property WebInstallationService As New WebInstallationService("GARMETRO-WEB")
    Public Shared ReadOnly Property UndoRedoService As New UndoRedoService()
    Public Shared ReadOnly Property ViewDatastoreService As New Usecases.ViewDatastoreService()
    Public Shared ReadOnly Property PartsDatastoreService As New Usecases.PartsDatastoreService()
    Public Shared ReadOnly Property ResourceDatastoreService As New Usecases.ResourceDatastoreService()
    Public Shared ReadOnly Property ResourceDataDatastoreService As New Usecases.ResourceDataDatastoreService()
    Public Shared ReadOnly Property AutoOutputDatastoreService As New Usecases.AutoOutputDatastoreService()
    Public Shared ReadOnly Property AutoViewDatastoreService As New Usecases.AutoViewDatastoreService()
End Class

''' <summary>
''' Plain holder for a workstation (wrkstnarray).
''' </summary>
Public Class Workstation

End Class

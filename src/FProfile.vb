''' <summary>
''' Plain holder for a family member profile (profilearrayF).
''' </summary>
Public Class FProfile

End Class

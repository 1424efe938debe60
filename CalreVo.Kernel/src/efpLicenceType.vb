''' <summary>
''' Codes produit (IL) des licences.
''' </summary>
Public Enum efpLicenceType As Short
    LICENCE_EnsReflexWEB = 1
    LICENCE_DirectPlanning = 2
End Enum

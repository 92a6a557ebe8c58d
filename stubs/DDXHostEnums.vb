' Plain stand-in for the enums of the DDX CAD/CAM host's library, which can't be had here.
' Only the members that the library uses are declared; the host's real numeric codes are not known.

Public Enum eTipoApertura
    Nessuna
    Fisso
    Destra
    Incernierata
    VAS
    ANTARIBALTA
    Scorrevole
End Enum

Public Enum eLatoManiglia
    Destra
    Sinistra
    Sopra
    Sotto
End Enum

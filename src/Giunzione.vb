' Data holder for a joint: its outer and inner points plus a Bordo.RiferimentiDelTrattoDiBordo
' reference, with no behaviour.
Imports PelroVan.Serramento
Imports PelroVan.SerItem.AreaRiservataProgettazione
Imports PelroVan.SerItem
Imports PelroVan.Bordo

Imports PelroVan.Cornice
Imports PelroVan.CorniceMovibile


Public Class Giunzione

    Public puntoEsterno As myPoint
    Public puntoInterno As myPoint
    Public riferimentoPerBordoDiGiunzione As Bordo.RiferimentiDelTrattoDiBordo

End Class

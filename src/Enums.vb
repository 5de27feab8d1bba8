''' <summary>
''' Three enumerations name license kinds and report choices; in each, the first member is zero and
''' is therefore the default value.
''' </summary>
Public Enum TipLicenta
    Neconfigurata = 0
    Permanenta
    Trial
    Anuala
    TemporaraNecunoscuta
End Enum

Public Enum TipRaportDetaliat
    SumarNumereZ = 0
    DetaliatNumereZ
    ECR
    Departament
    GrupeProduse
    SumarInterval
    DetaliatInterval
    RaportZPlu
    RaportXOperatori
End Enum

Public Enum TipRaportAnaf
    NumereZ = 0
    Interval
End Enum

''' <summary>
''' The measure the four tables are ranked by: number of deals, traded value or traded volume.
''' </summary>
Public Enum MostActType
    Trade
    Value
    Volume
End Enum

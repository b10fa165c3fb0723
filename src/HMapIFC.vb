''' <summary>
''' Holds names grouped as Room, Door, Window and Table: block names, plus layer names where values
''' ending in * serve as wildcard patterns. No member of this class reads them.
''' </summary>
Public Class HMapIFC

    Private Const Room_BorderLayer As String = "ARRARAID-G*"
    Private Const Room_BlockLayer As String = "ARRAEINF-B*"
    Private Const Room_BlockName As String = "AR_RA_RAUMBLOCK"

    Private Const Door_BlockLayer As String = "AROTVMD--B-------0--"
    Private Const Door_BlockName As String = "TUER1x1_BIM"
    Private Const Door_BorderLayers As String = "AROTOEFF-G*"

    Private Const Window_BlockLayer As String = "AROFVMD--B-------0--"
    Private Const Window_BlockName As String = "FENSTER1x1_BIM"
    Private Const Window_BorderLayers As String = "AROFOEFF-G*"

    Private Const Table_BlockName As String = "AR_MO_TISCH_120_80"
    Private Const Table_BlockLayer As String = "ARMOEINF-B*"


End Class

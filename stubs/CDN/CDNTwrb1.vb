' Plain stand-in for the ERP's COM API (the host program, not to be had), working on the company database through the SQL Server stand-in.
' CDNTwrb1: only what the program's attachment code names. That code is never called, so these are bare members.

Namespace CDNTwrb1

    Public Enum KompresjaPlikuEnum
        KompresjaPlikuEnum_Welt_Enum
    End Enum

    Public Interface ITowar
        Property ID As Integer
        Property Kod As String
        Property NumerKat As String
        Property Zalaczniki As Object
        Property Atrybuty As Object
        Property Session As Object
    End Interface

    Public Class TwrAtrybut
        Public Property DefAtrybut As Object
        Public Property ESklep As Integer
        Public Property DABID As Integer
    End Class

    Public Class DanaBinarna
        Public Property ID As Integer
        Public Property RozmiarWartosci As Integer
        Public Property Rozmiar As Integer
        Public Property MagazynDanych As Integer
        Public Property Nazwa As String
        Public Property NazwaPliku As String
        Public Property Sciezka As String
        Public Sub DodajPlik2(Plik As String, Kompresja As KompresjaPlikuEnum)
        End Sub
    End Class

    Public Class DaneBinarneLinkClass
        Public Property Sciezka As String
        Public Property LocalFileName As String
        Public Property NazwaPliku As String
        Public Property WBazie As Integer
        Public Property FileMode As Integer
        Public Property Typ As Integer
        Public Property DABID As Integer
        Public Property TagLink As String
        Public Property TagAlt As String
        Public Property TagRel As Integer
        Public Property TagTitle As String
        Public Property ESklep As Integer
        Public Property TwrID As Integer
    End Class

End Namespace

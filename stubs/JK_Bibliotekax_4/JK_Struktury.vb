' Stand-in for the maker's library JK_Bibliotekax_4 (not to be had): the attributes and types that
' describe the program's row structures.
Public Module JK_Struktury

    ''' <summary>
    ''' Order of a field among the grid's columns; fields of equal order keep their declaration order.
    ''' </summary>
    <AttributeUsage(AttributeTargets.Field Or AttributeTargets.Property)>
    Public Class KolejnoscUzyciaPola
        Inherits Attribute
        Public Property Kolejnosc As Integer
    End Class

    ''' <summary>
    ''' How a field appears as a grid column.
    ''' </summary>
    <AttributeUsage(AttributeTargets.Field Or AttributeTargets.Property)>
    Public Class Attribute_Parametry_Struktury
        Inherits Attribute
        Public Property DGV_ColumnHeaderText As String
        ' Shown when the grid is built.
        Public Property DGV_DomyslnieWidoczna As Boolean = False
        ' Never shown and never offered in the grid's menu.
        Public Property DGV_Zablokuj_Pokazanie_Kolumny As Boolean = False
        Public Property DGV_TylkoDoOdczytu As Boolean = True
        Public Property DGV_WrapMode As Boolean = False
        Public Property DGV_Display_Format As String = ""
        Public Property DGV_CellAlignment As DataGridViewContentAlignment = DataGridViewContentAlignment.NotSet
    End Class

    Public Enum _Tak_Nie
        Nie = 0
        Tak = 1
    End Enum

    Public Class MyApp_CFG_Parametry_Class
        ''' <summary>
        ''' The group a stored parameter belongs to.
        ''' </summary>
        Public Enum MyApp_CFG_Parametry_Enum_Typ
            Operator_Domyslny = 1
            Ustawienia_XLS = 2
        End Enum
    End Class

End Module

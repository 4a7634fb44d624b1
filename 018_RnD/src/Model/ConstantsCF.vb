Namespace Model
    ''' <summary>
    ''' Keys of the plate (vial) fields in Plate's field map: the header fields and the general
    ''' ("phenix") fields. Each key is distinct, as the map requires.
    ''' </summary>
    Friend NotInheritable Class ConstantsCF

        ''' <summary>
        ''' Header keys run from 1 to 12 with no gaps, so a new header key must stay below 101,
        ''' where the phenix keys begin.
        ''' </summary>
        Friend NotInheritable Class VIAL_HEADER
            Public Const PL As Decimal = 1
            Public Const PT As Decimal = 2
            Public Const PT_SHORT_DESC As Decimal = 3
            Public Const PT_VERSION As Decimal = 4
            Public Const ROW_MAX As Decimal = 5
            Public Const COL_MAX As Decimal = 6
            Public Const STATUS_ALLOW_MODIFY As Decimal = 7
            Public Const ACTIVE As Decimal = 8
            Public Const SS As Decimal = 9
            Public Const LC As Decimal = 10
            Public Const LC_VERSION As Decimal = 11
            ''' <summary>
            ''' COMPLETE holds the highest header key, 12, so a header key added after it would take
            ''' 13.
            ''' </summary>
            Public Const COMPLETE As Decimal = 12
        End Class

        ''' <summary>
        ''' Phenix keys run from 101 to 111 and never overlap the header range. DATE1 to DATE5 take
        ''' the five consecutive keys 107 to 111.
        ''' </summary>
        Friend NotInheritable Class VIAL_PHENIX
            Public Const CREATED_BY As Decimal = 101
            Public Const CREATION_DATE As Decimal = 102
            Public Const DESCRIPTION As Decimal = 103
            Public Const EXEC_START_DATE As Decimal = 104
            Public Const EXEC_END_DATE As Decimal = 105
            Public Const PRIORITY As Decimal = 106
            Public Const DATE1 As Decimal = 107
            Public Const DATE2 As Decimal = 108
            Public Const DATE3 As Decimal = 109
            Public Const DATE4 As Decimal = 110
            ''' <summary>
            ''' DATE5, at 111, is the highest key in either group, so a new phenix key would take
            ''' 112.
            ''' </summary>
            Public Const DATE5 As Decimal = 111
        End Class

    End Class
End Namespace

' Stand-in for the quoting program's kinds of mull (not rebuilt): those the PK code names.
Namespace Global.WeltaRia

    Public Enum MullTypes
        MULL
        FieldMull
    End Enum

End Namespace
